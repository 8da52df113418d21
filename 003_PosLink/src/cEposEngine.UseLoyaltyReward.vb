' Applies a loyalty reward to the current transaction when a reward key is pressed. The key's
' database ID picks the reward scheme, and the key offset, item data and user ID identify the
' reward. Each path checks how often the reward was already used, counting lines already in the
' transaction. It then adds adjustment or discount lines through Adjustment_KeyAction,
' TriggerAdjustment or AddDiscount and tags them with card, voucher-system and user details.
' Points rewards are also confirmed with a loyalty web service, and their lines are error
' corrected if that call fails. A subtotal already taken is removed before lines are added and
' rebuilt once at the end.
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cGlobalOptions.eAdvancedGlobalOptionNums
Imports EposDatabase.cGlobalOptions.eTransSalesEntryNums
Imports EposDatabase.cGlobalOptions.eFunctionMatrixNums
Imports EposDatabase.cGlobalOptions.eGiftSavingOptionNums
Imports EposDatabase.cGlobalOptions.eTimeAttendanceNums
Imports EposDatabase.cGlobalOptions.eTransCashNums
Imports EposDatabase.cGlobalOptions.eTransMiscNums
Imports EposDatabase.cGlobalOptions.eTransTenderNums
Imports EposDatabase.cGlobalOptions.eOfferNums
Imports EposDatabase.cGlobalOptions.ePromotionNums
Imports EposDatabase.cGlobalOptions.eStockManagement_Options
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.cEposDataConn
Imports EposDatabase.cTransaction
Imports EposDatabase.cGlobalOptions.eTransSubTotal
Imports EposDatabase.cGlobalOptions.eTransPoleDisplay
Imports EposDatabase.cTransItem
Imports EposDatabase.cGlobalOptions.ePluOptionNums
Imports EposDatabase.cGlobalOptions.eOpenPriceOptions
Imports EposDatabase.cGlobalOptions.eOpenDeptOptionNums
Imports EposDatabase.cGlobalOptions.eProgressSystem
Imports EposDatabase.cPluStocksItem
Imports EposDatabase.cTransactionItems.cStageRec
Imports EposDatabase.cTransactionItems.cButtonRec
Imports System.ServiceProcess
Imports EposDatabase.cButtonItem
Imports EposDatabase.cGlobalOptions.eEPOSAdvancedTreeNums
Imports EposDatabase.cButtonKeyReturn
Imports EposDatabase.cField.eDataType
Imports vb = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports EposDatabase.FunctionFlags.cPrintedPaidInOut
Imports EposComms.cEposPrinter
Imports EposDatabase.cClerkRec
Imports EposDatabase.cTransItem.eRefundTypes
Imports System.Drawing
Imports EposDatabase.cSales
Imports EposDatabase.cTerminal
Imports EposDatabase.FunctionFlags.cManageCustomerAccount
Imports EposDatabase.FunctionFlags.cTakeMoneyFromTill
Imports EposDatabase.FunctionFlags.cMultiBuyCDDates
Imports EposDatabase.FunctionFlags.cTransVouchers
Imports EposDatabase.cTransItem.eRefundTypes_1
Imports EposDatabase.cTransItem.eDocketType
Imports EposComms.Basic.cBasicRefundOptions
Imports EposComms.Basic
Imports EposComms.cEDCSettings
Imports EposDatabase.cGlobalOptions.auditSearchType
Imports EposDatabase.FunctionFlags.cSaveTaxInvoice
Imports EposDatabase.FunctionFlags.cPrintDuplicateDocket
Imports EposDatabase.cGlobalOptions.eTransVoid
Imports EposDatabase.cGlobalOptions.eTransAged
Imports EposDatabase.FunctionFlags.cReason
Imports EposDatabase.cGlobalOptions.eTransLaybys
Imports EposDatabase.cGlobalOptions.eCustomerMan
Imports EposDatabase.cMember
Imports BioMetricsV2
Imports EposDatabase.cTransItem.ePOSPriceType
Imports EposDatabase.FunctionFlags.cPaidOutType.enumPaidOutType
Imports EposDatabase.cTransItem.eLineTypes
Imports EposDatabase.FunctionFlags.cAmendReasonSubReason.enumTransStatus
Imports EposDatabase.cGlobalOptions.eCardOptionNums
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem
Imports SoapApis
Imports SoapApis.Loyalty.LoyaltyAccount.Transaction
Imports SoapApis.Loyalty
Imports SoapApis.UserMgmt
Imports SoapApis.Loyalty.UserCard
Imports EposDatabase.cTransactionItems.cLoyaltyInfo
Imports EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult
Imports SoapApis.Loyalty.LoyaltyAccount.Account
Imports EposDatabase.cTransactionItems.cLoyaltyInfo.ePointssystemType
Imports EposDatabase.cTransactionItems.cLoyaltyInfo.cPointsRewardRec
Imports EposDatabase.cDiscounts
Imports EposDatabase.cTransactionItems
Imports EposDatabase.cTransactionItems.cLoyaltyInfo.eDateTypes
Imports NWML.cNwmlTransaction
Imports EposDatabase.cTransaction.AddDiscountResult
Imports EposDatabase.cPlu.PriceLevelRec
Imports Speech
Imports EposDatabase.FunctionFlags
Imports EposComms
Imports EposDatabase.cCustomerAccountRec
Imports PosLink.EngineEnums
Imports EposDatabase.cActivateGiftVoucher
Imports EposDatabase.cActivateGiftVoucher.eGiftVoucherStatus
Imports EposDatabase.FunctionFlags.cChangeTransType

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Handles a use-reward key and returns the key result. lKeyOffset means something different in
    ''' each branch: an index into m_arrLoyaltyRewards or m_arrAdjustments, an adjustment number
    ''' (stamp and eRedeem5LoyaltyReward), or a reward number (points); the two branches keyed on
    ''' reward ID ignore it. szItemData is a "card:reward:max" string for stamps, a reward ID for
    ''' the eRedeemPepperReward and eRedeemEagleEyeReward branches, and is passed through as the
    ''' adjustment tag elsewhere. szUserID selects which reward-code lines belong to the current
    ''' user.
    ''' </summary>
    Private Function UseLoyaltyReward_Keyaction(ByRef objJournal As CustomJournal, _
                                                ByRef objTrans As cTransaction, _
                                                ByVal objFromKeybard As KeyboardControl, _
                                                ByVal bFromMacro As Boolean, _
                                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                                ByRef objRearForm As frmRearScreen, _
                                                ByVal bUnattended As Boolean, _
                                                ByVal lKeyDatabaseID As Long, _
                                                ByVal lKeyOffset As Long, _
                                                ByVal szItemData As String, _
                                                ByRef objCurrentClerk As cClerkRec, _
                                                ByVal objRearDisplay As cRearDisplay, _
                                                ByRef objSalesBroadcast As cSalesBroadcast, _
                                                ByRef objCCTVDevice As cCCTVDevice, _
                                                Optional ByVal szUserID As String = "", _
                                                Optional ByVal objThisEcr As cECRRec = Nothing _
                                                ) As KEYRETURN_STRUCT

        ' Starts as a fresh result; every check below tests it against ResultOK before doing more,
        ' and most branches replace it with the result of Adjustment_KeyAction.
        Dim objKeyReturn As New KEYRETURN_STRUCT
        Dim lRewardID As Long
        ' lCardNo and lRewardID are only filled by the stamp branch when it parses szItemData.
        Dim lCardNo As Long
        ' Set as soon as any branch removes existing subtotal lines, so the single PrepareSubTotal
        ' call at the end rebuilds the subtotal after the new reward lines are in place.
        Dim bDoneSubTotal As Boolean

        'cancel/clear any item on the keyboard
        m_objPluSelectMode.Reset(objJournal)

        ' With no transaction nothing is checked or added, and the fresh result is returned as it
        ' is.
        If objTrans IsNot Nothing Then

            bDoneSubTotal = False

            Dim objGetTotalsResult As cGetTotalsResult
            ' Totals are taken once, before any reward line is added; only the PSEUDO_CURRENCY
            ' path reads them. If that path runs for several lines in one loop, each iteration
            ' sees the amount due as it was when the key was pressed.
            objGetTotalsResult = objTrans.GetTotals(False)

            ' The last loyalty card on the transaction. The reward, points and adjustment branches
            ' do nothing without it. The stamp branch runs without it and only skips the card
            ' number. The user-ID based branches never read it.
            Dim objLoyaltyInfo As cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard
            If Not objLoyaltyInfo Is Nothing Then
                If objLoyaltyInfo.OnlyRedeemIfSignedUp Then
                    ' A sign-up date in year 1900 or earlier, such as the default DateTime of year
                    ' 1, counts as never signed up. Cards flagged OnlyRedeemIfSignedUp are then
                    ' blocked before any reward type is looked at.
                    If objLoyaltyInfo.SignUpDate.Year <= 1900 Then
                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                        objKeyReturn.szText = cUsrTxt.Txt("You Cannot Redeem Until Signed Up")
                    End If
                End If
            End If

            ' Every reward type is skipped when the sign-up check failed, so the error message set
            ' above is what gets returned.
            If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                Dim objAdjResult As cTransaction.cAdjustmentResult = Nothing

                Dim eUseRewardType As eUseRewardType = eUseRewardType.eUnknown
                Try
                    ' The Long key ID is converted straight to the enum. If the conversion throws,
                    ' the value stays eUnknown, which matches no Case, so the key returns without
                    ' adding anything.
                    eUseRewardType = lKeyDatabaseID
                Catch ex As Exception
                    DoAssert(ex)
                End Try
                Select Case eUseRewardType

                    ' Indexed loyalty rewards: lKeyOffset is a position in the card's
                    ' m_arrLoyaltyRewards list, not a reward number.
                    Case eUseRewardType.eRedeemLoyaltyReward

                        'redeem loyalty reward
                        If Not objLoyaltyInfo Is Nothing Then

                            ' When the card has no reward list, no error text is set and the key
                            ' result stays as it was.
                            If Not objLoyaltyInfo.m_arrLoyaltyRewards Is Nothing Then

                                Dim szError As String = String.Empty
                                Dim objLoyaltyReward As cCounterResult = Nothing
                                Try
                                    ' An offset outside the list throws; the exception goes to
                                    ' DoAssert and the reward stays Nothing, which reports
                                    ' "Adjustment Not Found" below.
                                    objLoyaltyReward = objLoyaltyInfo.m_arrLoyaltyRewards(lKeyOffset)
                                Catch ex As Exception
                                    DoAssert(ex)
                                End Try

                                If Not objLoyaltyReward Is Nothing Then

                                    ' A reward with a quantity of zero or less can never be used
                                    ' and reports "Adjustment Not Allowed".
                                    If objLoyaltyReward.m_lQtyAllowed > 0 Then

                                        ' Rewards flagged for validated email are refused when the
                                        ' card's email is not validated; the ResultOK check below
                                        ' then skips the redemption.
                                        If objLoyaltyReward.m_bOnlyAllowedIfEmailValidated AndAlso Not objLoyaltyInfo.m_bEMailValidated Then
                                            objKeyReturn.iRetCode = eNumRetCode.ResultError
                                            objKeyReturn.szText = cUsrTxt.Txt("Email Must Be Validated")
                                        End If

                                        If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                                            ' Remaining uses are the allowed quantity minus the
                                            ' times this adjustment has already fired with the tag
                                            ' "#ADJREWARD#" plus the reward's m_lLongData. For
                                            ' example, 2 allowed with 2 already in the transaction
                                            ' gives 0, which is below 1 and is refused.
                                            If objLoyaltyReward.m_lQtyAllowed - objTrans.AdjustmentTriggeredTimes(objLoyaltyReward.m_lAdjustMentNo, "#ADJREWARD#" & objLoyaltyReward.m_lLongData) < 1 Then

                                                ' The allowed quantity fills the #1 marker. The
                                                ' period suffix comes from the reward's date type,
                                                ' so 2 allowed per week reads as "Adjustment Only
                                                ' Allowed 2 Time Per Week". A date type outside
                                                ' these five cases adds no suffix.
                                                szError = cUsrTxt.Txt("Adjustment Only Allowed #1 Time", objLoyaltyReward.m_lQtyAllowed)

                                                Select Case objLoyaltyReward.m_eNumDateTypes

                                                    Case cLoyaltyInfo.eDateTypes.Days
                                                        szError = szError & " Per Day"
                                                    Case cLoyaltyInfo.eDateTypes.Weeks
                                                        szError = szError & " Per Week"
                                                    Case cLoyaltyInfo.eDateTypes.Months
                                                        szError = szError & " Per Month"
                                                    Case cLoyaltyInfo.eDateTypes.Years
                                                        szError = szError & " Per Year"
                                                    Case cLoyaltyInfo.eDateTypes.Period
                                                        szError = szError & " Per Period"
                                                End Select

                                                objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                objKeyReturn.szText = szError

                                            Else

                                                ' Marks the adjustment as coming from an indexed
                                                ' loyalty reward; Adjustment_KeyAction receives this
                                                ' reward type along with the reward's own adjustment
                                                ' number.
                                                Dim eAdjRewardType As enumAdjustmentRewardType = enumAdjustmentRewardType.eRedeemLoyaltyReward

                                                'loyalty adjustment
                                                Dim bDoneAdjustment As Boolean
                                                'trigger adjustmemt
                                                objKeyReturn = Adjustment_KeyAction(objJournal, _
                                                                                     objTrans, _
                                                                                     objLoyaltyReward.m_lAdjustMentNo, _
                                                                                     objFromKeybard, _
                                                                                     bFromMacro, _
                                                                                     szItemData, _
                                                                                     0, _
                                                                                     objKeyEventArgs, _
                                                                                     m_objRearForm, _
                                                                                     bUnattended, _
                                                                                     objAdjResult, _
                                                                                     bDoneAdjustment, _
                                                                                     eAdjRewardType, _
                                                                                     1, _
                                                                                     True, _
                                                                                     0, _
                                                                                     objCurrentClerk, _
                                                                                     objRearDisplay, _
                                                                                     objSalesBroadcast, _
                                                                                     objCCTVDevice, _
                                                                                     objThisEcr)

                                                ' objAdjResult is read back after the call and holds
                                                ' the lines it added. Those lines are tagged as paid
                                                ' by loyalty card with the card number only when the
                                                ' adjustment succeeded.
                                                If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                                                    If objAdjResult IsNot Nothing AndAlso objAdjResult.AdjustmentLines IsNot Nothing Then
                                                        For Each objTrLine As cTransItem In objAdjResult.AdjustmentLines
                                                            objTrLine.CardTypeUsed = eCardType.LoyaltyCard
                                                            objTrLine.CardNoUsed = objLoyaltyInfo.CardNo
                                                        Next
                                                    End If
                                                    ' The rewards keyboard is rebuilt only on attended
                                                    ' terminals, so its buttons reflect the use just
                                                    ' recorded.
                                                    If bUnattended = False Then
                                                        SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                                    End If
                                                End If

                                            End If
                                        End If
                                    Else
                                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                                        objKeyReturn.szText = cUsrTxt.Txt("Adjustment Not Allowed")
                                    End If
                                Else
                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                    objKeyReturn.szText = cUsrTxt.Txt("Adjustment Not Found")
                                End If
                            End If
                        End If

                    ' Stamp rewards: lKeyOffset is the adjustment number itself, and szItemData
                    ' identifies the stamp card reward.
                    Case eUseRewardType.eRedeemStamp

                        'redeem stamp award
                        Dim szMsg As String = String.Empty

                        ' Counts the quantity already used, not just the number of lines. It adds
                        ' up the quantities of uncorrected adjustment lines whose voucher code
                        ' equals szItemData, so a corrected line gives its use back.
                        Dim arrTrans As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.eAdjustMentLine)
                        Dim iAlreadyUsed As Integer = 0
                        If arrTrans IsNot Nothing Then
                            For Each objTrItem As cTransItem In arrTrans
                                If objTrItem.ErrorCorrected = False Then
                                    If objTrItem.VoucherCodeUsed = szItemData Then
                                        iAlreadyUsed += objTrItem.Quantity
                                    End If
                                End If
                            Next
                        End If


                        ' szItemData is expected as card number, reward ID and maximum uses
                        ' separated by colons. For example, "1234:7:3" gives card 1234, reward 7
                        ' and at most 3 uses. Fewer than three parts leaves iMaxTimes at 0, so the
                        ' stamp is always refused.
                        Dim parts() As String = szItemData.Split(":"c)
                        Dim iMaxTimes As Integer
                        If parts.Length >= 3 Then
                            Try
                                ' Parse failures for the card number and reward ID are silently
                                ' ignored; only the maximum-uses value decides whether the stamp
                                ' may be used.
                                lCardNo = CLng(parts(0))
                            Catch ex As Exception

                            End Try
                            Try
                                lRewardID = CInt(parts(1))
                            Catch ex As Exception

                            End Try
                            Try
                                iMaxTimes = CInt(parts(2))
                            Catch e As Exception
                                iMaxTimes = 0
                            End Try
                        End If

                        ' With a maximum of 3 and 3 already used, 3 minus 3 gives 0 and the stamp
                        ' is refused with "Only Allowed: 3 Times". With 1 used, 2 remain and the
                        ' adjustment goes ahead.
                        If iMaxTimes - iAlreadyUsed < 1 Then
                            szMsg = cUsrTxt.Txt("Only Allowed: #1 Times", iMaxTimes)
                        End If

                        If szMsg.Length = 0 Then

                            Dim bDoneAdjustment As Boolean
                            Dim eAdjRewardType As enumAdjustmentRewardType = enumAdjustmentRewardType.eRedeemStamp
                            ' Unlike the indexed reward branch, the adjustment number comes
                            ' straight from lKeyOffset, and szItemData is passed as the tag later
                            ' matched by the voucher-code count above.
                            objKeyReturn = Adjustment_KeyAction(objJournal, _
                                                                objTrans, _
                                                                lKeyOffset, _
                                                                objFromKeybard, _
                                                                bFromMacro, _
                                                                szItemData, _
                                                                0, _
                                                                objKeyEventArgs, _
                                                                m_objRearForm, _
                                                                bUnattended, _
                                                                objAdjResult, _
                                                                bDoneAdjustment, _
                                                                eAdjRewardType, _
                                                                1, _
                                                                True, _
                                                                0, _
                                                                objCurrentClerk, _
                                                                objRearDisplay, _
                                                                objSalesBroadcast, _
                                                                objCCTVDevice, _
                                                                objThisEcr)

                            If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                                If objAdjResult IsNot Nothing AndAlso objAdjResult.AdjustmentLines IsNot Nothing Then
                                    For Each objTrLine As cTransItem In objAdjResult.AdjustmentLines
                                        objTrLine.CardTypeUsed = eCardType.LoyaltyCard
                                        ' The lines are always marked as loyalty-card lines, but
                                        ' the card number is only set when the transaction holds a
                                        ' loyalty card.
                                        If objLoyaltyInfo IsNot Nothing Then objTrLine.CardNoUsed = objLoyaltyInfo.CardNo
                                    Next
                                End If
                                If bUnattended = False Then
                                    SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                End If
                            End If
                        Else
                            objKeyReturn.iRetCode = eNumRetCode.ResultError
                            objKeyReturn.szText = szMsg
                        End If


                    ' Points rewards: lKeyOffset is matched against each reward's m_lRewardNo, and
                    ' the reward's points cost is checked against the card's available points
                    ' before anything is added.
                    Case eUseRewardType.eRedeemPoints

                        'Use points reward
                        If Not objLoyaltyInfo Is Nothing Then

                            'ONLY allow this reward ONCE so NO need for additional check on this

                            If objLoyaltyInfo.m_arrPointsRewardRecs IsNot Nothing Then
                                ' An empty or missing reward list reports "No Rewards", which
                                ' tells these apart from a reward number that matches nothing
                                ' ("Adjustment Not Found").
                                If objLoyaltyInfo.m_arrPointsRewardRecs.Length > 0 Then

                                    'work out the reward from passed in value
                                    Dim objRewardItem As cPointsRewardRec = Nothing
                                    For Each objReward As cPointsRewardRec In objLoyaltyInfo.m_arrPointsRewardRecs
                                        ' The first record with a matching reward number wins;
                                        ' later duplicates are never looked at.
                                        If objReward.m_lRewardNo = lKeyOffset Then
                                            objRewardItem = objReward
                                            Exit For
                                        End If
                                    Next

                                    If Not objRewardItem Is Nothing Then

                                        ' Available points are converted to Integer before the
                                        ' comparison. For example, 150 points against a 200-point
                                        ' reward reports "Insufficient Points" without touching
                                        ' the transaction.
                                        If CInt(objLoyaltyInfo.PointsAvailable) >= objRewardItem.m_iPoints Then

                                            Dim bDoneAdjustment As Boolean
                                            Dim eAdjRewardType As enumAdjustmentRewardType = enumAdjustmentRewardType.eRedeemPointsReward
                                            ' The reward's points cost is passed where the other
                                            ' branches pass 0, so the adjustment is recorded with
                                            ' the points spent.
                                            objKeyReturn = Adjustment_KeyAction(objJournal, _
                                                                                objTrans, _
                                                                                objRewardItem.m_lAdjustmentNo, _
                                                                                objFromKeybard, _
                                                                                bFromMacro, _
                                                                                szItemData, _
                                                                                0, _
                                                                                objKeyEventArgs, _
                                                                                m_objRearForm, _
                                                                                bUnattended, _
                                                                                objAdjResult, _
                                                                                bDoneAdjustment, _
                                                                                eAdjRewardType, _
                                                                                1, _
                                                                                True, _
                                                                                objRewardItem.m_iPoints, _
                                                                                objCurrentClerk, _
                                                                                objRearDisplay, _
                                                                                objSalesBroadcast, _
                                                                                objCCTVDevice, _
                                                                                objThisEcr)

                                            ' The loyalty service is only called once the
                                            ' adjustment lines are in the transaction; those lines
                                            ' are then kept or error corrected depending on the
                                            ' service result.
                                            If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                                                If objAdjResult IsNot Nothing AndAlso objAdjResult.AdjustmentLines IsNot Nothing Then
                                                    For Each objTrLine As cTransItem In objAdjResult.AdjustmentLines
                                                        objTrLine.CardTypeUsed = eCardType.LoyaltyCard
                                                        objTrLine.CardNoUsed = objLoyaltyInfo.CardNo
                                                    Next
                                                End If

                                                ' result stays Nothing if the service call gives
                                                ' nothing back; that case is reported with the
                                                ' service's LastException text.
                                                Dim result As Loyalty.RedeemStruct = Nothing
                                                Dim objServices As cPosLinkLoyaltyRequests
                                                ' The request object is built from terminal and
                                                ' global settings: application path, company and
                                                ' location codes, web service login, licence,
                                                ' version string and proxy details.
                                                objServices = New cPosLinkLoyaltyRequests(mainModule.gblOptions.cThisECR, mainModule.gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, _
                                                                                          cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                          cGlobalOptions.GetOption.WebServicePassword, mainModule.gblOptions.objLicenceInfo, mainModule.gblOptions.szVersionString, mainModule.gblOptions.objProxyDetails)
                                                ' The redemption is dated from the terminal's
                                                ' business date split into day, month and year, not
                                                ' from the clock. The card's offline flag is passed
                                                ' through.
                                                result = objServices.PosLinkUsePointsReward(objLoyaltyInfo.m_lCustomerNo, objLoyaltyInfo.CardNo, objRewardItem.m_iPoints, objRewardItem.m_lRewardNo, mainModule.gblOptions.cThisECR.BusinessDate.Day, _
                                                                                            mainModule.gblOptions.cThisECR.BusinessDate.Month, mainModule.gblOptions.cThisECR.BusinessDate.Year, objLoyaltyInfo.m_bOffLine, False, _
                                                                                             0)

                                                ' If the service call fails, objKeyReturn becomes an
                                                ' error and the adjustment lines already added above
                                                ' are error corrected below.
                                                If Not result Is Nothing Then
                                                    ' On success the spent points are added to the
                                                    ' card's m_lRewardUsedPoints kept on the
                                                    ' transaction. The keyboard is refreshed only on
                                                    ' this path in this branch.
                                                    If Not result.m_bError Then
                                                        objLoyaltyInfo.m_lRewardUsedPoints += objRewardItem.m_iPoints
                                                        If bUnattended = False Then
                                                            SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                                        End If
                                                        If Not (objAdjResult Is Nothing) AndAlso Not (objAdjResult.AdjustmentLines Is Nothing) Then
                                                            For Each objTrLine As cTransItem In objAdjResult.AdjustmentLines
                                                                ' The service's reference number is stored in
                                                                ' LongData1 of each added line, which ties the line
                                                                ' to the redemption recorded by the service.
                                                                objTrLine.LongData1 = result.m_lRef
                                                            Next
                                                        End If
                                                    Else
                                                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                        objKeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Error")
                                                        objKeyReturn.szText = result.m_szError
                                                    End If
                                                Else
                                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                    objKeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Error")
                                                    objKeyReturn.szText = objServices.LastException
                                                End If
                                                ' Runs for both a service error and a missing
                                                ' result, because either one leaves the key result
                                                ' at ResultError.
                                                If objKeyReturn.iRetCode <> eNumRetCode.ResultOK AndAlso objAdjResult IsNot Nothing AndAlso objAdjResult.AdjustmentLines IsNot Nothing Then
                                                    For Each objTrLine As cTransItem In objAdjResult.AdjustmentLines
                                                        ' Each line added by this redemption is error
                                                        ' corrected as an adjustment, so a failed service
                                                        ' call leaves no discount standing in the
                                                        ' transaction.
                                                        ErrorCorrectItem(objJournal, objTrLine, cTransItem.eCorrectionType.eErrorCorrectAdjustment, True, False, False, objTrans, False, objCurrentClerk, objKeyEventArgs, m_objRearForm, True, False, False, Nothing, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, False, m_eCurrentMode, True)
                                                    Next
                                                End If
                                                ' The request object is disposed on every path once
                                                ' the adjustment lines exist, whether the call
                                                ' succeeded or not.
                                                objServices.Dispose()
                                                objServices = Nothing


                                            End If 'points reward succeeded so continue
                                        Else
                                            objKeyReturn.iRetCode = eNumRetCode.ResultError
                                            objKeyReturn.szText = cUsrTxt.Txt("Insufficient Points")
                                        End If 'do we have enough points

                                    Else
                                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                                        objKeyReturn.szText = cUsrTxt.Txt("Adjustment Not Found")
                                    End If

                                Else
                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                    objKeyReturn.szText = cUsrTxt.Txt("No Rewards")
                                End If
                            Else
                                objKeyReturn.iRetCode = eNumRetCode.ResultError
                                objKeyReturn.szText = cUsrTxt.Txt("No Rewards")
                            End If
                        End If


                    ' Adjustment list on the card: lKeyOffset indexes m_arrAdjustments. There is
                    ' no quantity or period check here, only the email validation rule.
                    Case eUseRewardType.eRedeemLoyaltyAdjustment

                        'old loyalty version
                        If Not objLoyaltyInfo Is Nothing AndAlso Not objLoyaltyInfo.m_arrAdjustments Is Nothing AndAlso objLoyaltyInfo.m_arrAdjustments.Length > 0 Then

                            Dim objLoyaltyReward As cCounterResult = Nothing

                            Try
                                ' An out-of-range offset is sent to DoAssert and leaves the reward
                                ' Nothing, so nothing is added and no error text is set.
                                objLoyaltyReward = objLoyaltyInfo.m_arrAdjustments(lKeyOffset)
                            Catch ex As Exception
                                DoAssert(ex)
                            End Try

                            If Not objLoyaltyReward Is Nothing Then

                                If objLoyaltyReward.m_bOnlyAllowedIfEmailValidated AndAlso Not objLoyaltyInfo.m_bEMailValidated Then
                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                    objKeyReturn.szText = cUsrTxt.Txt("Email Must Be Validated")
                                End If

                                If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                                    ' The reward type is given by its raw numeric value rather
                                    ' than a named enum member.
                                    Dim eAdjRewardType As enumAdjustmentRewardType = 5
                                    Dim bDoneAdjustment As Boolean

                                    'trigger adjustmemt
                                    objKeyReturn = Adjustment_KeyAction(objJournal, _
                                                                          objTrans, _
                                                                          objLoyaltyReward.m_lAdjustMentNo, _
                                                                          objFromKeybard, _
                                                                          bFromMacro, _
                                                                          szItemData, _
                                                                          0, _
                                                                          objKeyEventArgs, _
                                                                          m_objRearForm, _
                                                                          bUnattended, _
                                                                          objAdjResult, _
                                                                          bDoneAdjustment, _
                                                                          eAdjRewardType, _
                                                                          1, _
                                                                          True, _
                                                                          0, _
                                                                          objCurrentClerk, _
                                                                          objRearDisplay, _
                                                                          objSalesBroadcast, _
                                                                          objCCTVDevice, _
                                                                          objThisEcr)

                                    ' As in the other card branches, the added lines are tagged
                                    ' with the loyalty card number only after a successful
                                    ' adjustment.
                                    If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then

                                        'in trans tag with LOYALTY card

                                        If Not objAdjResult Is Nothing AndAlso Not objAdjResult.AdjustmentLines Is Nothing Then

                                            For Each objTrLine As cTransItem In objAdjResult.AdjustmentLines
                                                objTrLine.CardTypeUsed = eCardType.LoyaltyCard
                                                objTrLine.CardNoUsed = objLoyaltyInfo.CardNo
                                            Next

                                        End If

                                        If bUnattended = False Then
                                            SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                        End If

                                    End If

                                End If

                            End If

                        End If
                    ' Reward-code lines for this branch carry a UserID. Only the first one
                    ' belonging to szUserID is examined, and the adjustment number comes from
                    ' lKeyOffset.
                    Case eUseRewardType.eRedeem5LoyaltyReward
                        Dim arrTrans As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.eLoyaltyVoucherRewardCode)
                        ' When no reward-code line exists for this branch, the key returns OK with
                        ' nothing added.
                        If arrTrans.Count > 0 Then
                            For Each objTrLine As cTransItem In arrTrans
                                'work out if can use this reward number
                                'If there is a available user id and it isnt mine
                                If objTrLine.UserID = szUserID Then

                                    'now work out if its available to use
                                    If objTrans.AdjustmentTriggeredTimes(lKeyOffset, szItemData, 10, szUserID) = 0 Then

                                        ' Reached only when the usage count for this adjustment,
                                        ' tag, voucher system 10 and user is zero, so each such
                                        ' reward can be used once per user per transaction; a
                                        ' second press reports "Already Used".
                                        Dim bDoneAdjustment As Boolean = False
                                        ' Voucher system 10 is passed here and stamped on the
                                        ' added lines below, matching the value the usage count
                                        ' above looks for.
                                        objKeyReturn = Adjustment_KeyAction(objJournal, _
                                                                            objTrans, _
                                                                            lKeyOffset, _
                                                                            objFromKeybard, _
                                                                            bFromMacro, _
                                                                            szItemData, _
                                                                            10, _
                                                                            objKeyEventArgs, _
                                                                            m_objRearForm, _
                                                                            bUnattended, _
                                                                            objAdjResult, _
                                                                            bDoneAdjustment, _
                                                                            enumAdjustmentRewardType.eRedeemLoyaltyReward, _
                                                                            1, _
                                                                            True, _
                                                                            0, _
                                                                            objCurrentClerk, _
                                                                            objRearDisplay, _
                                                                            objSalesBroadcast, _
                                                                            objCCTVDevice, _
                                                                            objThisEcr)

                                        ' The added lines get this branch's card type and the
                                        ' reward-code line's UserID, which is what the per-user
                                        ' usage count reads on the next press.
                                        If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                                            If Not objAdjResult Is Nothing AndAlso Not objAdjResult.AdjustmentLines Is Nothing Then
                                                For Each objAdjLine As cTransItem In objAdjResult.AdjustmentLines
                                                    objAdjLine.CardTypeUsed = eCardType.Ecloud5LoyaltyCard
                                                    objAdjLine.VoucherSystem = 10
                                                    objAdjLine.UserID = objTrLine.UserID
                                                Next
                                            End If
                                            If bUnattended = False Then
                                                SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                            End If


                                        End If

                                    Else
                                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                                        objKeyReturn.szText = cUsrTxt.Txt("Already Used")
                                    End If
                                    ' The loop ends after the first line owned by this user,
                                    ' whether the reward was applied, refused or the adjustment
                                    ' failed.
                                    Exit For

                                End If
                            Next
                        End If

                    ' Every uncorrected reward-code line belonging to szUserID is processed; there
                    ' is no Exit For. Each reward is looked up by the ID in szItemData.
                    Case eUseRewardType.eRedeemPepperReward
                        Dim arrTrans As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.ePepperVoucherRewardCode)
                        For Each objTrLine As cTransItem In arrTrans
                            'work out if can use this reward number
                            'If there is a available user id and it isnt mine
                            If objTrLine.UserID = szUserID Then

                                'now work out if its available to use
                                Dim objLoyaltyReward As cCounterResult = Nothing
                                Try
                                    ' A lookup failure is sent to DoAssert and leaves the reward
                                    ' Nothing, which reports "Failed To Get Adjustment Reward" for
                                    ' this line.
                                    objLoyaltyReward = objTrLine.GetLoyaltyRewardFromID(szItemData)
                                Catch ex As Exception
                                    DoAssert(ex)
                                End Try
                                If Not objLoyaltyReward Is Nothing Then
                                    ' PSEUDO_CURRENCY rewards are spent as an amount of money
                                    ' typed in by the operator and added as a discount. All other
                                    ' reward types fire a fixed adjustment limited by a count.
                                    Select Case objLoyaltyReward.RewardType
                                        Case "PSEUDO_CURRENCY"
                                            ' For this type the reward's allowed quantity holds
                                            ' the user's total points, and the transaction reports
                                            ' how many of them it has already used for this reward
                                            ' and user.
                                            Dim lTotalpoints As Integer = objLoyaltyReward.m_lQtyAllowed
                                            Dim lAlreadyPoints As Integer = objTrans.PepperAdjustmentTriggeredTimes(objLoyaltyReward.ID, objTrLine.UserID)
                                            ' With nothing left to pay there is nothing to spend
                                            ' points on, and "Nothing To Redeem" is reported.
                                            If objGetTotalsResult.m_dTotalToPay > 0 Then

                                                ' An error left by an earlier matching line in this
                                                ' loop stops this line from being processed.
                                                If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                                                    Dim dTotalToPay As Decimal = objGetTotalsResult.m_dTotalToPay
                                                    Dim objAdjusts As New EposDatabase.cAdjustments
                                                    Dim arrItems As ArrayList = Nothing
                                                    ' When the adjustment definition is cached, the
                                                    ' transaction is asked which items it applies to. An
                                                    ' empty list means no qualifying items were sold,
                                                    ' and the redemption stops. An uncached adjustment
                                                    ' skips this item check.
                                                    Dim objCurrentAdjust As cAdjustmentsItem = objAdjusts.FindCache(objLoyaltyReward.m_lAdjustMentNo)
                                                    If Not objCurrentAdjust Is Nothing Then
                                                        arrItems = objTrans.GetApplyItems(objCurrentAdjust, dTotalToPay)
                                                        If Not arrItems Is Nothing Then
                                                            If arrItems.Count = 0 Then
                                                                objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                                objKeyReturn.szText = cUsrTxt.Txt("No Qualifying Items Sold")
                                                            End If
                                                        End If
                                                    End If

                                                    If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                                                        'Need to take into account what values this is at
                                                        Dim iMultipl As Integer = objLoyaltyReward.m_lCost * 100
                                                        Dim dAmtRemaining As Decimal = 0
                                                        If iMultipl <> 0 Then
                                                            ' Converts unspent points into money. For example,
                                                            ' 500 points with 100 already used at cost 1
                                                            ' (multiplier 100) gives 400 / 100 = 4.00. A
                                                            ' multiplier of 0 leaves 0, which reports "No Points
                                                            ' To Spend".
                                                            dAmtRemaining = CDec((lTotalpoints - lAlreadyPoints) / iMultipl)
                                                        End If
                                                        'from that gives £ remaing (maybe 0)
                                                        If dAmtRemaining > dTotalToPay Then
                                                            ' The amount offered is capped at what is still
                                                            ' owed. With 4.00 available and 2.50 to pay, at most
                                                            ' 2.50 can be redeemed.
                                                            dAmtRemaining = dTotalToPay
                                                        End If
                                                        If dAmtRemaining > 0 Then
                                                            'Enter a value 
                                                            Dim dBalUsed As Decimal = 0
                                                            ' A timed numeric entry dialog with two decimal
                                                            ' places, prefilled with the most that can be
                                                            ' redeemed, so the operator can accept it or lower
                                                            ' it.
                                                            Dim objEntryForm As New frmEntry("Enter Value", 0, 6, False, False, String.Empty)
                                                            objEntryForm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                                            objEntryForm.DecimalPlaces = 2
                                                            objEntryForm.SetValue(dAmtRemaining)
                                                            objEntryForm.ShowDialog(m_ObjBaseForm)
                                                            ' The dialog result is copied before the form is
                                                            ' disposed, because both later checks need it after
                                                            ' the form is gone.
                                                            Dim DLG_RESULT As DialogResult = objEntryForm.DialogResult
                                                            If DLG_RESULT = DialogResult.OK Then
                                                                dBalUsed = objEntryForm.ReturnValue
                                                            End If
                                                            objEntryForm.Dispose()
                                                            objEntryForm = Nothing

                                                            ' Any result other than OK, for example a cancel,
                                                            ' returns an error with no message text and adds
                                                            ' nothing.
                                                            If DLG_RESULT = DialogResult.OK Then

                                                                If dBalUsed > 0 Then

                                                                    ' Entries above the cap are refused and the cap is
                                                                    ' shown. Zero or negative entries fail above, also
                                                                    ' without message text.
                                                                    If dBalUsed <= dAmtRemaining Then
                                                                        'Good
                                                                        'make this the pepper point
                                                                        Dim lPepperPoints As Integer = dBalUsed * iMultipl

                                                                        ' An adjustment missing from the cache is built in
                                                                        ' memory with only its number and the reward's
                                                                        ' description, enough for AddDiscount to name the
                                                                        ' line.
                                                                        If objCurrentAdjust Is Nothing Then
                                                                            objCurrentAdjust = New cAdjustmentsItem
                                                                            objCurrentAdjust.m_lAdjustMentNo = objLoyaltyReward.m_lAdjustMentNo
                                                                            objCurrentAdjust.SetDescription(objLoyaltyReward.Description)
                                                                        End If

                                                                        Dim dDiscValue As Decimal = dBalUsed
                                                                        ' The subtotal lines are taken off before the
                                                                        ' discount is added. The flag makes the final
                                                                        ' PrepareSubTotal rebuild them so they include the
                                                                        ' new line.
                                                                        If objTrans.DoneSubTotal Then
                                                                            bDoneSubTotal = True
                                                                            objTrans.RemoveSubTotalLines(mainModule.gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, mainModule.gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                                                        End If
                                                                        ' The value entered is added as a negative discount,
                                                                        ' so 2.50 becomes -2.50. The reward ID and the
                                                                        ' voucher system are passed with it, and the method
                                                                        ' name is passed as the caller.
                                                                        Dim objAdd As AddDiscountResult = objTrans.AddDiscount(objJournal, objCurrentClerk, objCurrentAdjust.m_lAdjustMentNo, objLoyaltyReward.Description, CDbl(dDiscValue * -1), mainModule.gblOptions.cThisECR, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, Nothing, mainModule.gblOptions.cThisECR.EcrLocation, cTransItem.eAddSource.mainkeyboard, CurrencySymbolFormatted, objLoyaltyReward.ID, cRedeemWebVoucher.enumVoucherSystem.ePepperVoucher, objLoyaltyReward.ID, 0, False, mainModule.gblOptions.szAppPath, "UseLoyaltyReward_Keyaction")
                                                                        ' When AddDiscount returns a line, it is tagged with
                                                                        ' the order ID and user from the reward-code line
                                                                        ' and with the reward ID and points spent, which the
                                                                        ' per-user usage count relies on. With no line
                                                                        ' returned, nothing is tagged and no error is set.
                                                                        If Not objAdd.m_objDiscitem Is Nothing Then
                                                                            objAdd.m_objDiscitem.OrderID = objTrLine.OrderID
                                                                            objAdd.m_objDiscitem.VoucherCodeUsed = objLoyaltyReward.ID
                                                                            objAdd.m_objDiscitem.PepperRewardID = objLoyaltyReward.ID
                                                                            objAdd.m_objDiscitem.CardPointsUsed = lPepperPoints
                                                                            objAdd.m_objDiscitem.VoucherSystem = cRedeemWebVoucher.enumVoucherSystem.ePepperVoucher
                                                                            objAdd.m_objDiscitem.UserID = objTrLine.UserID
                                                                        End If

                                                                        If bUnattended = False Then
                                                                            SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                                                        End If

                                                                    Else
                                                                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                                        objKeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Pepper Error")
                                                                        objKeyReturn.szText = cUsrTxt.Txt("Can Only Redeem Up to #1", FormatVal(dAmtRemaining))
                                                                    End If

                                                                Else
                                                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                                End If

                                                            Else
                                                                objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                            End If


                                                        Else
                                                            objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                            objKeyReturn.szText = cUsrTxt.Txt("No Points To Spend")
                                                        End If

                                                    End If


                                                End If

                                            Else
                                                objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                objKeyReturn.szText = cUsrTxt.Txt("Nothing To Redeem")

                                            End If


                                        Case Else
                                            Dim lAvailableTimes As Integer = 0
                                            ' Available uses are the reward's allowed quantity
                                            ' minus the times this reward ID has already been used
                                            ' for this user in the transaction.
                                            lAvailableTimes = objLoyaltyReward.m_lQtyAllowed - objTrans.PepperAdjustmentTriggeredTimes(objLoyaltyReward.ID, objTrLine.UserID)

                                            ' A cost of 0 is raised to 1 on the reward object
                                            ' itself. That changed value is what goes to
                                            ' TriggerAdjustment and into CardPointsUsed.
                                            If objLoyaltyReward.m_lCost = 0 Then
                                                objLoyaltyReward.m_lCost = 1
                                            End If

                                            If objKeyReturn.iRetCode = eNumRetCode.ResultOK Then
                                                'Work out the multiplier (ie whether they can use this multiple times)
                                                Dim iMulti As Integer = 1
                                                ' Multi-use rewards pass a multiplier of 0 to
                                                ' TriggerAdjustment and are never blocked by the
                                                ' count. With 1 allowed and 1 used, the 0 remaining
                                                ' is raised to 1.
                                                If objLoyaltyReward.m_bMulti Then
                                                    iMulti = 0  'allow way over use
                                                    If lAvailableTimes < 1 Then
                                                        lAvailableTimes = 1
                                                    End If
                                                Else
                                                    ' Single-use rewards pass 1, so the count decides.
                                                    ' With 1 allowed and 1 used, 0 remain and
                                                    ' "Adjustment Already used" is reported.
                                                    iMulti = 1  'Force limit of 1
                                                End If

                                                If lAvailableTimes > 0 Then
                                                    'OK they can use the reward
                                                    Dim objAdjusts As New EposDatabase.cAdjustments
                                                    ' The cached adjustment is used when present.
                                                    ' Otherwise an in-memory item with the reward's
                                                    ' adjustment number and description is built so
                                                    ' TriggerAdjustment has a number to fire.
                                                    Dim objCurrentAdjust As cAdjustmentsItem = objAdjusts.FindCache(objLoyaltyReward.m_lAdjustMentNo)
                                                    If objCurrentAdjust Is Nothing Then
                                                        objCurrentAdjust = New cAdjustmentsItem
                                                        objCurrentAdjust.m_lAdjustMentNo = objLoyaltyReward.m_lAdjustMentNo
                                                        objCurrentAdjust.SetDescription(objLoyaltyReward.Description)
                                                    End If

                                                    ' The subtotal is removed before the adjustment
                                                    ' fires and rebuilt at the end. The flag stays set
                                                    ' even if the trigger then fails, so the subtotal is
                                                    ' always put back.
                                                    If objTrans.DoneSubTotal Then
                                                        bDoneSubTotal = True
                                                        objTrans.RemoveSubTotalLines(mainModule.gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, mainModule.gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                                    End If
                                                    ' Fires the adjustment with szItemData as its tag,
                                                    ' the multiplier chosen above, this voucher system,
                                                    ' reward type eRedeem5LoyaltyReward and the reward
                                                    ' cost.
                                                    Dim Adjres As cTransaction.cAdjustmentResult = objTrans.TriggerAdjustment(mainModule.gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, objCurrentClerk, mainModule.gblOptions.cThisECR, objCurrentAdjust.m_lAdjustMentNo, _
                                                                                     objRearForm, objRearDisplay, objSalesBroadcast, False, False, _
                                                                                     False, objCCTVDevice, szItemData, iMulti, cRedeemWebVoucher.enumVoucherSystem.ePepperVoucher, String.Empty, 0, _
                                                                                     0, False, False, cTransItem.enumAdjustmentRewardType.eRedeem5LoyaltyReward, mainModule.gblOptions.cThisECR.EcrLocation, _
                                                                                     0, objLoyaltyReward.m_lCost, 0, False)
                                                    ' A retError result passes the adjustment's own
                                                    ' error text back to the key. Any other return code
                                                    ' counts as success, and the added lines are tagged.
                                                    If Adjres.ReturnCode = cTransaction.enumErrorStatus.retError Then
                                                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                        objKeyReturn.szText = Adjres.ErrorText
                                                    Else
                                                        If Not Adjres.AdjustmentLines Is Nothing Then
                                                            If Adjres.AdjustmentLines.Count > 0 Then
                                                                ' Each added line records the order and user from
                                                                ' the reward-code line, the reward ID as voucher
                                                                ' code and reward ID, the cost as points used, and
                                                                ' whether the reward is multi-use.
                                                                For Each objAdjLine As cTransItem In Adjres.AdjustmentLines
                                                                    objAdjLine.OrderID = objTrLine.OrderID
                                                                    objAdjLine.VoucherCodeUsed = objLoyaltyReward.ID
                                                                    objAdjLine.PepperRewardID = objLoyaltyReward.ID
                                                                    objAdjLine.CardPointsUsed = objLoyaltyReward.m_lCost
                                                                    objAdjLine.MultiUseDiscount = objLoyaltyReward.m_bMulti
                                                                    objAdjLine.VoucherSystem = cRedeemWebVoucher.enumVoucherSystem.ePepperVoucher
                                                                    objAdjLine.UserID = objTrLine.UserID
                                                                Next
                                                            End If
                                                        End If
                                                    End If

                                                    ' This refresh sits outside the error test, so on
                                                    ' attended terminals the rewards keyboard is rebuilt
                                                    ' even when TriggerAdjustment returned an error.
                                                    If bUnattended = False Then
                                                        SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                                    End If
                                                Else
                                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                                    objKeyReturn.szText = cUsrTxt.Txt("Adjustment Already used")
                                                End If

                                            End If
                                    End Select
                                Else
                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                    objKeyReturn.szText = cUsrTxt.Txt("Failed To Get Adjustment Reward")
                                End If
                            End If
                        Next

                    ' Reward-code lines belonging to szUserID are each processed, and the reward
                    ' is looked up by the ID in szItemData. Availability is counted per adjustment
                    ' number, reward ID, this voucher system and user.
                    Case eUseRewardType.eRedeemEagleEyeReward
                        Dim arrTrans As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.EagleEyeVoucherRewardCode)
                        For Each objTrLine As cTransItem In arrTrans
                            'work out if can use this reward number
                            'If there is a available user id and it isnt mine
                            If objTrLine.UserID = szUserID Then

                                'now work out if its available to use
                                Dim objLoyaltyReward As cCounterResult = Nothing
                                Try
                                    ' A failed lookup is sent to DoAssert and reported as "Failed
                                    ' to get reward id" for this line.
                                    objLoyaltyReward = objTrLine.GetLoyaltyRewardFromID(szItemData)
                                Catch ex As Exception
                                    DoAssert(ex)
                                End Try

                                If Not objLoyaltyReward Is Nothing Then
                                    ' For example, a reward allowed once and already triggered
                                    ' once for this user gives 1 - 1 = 0, reported as "Adjustment
                                    ' already used". Multi-use rewards get no override here.
                                    Dim iAvailableUseTimes As Integer = CInt(objLoyaltyReward.m_lQtyAllowed - objTrans.AdjustmentTriggeredTimes(objLoyaltyReward.m_lAdjustMentNo, objLoyaltyReward.ID, enumVoucherSystem.eEagleEye, objTrLine.UserID))
                                    If iAvailableUseTimes > 0 Then
                                        Dim objAdjusts As New EposDatabase.cAdjustments
                                        ' The adjustment comes from the cache, or is built in
                                        ' memory from the reward's adjustment number and
                                        ' description when the cache has none.
                                        Dim objCurrentAdjust As cAdjustmentsItem = objAdjusts.FindCache(objLoyaltyReward.m_lAdjustMentNo)
                                        If objCurrentAdjust Is Nothing Then
                                            objCurrentAdjust = New cAdjustmentsItem
                                            objCurrentAdjust.m_lAdjustMentNo = objLoyaltyReward.m_lAdjustMentNo
                                            objCurrentAdjust.SetDescription(objLoyaltyReward.Description)
                                        End If
                                        ' Same subtotal handling as the other branches: removed
                                        ' now, rebuilt once by PrepareSubTotal after the Select.
                                        If objTrans.DoneSubTotal Then
                                            bDoneSubTotal = True
                                            objTrans.RemoveSubTotalLines(mainModule.gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, mainModule.gblOptions.cThisECR, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                        End If
                                        ' Fires with a fixed multiplier of 1, this voucher system
                                        ' and the reward cost. szItemData is the tag the
                                        ' availability count matches on.
                                        Dim Adjres As cTransaction.cAdjustmentResult = objTrans.TriggerAdjustment(mainModule.gblOptions.szAppPath, 0, objJournal, CurrencySymbolFormatted, objCurrentClerk, mainModule.gblOptions.cThisECR, objCurrentAdjust.m_lAdjustMentNo, _
                                                                                         objRearForm, objRearDisplay, objSalesBroadcast, False, False, _
                                                                                         False, objCCTVDevice, szItemData, 1, enumVoucherSystem.eEagleEye, String.Empty, 0, _
                                                                                         0, False, False, cTransItem.enumAdjustmentRewardType.eRedeem5LoyaltyReward, mainModule.gblOptions.cThisECR.EcrLocation, _
                                                                                         0, objLoyaltyReward.m_lCost, 0, False)
                                        If Adjres.ReturnCode = cTransaction.enumErrorStatus.retError Then
                                            objKeyReturn.iRetCode = eNumRetCode.ResultError
                                            objKeyReturn.szText = Adjres.ErrorText
                                        Else
                                            If Not Adjres.AdjustmentLines Is Nothing Then
                                                If Adjres.AdjustmentLines.Count > 0 Then
                                                    For Each objAdjLine As cTransItem In Adjres.AdjustmentLines
                                                        ' The wallet ID is carried over from the reward-code
                                                        ' line along with the user. The reward ID, cost and
                                                        ' multi-use flag go onto each added line.
                                                        objAdjLine.WalletId = objTrLine.WalletId
                                                        objAdjLine.VoucherCodeUsed = objLoyaltyReward.ID
                                                        objAdjLine.CardPointsUsed = objLoyaltyReward.m_lCost
                                                        objAdjLine.MultiUseDiscount = objLoyaltyReward.m_bMulti
                                                        objAdjLine.VoucherSystem = enumVoucherSystem.eEagleEye
                                                        objAdjLine.UserID = objTrLine.UserID
                                                    Next
                                                End If
                                            End If
                                        End If

                                        ' As in the previous branch, the keyboard refresh runs
                                        ' whether or not the trigger reported an error.
                                        If bUnattended = False Then
                                            SafeInitAdjustmentRewardsKeyboard(objJournal, True, True, objTrans)
                                        End If
                                    Else
                                        objKeyReturn.iRetCode = eNumRetCode.ResultError
                                        objKeyReturn.szText = cUsrTxt.Txt("Adjustment already used")
                                    End If
                                Else
                                    objKeyReturn.iRetCode = eNumRetCode.ResultError
                                    objKeyReturn.szText = cUsrTxt.Txt("Failed to get reward id")
                                End If
                            End If
                        Next

                End Select
            End If

            ' Runs once for whichever branch removed the subtotal, after all lines are added, even
            ' if a later step in that branch failed.
            If bDoneSubTotal Then
                PrepareSubTotal(objJournal, mainModule.gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, mainModule.gblOptions.cThisECR, objKeyEventArgs, bUnattended, False, True, False, 0)
            End If

        End If

        ' When no branch applied, for example with an unknown reward type, the result returned is
        ' the fresh one, with no text.
        Return objKeyReturn

    End Function

End Class
