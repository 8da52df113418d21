' Builds a sale's loyalty data from a card lookup, and puts loyalty cards onto a transaction.
' InitTransactionLoyalty copies a GetCardDetailsResult into a new cLoyaltyInfo. That includes diet
' records, points rewards and stamp cards. When a transaction is given, it also copies use
' restrictions and rewards, keeping only those whose adjustment is found in the local adjustment
' cache. The three Enter methods each take a card number, or ask for one through GetLoyaltyCardNo.
' Each checks the number, adds at most one line of its own kind to the transaction, and reports
' failure through m_bError and m_szText of a cEnterLoyaltyDetailsResult. The stamp and reward
' entry methods share GetEagleEyeCard for prompting and settings checks, and each disposes the
' request object right after its one service call.
Imports CustomControl
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Always returns a new cLoyaltyInfo, never Nothing. LoyaltyCard, its CustomerDetails and its
    ''' SchemeDetails are used without null checks, so the caller must supply all three. With
    ''' objTrans Nothing, the restriction and reward arrays are not built. With bFromPayment True,
    ''' only the restrictions are built: no adjustments are removed and the adjustment and stamp
    ''' rewards are skipped. objKeyEventArgs is used unchecked on the removal path, so it must be
    ''' set when the removal runs.
    ''' </summary>
    Private Function InitTransactionLoyalty(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, objCardDetails As cPosLinkLoyaltyRequests.GetCardDetailsResult, bLocalSchemeType As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, bFromPayment As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As cTransactionItems.cLoyaltyInfo
        Dim objNewLoyalty As New cTransactionItems.cLoyaltyInfo
        objNewLoyalty.CardNo = objCardDetails.LoyaltyCard.CardNo
        objNewLoyalty.ActivationCode = objCardDetails.LoyaltyCard.ActivationCode
        objNewLoyalty.Title = objCardDetails.LoyaltyCard.CustomerDetails.Title
        objNewLoyalty.PhoneNo = objCardDetails.LoyaltyCard.CustomerDetails.MobileNo
        objNewLoyalty.FirstName = objCardDetails.LoyaltyCard.CustomerDetails.Forename
        objNewLoyalty.LastName = objCardDetails.LoyaltyCard.CustomerDetails.Surname

        ' Diet records go through a cCustomerInfo used only as a builder. Its array grows by one
        ' per non-null record, and its DietReqData is copied out. For example, three records with
        ' the middle one Nothing give indexes 0 and 1, so the array length is 2.
        If objCardDetails.LoyaltyCard.CustomerDetails.CustomerDietRec IsNot Nothing Then
            If objCardDetails.LoyaltyCard.CustomerDetails.CustomerDietRec.Count > 0 Then
                Dim objCustomerInfo As New cCustomerInfo
                Dim lNoOfRecs As Integer
                For Each objDiet In objCardDetails.LoyaltyCard.CustomerDetails.CustomerDietRec
                    If objDiet IsNot Nothing Then
                        ' The next index is the current length, or 0 while the array is still
                        ' Nothing. ReDim Preserve then keeps the earlier entries.
                        If objCustomerInfo.m_arrDietReq Is Nothing Then
                            lNoOfRecs = 0
                        Else
                            lNoOfRecs = objCustomerInfo.m_arrDietReq.Length
                        End If
                        ReDim Preserve objCustomerInfo.m_arrDietReq(lNoOfRecs)
                        objCustomerInfo.m_arrDietReq(lNoOfRecs) = New cCustomerInfo.cDietRequirementsRec
                        objCustomerInfo.m_arrDietReq(lNoOfRecs).m_eRule = objDiet.DietRule
                        objCustomerInfo.m_arrDietReq(lNoOfRecs).m_lOffset = objDiet.Offset
                    End If
                Next
                ' DietReqData is set only when the source list has entries; otherwise it keeps its
                ' default.
                objNewLoyalty.DietReqData = objCustomerInfo.DietReqData
            End If
        End If
        objNewLoyalty.m_bEMailValidated = objCardDetails.LoyaltyCard.CustomerDetails.EMailValidated
        objNewLoyalty.m_lCustomerNo = objCardDetails.LoyaltyCard.CustomerDetails.Customer
        objNewLoyalty.OpeningPoints = objCardDetails.LoyaltyCard.CustomerDetails.LoyaltyPoints
        objNewLoyalty.m_dOpeningCash = objCardDetails.LoyaltyCard.CustomerDetails.CashValue   'opening CashValue
        objNewLoyalty.m_dMinSpend = objCardDetails.LoyaltyCard.SchemeDetails.MinSpend
        objNewLoyalty.PeriodAllowanceFromTime = objCardDetails.LoyaltyCard.SchemeDetails.PeriodAllowanceFromTime
        objNewLoyalty.PeriodAllowanceToTime = objCardDetails.LoyaltyCard.SchemeDetails.PeriodAllowanceToTime
        objNewLoyalty.PeriodAllowancePlu = objCardDetails.LoyaltyCard.SchemeDetails.PeriodAllowancePlu

        ' Without a current clerk, m_lClerkID keeps its default.
        If Not objCurrentClerk Is Nothing Then
            objNewLoyalty.m_lClerkID = objCurrentClerk.ClerkID
        End If

        objNewLoyalty.m_dAmountSpent = objCardDetails.LoyaltyCard.SchemeDetails.AmountSpent
        objNewLoyalty.m_dCashDailyTolerance = objCardDetails.LoyaltyCard.SchemeDetails.CashDailyTolerance

        objNewLoyalty.SignUpDate = objCardDetails.LoyaltyCard.CustomerDetails.SignUpDate
        objNewLoyalty.CashPeriod = objCardDetails.LoyaltyCard.SchemeDetails.CashPeriod
        objNewLoyalty.CashDailyLimit = objCardDetails.LoyaltyCard.SchemeDetails.CashDailyAllowance
        objNewLoyalty.DailyCreditValue = objCardDetails.LoyaltyCard.CustomerDetails.DailyCreditValue
        objNewLoyalty.m_dDailyDebitValue = objCardDetails.LoyaltyCard.CustomerDetails.DailyDebitValue
        objNewLoyalty.m_dTodaysTotalSpend = objCardDetails.LoyaltyCard.CustomerDetails.TotalSpendToday
        objNewLoyalty.m_dMaxDailySpend = objCardDetails.LoyaltyCard.SchemeDetails.MaxDailySpend
        objNewLoyalty.m_lAdjustmentNo = objCardDetails.LoyaltyCard.SchemeDetails.AdjustmentNo
        objNewLoyalty.m_dpercOfSaleAllowedToRedeem = objCardDetails.LoyaltyCard.SchemeDetails.PercOfSaleAllowedToRedeem

        ' m_bOffLine comes from the lookup result, while m_bOffLineSchemeType comes from the
        ' caller's bLocalSchemeType, so the two can differ.
        objNewLoyalty.m_bOffLine = objCardDetails.OffLineRecord
        objNewLoyalty.m_lSchemeNo = objCardDetails.LoyaltyCard.SchemeDetails.SchemeNo
        objNewLoyalty.m_bOffLineSchemeType = bLocalSchemeType
        objNewLoyalty.m_dPointValue = objCardDetails.LoyaltyCard.SchemeDetails.RedValue
        objNewLoyalty.m_dMaxCreditLimit = objCardDetails.LoyaltyCard.SchemeDetails.MaxCreditLimit
        objNewLoyalty.m_eLoyaltySchemeType = objCardDetails.LoyaltyCard.SchemeDetails.LoyaltySchemeType
        objNewLoyalty.m_lFlags1 = objCardDetails.LoyaltyCard.SchemeDetails.Flags1
        objNewLoyalty.m_dSpendToDateReset = objCardDetails.LoyaltyCard.SpendToDateReset
        objNewLoyalty.m_lRedeemBasketNo = objCardDetails.LoyaltyCard.SchemeDetails.RedeemBasketNo
        objNewLoyalty.MaxPointsPerTrans = objCardDetails.LoyaltyCard.SchemeDetails.MaxPointsPerTrans
        objNewLoyalty.MaxRedeemPerTrans = objCardDetails.LoyaltyCard.SchemeDetails.MaxRedeemPerTrans

        ' Each non-null reward becomes a cPointsRewardRec, with both dates built by MakeDate from
        ' day, month and year parts. These calls have no Try, so an exception from MakeDate here
        ' leaves the whole method. The stamp-card dates below are handled differently.
        If objCardDetails.LoyaltyCard.Rewards IsNot Nothing Then
            If objCardDetails.LoyaltyCard.Rewards.Count > 0 Then
                For Each objReward In objCardDetails.LoyaltyCard.Rewards
                    If objReward IsNot Nothing Then
                        Dim objNewReward As New cTransactionItems.cLoyaltyInfo.cPointsRewardRec
                        objNewReward.m_lRewardNo = objReward.RewardNo
                        objNewReward.m_szTitle = objReward.Title
                        objNewReward.m_szDetails = objReward.Details
                        objNewReward.m_bUseDates = objReward.UseDates
                        objNewReward.m_iPoints = objReward.Points
                        objNewReward.m_dtFromDate = cUtilities.MakeDate(objReward.StartDay, objReward.StartMonth, objReward.StartYear)
                        objNewReward.m_dtToDate = cUtilities.MakeDate(objReward.EndDay, objReward.EndMonth, objReward.EndYear)
                        objNewReward.m_lAdjustmentNo = objReward.AdjustmentNo
                        objNewLoyalty.AddReward(objNewReward)
                    End If
                Next
            End If
        End If
        ' Stamp cards whose LoyaltyStampCardQualifyItems is Nothing are skipped entirely, even
        ' when their other fields are filled. A non-null but empty list still adds the stamp, with
        ' no qualify items.
        If objCardDetails.LoyaltyCard.StampCards IsNot Nothing Then
            If objCardDetails.LoyaltyCard.StampCards.Count > 0 Then
                Dim objStamp As cTransactionItems.cLoyaltyInfo.cStampRec
                For Each objSC In objCardDetails.LoyaltyCard.StampCards
                    If objSC IsNot Nothing Then
                        If objSC.LoyaltyStampCardQualifyItems IsNot Nothing Then
                            objStamp = New cTransactionItems.cLoyaltyInfo.cStampRec
                            objStamp.m_szStampDescription = objSC.StampDescription
                            objStamp.m_szDescription = objSC.Description
                            objStamp.m_lPeriodStampCount = objSC.PeriodStampCount
                            objStamp.m_lOpeningStampCount = objSC.OpeningStampCount
                            objStamp.m_lOffset = objSC.Offset
                            objStamp.m_iTotalStamps = objSC.TotalStamps
                            objStamp.m_iRewardVaildDays = objSC.RewardValidDays
                            ' The source's MaxRewardsPerVisit and MaxRewardsPerQty go into the
                            ' stamp's m_iMaxStampsPerVisit and m_iMaxStampsPerQty.
                            objStamp.m_iMaxStampsPerVisit = objSC.MaxRewardsPerVisit
                            objStamp.m_iMaxStampsPerQty = objSC.MaxRewardsPerQty
                            objStamp.m_iMaxRewardStartOffset = objSC.MaxRewardStartOffset
                            objStamp.m_iFlags1 = objSC.Flags1
                            objStamp.m_eQualifyMethod = objSC.QualifyMethod
                            objStamp.m_dMinSpend = objSC.MinSpend
                            objStamp.m_eMaxRewardMethod = objSC.MaxRewardMethod
                            objStamp.m_iMaxRewardStartOffset = objSC.MaxRewardStartOffset

                            ' Each date has its own Try, so a bad active-to date does not stop the
                            ' active-from date from being set. A date that fails keeps the value
                            ' it had, and DoAssert receives the exception.
                            Try
                                objStamp.m_dtRewardActiveTo = cUtilities.MakeDate(objSC.RewardActiveToDay, objSC.RewardActiveToMonth, objSC.RewardActiveToYear)
                            Catch ex As Exception
                                DoAssert(ex)
                            End Try
                            Try
                                objStamp.m_dtRewardActiveFrom = cUtilities.MakeDate(objSC.RewardActiveFromDay, objSC.RewardActiveFromMonth, objSC.RewardActiveFromYear)
                            Catch ex As Exception
                                DoAssert(ex)
                            End Try


                            ' Qualify items that are Nothing are skipped. Each remaining item is
                            ' added by its type and offset.
                            For Each objQualify In objSC.LoyaltyStampCardQualifyItems
                                If objQualify IsNot Nothing Then
                                    objStamp.AddQualifyItem(objQualify.ItemType, objQualify.ItemOffset)
                                End If
                            Next


                            objNewLoyalty.AddStamp(objStamp)
                        End If
                    End If
                Next
            End If
        End If

        ' The restriction and reward arrays below are only built when there is a transaction to
        ' apply them to.
        If objTrans IsNot Nothing Then
            Dim bOnlyAllowedIfSignedUp As Boolean
            Dim objAdj As cAdjustments
            Dim lNoRecs As Integer
            Dim cr As cPosLinkLoyaltyRequests.CounterRec
            Dim szAdjusts As String

            ' Only the fifth boolean argument is a variable, so bOnlyAllowedIfSignedUp is the only
            ' flag this method takes from m_lFlags1. It decides whether the adjustments are
            ' removed further down.
            cRecordset.ConvertDecimalToFlag(objNewLoyalty.m_lFlags1, False, False, False, False, bOnlyAllowedIfSignedUp, False, False, False, False, False, False, False, False, False, False, False)

            ' This cAdjustments object is only used for FindCache lookups. Any restriction or
            ' reward whose adjustment number is not found there is dropped.
            objAdj = New cAdjustments
            lNoRecs = 0

            szAdjusts = String.Empty
            ' lNoRecs counts the accepted restrictions, starting at 0 on this new object. For
            ' example, restrictions for adjustments 12, 40 and 7, with 40 unknown, give an array
            ' of length 2 and szAdjusts "12,7,".
            If objCardDetails.LoyaltyCard.LoyaltyUseRestrictions IsNot Nothing Then
                For Each cr In objCardDetails.LoyaltyCard.LoyaltyUseRestrictions
                    If objAdj.FindCache(cr.AdjustMentNo) IsNot Nothing Then 'Only accept if Adjustment is known
                        ReDim Preserve objNewLoyalty.m_arrAdjustments(lNoRecs)
                        objNewLoyalty.m_arrAdjustments(lNoRecs) = New cTransactionItems.cLoyaltyInfo.cCounterResult
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_dtDateFrom = cr.DateFrom
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_dtDateTo = cr.DateTo
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_eNumApplyTypes = CType(cr.ApplyTypes, cTransactionItems.cLoyaltyInfo.eApplyTypes)
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_eNumDateTypes = CType(cr.DateTypes, cTransactionItems.cLoyaltyInfo.eDateTypes)
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_lAdjustMentNo = cr.AdjustMentNo
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_lQtyAllowed = cr.Allowed
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_lQtyUsed = cr.Used
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_lLongData = cr.LongData
                        ' The record's OnlyAllowedIfSignedUp is stored as
                        ' m_bOnlyAllowedIfEmailValidated. Only this restriction array carries it;
                        ' the reward arrays do not.
                        objNewLoyalty.m_arrAdjustments(lNoRecs).m_bOnlyAllowedIfEmailValidated = cr.OnlyAllowedIfSignedUp
                        ' Every accepted number is followed by a comma, so the list always ends
                        ' with one. It stays empty when nothing is accepted.
                        szAdjusts = szAdjusts & cr.AdjustMentNo & ","
                        lNoRecs += 1
                    End If
                Next
            End If

            If bFromPayment = False Then
                ' When the scheme flag is set, RemoveAllAdjustments runs on the transaction and is
                ' passed the comma list of accepted restriction numbers. This happens before the
                ' rewards below are read.
                If bOnlyAllowedIfSignedUp = True Then
                    objTrans.RemoveAllAdjustments(gblOptions.szAppPath, cLog.eLogType.Unknown, objJournal,
                                                                         CurrencySymbolFormatted, objCurrentClerk,
                                                                         gblOptions.cThisECR,
                                                                         objSalesBroadcast, objRearForm,
                                                                         objRearDisplay, objCCTVDevice, szAdjusts, objKeyEventArgs.SecurityClerkOverride)
                End If

                ' The -1 is never used as an index. Each append below recomputes lNoRecs from the
                ' length of its own target array.
                lNoRecs = -1
                If Not objCardDetails.LoyaltyCard.AdjustmentRewards Is Nothing Then
                    For Each cr In objCardDetails.LoyaltyCard.AdjustmentRewards
                        If objAdj.FindCache(cr.AdjustMentNo) IsNot Nothing Then
                            ' Only adjustment rewards with a positive Allowed count are kept.
                            ' Records with zero or a negative count are ignored even when their
                            ' adjustment is known.
                            If cr.Allowed > 0 Then
                                If objNewLoyalty.m_arrLoyaltyRewards Is Nothing Then
                                    lNoRecs = 0
                                Else
                                    lNoRecs = objNewLoyalty.m_arrLoyaltyRewards.Length
                                End If
                                ReDim Preserve objNewLoyalty.m_arrLoyaltyRewards(lNoRecs)
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs) = New cTransactionItems.cLoyaltyInfo.cCounterResult
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_dtDateFrom = cr.DateFrom
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_dtDateTo = cr.DateTo
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_eNumApplyTypes = CType(cr.ApplyTypes, cTransactionItems.cLoyaltyInfo.eApplyTypes)
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_eNumDateTypes = CType(cr.DateTypes, cTransactionItems.cLoyaltyInfo.eDateTypes)
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_lAdjustMentNo = cr.AdjustMentNo
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_lQtyAllowed = cr.Allowed
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_lQtyUsed = cr.Used
                                objNewLoyalty.m_arrLoyaltyRewards(lNoRecs).m_lLongData = cr.LongData
                            End If
                        End If
                    Next
                End If


                ' Stamp-card rewards are nested three deep. Every adjustment detail with a
                ' positive, cached adjustment number adds its own entry. For example, one reward
                ' whose two adjustment sets each hold one known adjustment gives two entries. Both
                ' carry that reward's ID, StampsRemain and StampOffset.
                If Not objCardDetails.LoyaltyCard.StampCardRewards Is Nothing Then
                    For Each objStampCardReward In objCardDetails.LoyaltyCard.StampCardRewards
                        If objStampCardReward IsNot Nothing Then
                            If objStampCardReward.Adjustments IsNot Nothing Then
                                For Each objStampAdjustment In objStampCardReward.Adjustments
                                    If objStampAdjustment IsNot Nothing Then
                                        If objStampAdjustment.Adjustments IsNot Nothing Then
                                            For Each objAdjustmentDet In objStampAdjustment.Adjustments
                                                If objAdjustmentDet IsNot Nothing Then
                                                    If objAdjustmentDet.AdjustmentNo > 0 Then
                                                        If objAdj.FindCache(objAdjustmentDet.AdjustmentNo) IsNot Nothing Then 'Only accept if Adjustment is known
                                                            If objNewLoyalty.m_arrStampRewards Is Nothing Then
                                                                lNoRecs = 0
                                                            Else
                                                                lNoRecs = objNewLoyalty.m_arrStampRewards.Length
                                                            End If
                                                            ReDim Preserve objNewLoyalty.m_arrStampRewards(lNoRecs)
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs) = New cTransactionItems.cLoyaltyInfo.cCounterResult
                                                            ' Stamp rewards always get eStart and eDates, a used
                                                            ' count of 0 and no copied dates. The reward's ID is
                                                            ' kept in m_lLongData.
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs).m_eNumApplyTypes = cTransactionItems.cLoyaltyInfo.eApplyTypes.eStart
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs).m_eNumDateTypes = cTransactionItems.cLoyaltyInfo.eDateTypes.eDates
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs).m_lAdjustMentNo = objAdjustmentDet.AdjustmentNo
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs).m_lQtyAllowed = objStampCardReward.StampsRemain
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs).m_lQtyUsed = 0
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs).m_lLongData = objStampCardReward.ID
                                                            objNewLoyalty.m_arrStampRewards(lNoRecs).m_lStampOffset = objStampCardReward.StampOffset
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If

        End If
        ' Scheme messages are copied slot by slot into the existing m_szMessage. That array must
        ' already have at least as many slots as the source, or the index goes out of range.
        If Not objCardDetails.LoyaltyCard.SchemeDetails.Message Is Nothing Then
            For lIndex = 0 To objCardDetails.LoyaltyCard.SchemeDetails.Message.Length - 1
                objNewLoyalty.m_szMessage(lIndex) = objCardDetails.LoyaltyCard.SchemeDetails.Message(lIndex)
            Next
        End If
        ' Sign-up messages follow the same slot-by-slot rule, into m_szSignUpMessage.
        If Not objCardDetails.LoyaltyCard.SignUpMessage Is Nothing Then
            For lIndex = 0 To objCardDetails.LoyaltyCard.SignUpMessage.Length - 1
                objNewLoyalty.m_szSignUpMessage(lIndex) = objCardDetails.LoyaltyCard.SignUpMessage(lIndex)
            Next
        End If
        Return objNewLoyalty
    End Function

    ''' <summary>
    ''' Adds an external loyalty card line to the sale. The company code and location code must both
    ''' be set; the company code is checked first, so if both are missing only the company message
    ''' is reported. A number passed in is cut at '='. If none is passed and the till is attended,
    ''' the operator is asked for one. With no transaction, the result still returns the card number
    ''' and rule name, but nothing is added.
    ''' </summary>
    Private Function EnterExternalLoyaltyDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, bUnattended As Boolean, ByVal bAlphaEntry As Boolean, ByVal bCheckCheckDigit As Boolean,
                                          ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, objThisEcr As cECRRec) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        objResult.m_szText = String.Empty
        objResult.m_bError = False

        If cGlobalOptions.GetOption.CompanyCode.Length > 0 Then
            If cGlobalOptions.GetOption.LocationCode.Length > 0 Then
                ' A Nothing card number becomes empty, so the Length checks below cannot fail on
                ' it.
                If szCardNo Is Nothing Then
                    szCardNo = String.Empty
                Else
                    If szCardNo.Length > 0 Then
                        Dim lPos As Integer
                        ' Everything from the first '=' on is dropped. Mid is 1-based, so Mid(s,
                        ' 1, lPos) keeps exactly the lPos characters before the 0-based index:
                        ' "1234=99" becomes "1234".
                        lPos = szCardNo.IndexOf("=")
                        If lPos > -1 Then
                            szCardNo = Mid(szCardNo, 1, lPos)
                        End If
                    End If
                End If
                Dim bManualEntry = False
                If szCardNo.Length = 0 Then
                    ' When unattended, no prompt is shown, so an empty number falls through to the
                    ' error without text.
                    If Not bUnattended Then
                        Dim objRes = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bAlphaEntry, (cMagCardConfig.eNumCardTypes.eLoyaltyCardNumber))
                        szCardNo = objRes.m_szCardNo
                        bManualEntry = objRes.m_bManualEntry
                        ' The same '=' cut is applied to the number returned by the prompt.
                        If szCardNo.Length > 0 Then
                            Dim lPos As Integer
                            lPos = szCardNo.IndexOf("=")
                            If lPos > -1 Then
                                szCardNo = Mid(szCardNo, 1, lPos)
                            End If
                        End If
                    End If
                End If
                If szCardNo.Length > 0 Then
                    If Not objResult.m_bError Then
                        ' With check digits on, the number must be exactly 16 characters and pass
                        ' ValidLuhn. A 15-character number gets the length message without the
                        ' checksum being tried.
                        If bCheckCheckDigit = True Then
                            If szCardNo.Length = 16 Then
                                If cUtilities.ValidLuhn(szCardNo) = False Then
                                    objResult.m_bError = True
                                    objResult.m_szText = cUsrTxt.Txt("Invalid Card (CheckSum Not Valid)")
                                End If
                            Else
                                objResult.m_bError = True
                                objResult.m_szText = cUsrTxt.Txt("Card Number Must Be 16 Digits")
                            End If
                        End If
                    End If
                    If objResult.m_bError = False Then
                        Dim objMagCardConfig As New cMagCardConfig
                        Dim objRes As cMagCardConfig.cGetCardTypeResult
                        Dim szCardName = String.Empty 'kill warning
                        ' The card type is looked up as keyboard entry. When no rule matches, the
                        ' name stays empty.
                        objRes = objMagCardConfig.GetCardType(gblOptions.szAppPath, cKeyboardWedge.ReaderTypes.eKeyboardEntry, String.Empty, szCardNo, String.Empty, gblOptions.cThisECR, cMagCardConfig.eNumCardTypes.eNone)
                        If Not objRes Is Nothing Then szCardName = objRes.m_szRuleDesc
                        objResult.m_szCardNo = szCardNo
                        objResult.m_szName = szCardName
                        If Not objTrans Is Nothing Then
                            ' A sale takes only one external loyalty line. A second card is
                            ' refused, and the message gives the card already used on a second
                            ' line.
                            Dim objCardNumberCheck = objTrans.GetLineItem(cTransItem.eLineTypes.ExternalLoyalty)
                            If objCardNumberCheck Is Nothing Then
                                objTrans.AddExternalLoyaltyCard(objJournal, CurrencySymbolFormatted, szCardNo, 0, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, szCardName, bManualEntry)
                            Else
                                objResult.m_bError = True
                                objResult.m_szText = cUsrTxt.Txt("Already Using Card") & vbCrLf & objCardNumberCheck.CardNoUsed
                            End If
                        End If
                    End If
                Else
                    ' An empty number here comes from an unattended call or an empty prompt. It
                    ' sets the error but leaves the text empty.
                    objResult.m_bError = True
                End If
            Else
                objResult.m_bError = True
                objResult.m_szText = cUsrTxt.Txt("No Location Code Setup")
            End If
        Else
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.Txt("No Company Code Setup")
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Shows a modal entry form owned by m_ObjBaseForm: the alphanumeric form when bAlphaEntry is
    ''' set, otherwise the numeric one. Only an OK result returns the text and the reader type used;
    ''' any other result sets m_bCancel.
    ''' </summary>
    Private Function GetLoyaltyCardNo(ByVal szTitle As String, bAlphaEntry As Boolean, ByVal eMagCardType As cMagCardConfig.eNumCardTypes) As GetLoyaltyCardNoResult

        Dim objResult As New GetLoyaltyCardNoResult

        If bAlphaEntry Then

            Dim objEntry As New frmAlphaEntry(szTitle, eMagCardType, 0, False, False, True, False)
            objEntry.InitWithBkSpace()

            objEntry.ShowDialog(m_ObjBaseForm)

            If objEntry.DialogResult = DialogResult.OK Then
                objResult.m_szCardNo = objEntry.ReturnString
                objResult.m_eReaderType = objEntry.SwipeTypeUsed
            Else
                objResult.m_bCancel = True
            End If

            ' The entered string and reader type are read before Dispose, since the form cannot be
            ' used after it.
            objEntry.Dispose()
            objEntry = Nothing

        Else

            ' The numeric form also gets the eAllowScanOnSegments global flag.
            Dim objEntry As New frmEntry(szTitle, eMagCardType, 0, False, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAllowScanOnSegments), String.Empty)
            objEntry.InitWithBkSpace()

            objEntry.ShowDialog(m_ObjBaseForm)

            If objEntry.DialogResult = DialogResult.OK Then
                objResult.m_szCardNo = objEntry.ReturnString
                objResult.m_eReaderType = objEntry.SwipeTypeUsed
            Else
                objResult.m_bCancel = True
            End If

            objEntry.Dispose()
            objEntry = Nothing

        End If
        ' m_bManualEntry is only set for a non-empty number whose reader type is eNone. A number
        ' that came through a reader is not counted as manual.
        If objResult.m_szCardNo.Length > 0 Then
            If objResult.m_eReaderType = cKeyboardWedge.ReaderTypes.eNone Then
                objResult.m_bManualEntry = True
            End If
        End If


        Return objResult
    End Function



    ''' <summary>
    ''' Asks for an EagleEye card when none is given, as EnterExternalLoyaltyDetails does, and
    ''' checks that the EagleEye POS Connect settings are there. Returns the request object, or
    ''' Nothing with the error in objResult.
    ''' </summary>
    Private Function GetEagleEyeCard(ByRef objResult As cEnterLoyaltyDetailsResult, ByRef szCardNo As String, ByRef bManualEntry As Boolean, ByVal bUnattended As Boolean,
                                     ByVal bAlphaEntry As Boolean, ByVal eCardType As cMagCardConfig.eNumCardTypes, ByVal objThisEcr As cECRRec) As cEagleEyeRequests
        ' The error title is set first, so every later error on this result carries it. That
        ' includes the errors the callers report after this method returns.
        objResult.m_szMsgBoxTitleText = cUsrTxt.Txt("EagleEye Error")
        If szCardNo Is Nothing Then szCardNo = String.Empty
        ' This path trims the number but does not cut it at '=', unlike
        ' EnterExternalLoyaltyDetails.
        szCardNo = Trim(szCardNo)
        bManualEntry = False
        If szCardNo.Length = 0 Then
            ' When unattended, the method stops with "No Card Number" rather than prompting.
            If bUnattended Then
                objResult.m_bError = True
                objResult.m_szText = cUsrTxt.Txt("No Card Number")
                Return Nothing
            End If
            Dim objRes As GetLoyaltyCardNoResult = GetLoyaltyCardNo(cUsrTxt.Txt("Enter Card Number"), bAlphaEntry, eCardType)
            szCardNo = Trim(objRes.m_szCardNo)
            bManualEntry = objRes.m_bManualEntry
            ' A cancelled or empty prompt returns an error with no text.
            If szCardNo.Length = 0 Then
                objResult.m_bError = True
                Return Nothing
            End If
        End If
        ' The number is stored before the settings check, so a settings error still shows which
        ' card was tried.
        objResult.m_szCardNo = szCardNo

        Dim objInterface As cInterfaces.cEagleEyeInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eit_EagleEye, gblOptions.szAppPath), cInterfaces.cEagleEyeInterface)
        ' OrElse stops at the first true test, so the settings are never read when GetInterFace
        ' gives Nothing. All three POSConnect values must be non-empty. The URL, user name,
        ' password and merchant values passed below are not checked.
        If objInterface Is Nothing OrElse objInterface.POSConnect_URL.Length = 0 OrElse objInterface.POSConnect_ClientID.Length = 0 OrElse objInterface.POSConnect_Secret.Length = 0 Then
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.Txt("No URL Configured In Interfaces")
            Return Nothing
        End If
        ' The request also takes the global location and company codes. The caller owns the
        ' returned object and must dispose it.
        Return New cEagleEyeRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode,
                                     objInterface.UserName, objInterface.Password, objInterface.MerchantID, gblOptions.szVersionString, objInterface.POSConnect_URL,
                                     objInterface.POSConnect_ClientID, objInterface.POSConnect_Secret)
    End Function

    ''' <summary>
    ''' Puts an EagleEye stamp card on the sale: the card's token is verified with EagleEye and
    ''' added as the sale's EagleEye token line, which ProcessEagleEyeToken stamps when the sale
    ''' ends. A sale takes one token.
    ''' </summary>
    Private Function EnterEagleEyeStampCardDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByRef objCurrentClerk As cClerkRec,
                                                   ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal bAlphaEntry As Boolean,
                                                   ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        ' There is nothing to add a token to without a transaction.
        If objTrans Is Nothing Then
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.NoTransaction
            Return objResult
        End If
        ' Any existing token line blocks a second card, error-corrected or not. This differs from
        ' the reward-customer check below.
        Dim objExisting As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.EagleEyeToken)
        If objExisting IsNot Nothing Then
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & objExisting.CardNoUsed
            Return objResult
        End If

        Dim bManualEntry As Boolean
        ' szCardNo is passed ByRef, so the trimmed or prompted number is the one verified and
        ' added below.
        Dim objRequests As cEagleEyeRequests = GetEagleEyeCard(objResult, szCardNo, bManualEntry, bUnattended, bAlphaEntry, cMagCardConfig.eNumCardTypes.eLoyaltyCardNumber, objThisEcr)
        If objRequests Is Nothing Then Return objResult

        Dim objVerify As cEagleEyeRequests.cAccountVerifyResult = objRequests.AccountVerify(szCardNo, cEagleEyeRequests.eNumMessageType.eVerify)
        ' The request object is disposed straight after its one call, before its result is
        ' checked, so each error return below leaves nothing open.
        objRequests.Dispose()
        If objVerify.m_bError Then
            objResult.m_bError = True
            objResult.m_szText = objVerify.m_szError
            Return objResult
        End If
        ' Without key event arguments, the security clerk override defaults to 0.
        Dim lSecurityClerkOverride As Long = 0
        If objKeyEventArgs IsNot Nothing Then lSecurityClerkOverride = objKeyEventArgs.SecurityClerkOverride
        ' The line returned by AddEagleEyeToken is passed back to the caller in m_objCustomer.
        objResult.m_objCustomer = objTrans.AddEagleEyeToken(objJournal, CurrencySymbolFormatted, szCardNo, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast,
                                                            objCCTVDevice, lSecurityClerkOverride, bManualEntry)
        Return objResult
    End Function

    ''' <summary>
    ''' Puts an EagleEye rewards customer on the sale: the card opens the customer's wallet with
    ''' EagleEye, and the customer line keeps the wallet and its reference for the end of the
    ''' sale. A sale takes one such customer.
    ''' </summary>
    Private Function EnterEagleEyeReawrdCardDetails(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal szCardNo As String, ByRef objCurrentClerk As cClerkRec,
                                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal bAlphaEntry As Boolean,
                                                    ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal objThisEcr As cECRRec) As cEnterLoyaltyDetailsResult
        Dim objResult As New cEnterLoyaltyDetailsResult
        If objTrans Is Nothing Then
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.NoTransaction
            Return objResult
        End If
        ' Only a customer line that is not error-corrected blocks a new card. After a correction,
        ' another card can be entered.
        Dim objExisting As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eEagleEyeRewardCustomer)
        If objExisting IsNot Nothing AndAlso Not objExisting.ErrorCorrected Then
            objResult.m_bError = True
            objResult.m_szText = cUsrTxt.Txt("Already Using Card") & ": " & objExisting.CardNoUsed
            Return objResult
        End If

        Dim bManualEntry As Boolean
        ' The prompt uses the eEagleEyeRewards card type, not the loyalty card type used for stamp
        ' tokens.
        Dim objRequests As cEagleEyeRequests = GetEagleEyeCard(objResult, szCardNo, bManualEntry, bUnattended, bAlphaEntry, cMagCardConfig.eNumCardTypes.eEagleEyeRewards, objThisEcr)
        If objRequests Is Nothing Then Return objResult

        Dim objCustomer As cEagleEyeRequests.cGetLoyaltyCustomerResult = objRequests.GetLoyaltyCustomer(szCardNo, False)
        objRequests.Dispose()
        ' A lookup error is returned as the message text. The title set by GetEagleEyeCard stays
        ' on the result.
        If objCustomer.m_bError Then
            objResult.m_bError = True
            objResult.m_szText = objCustomer.m_szError
            Return objResult
        End If
        ' The customer's name, wallet ID and stamp balance are copied into the result for the
        ' caller. The stamp balance goes into m_lPointsBalance.
        objResult.m_szName = objCustomer.Description
        objResult.m_szExternalId = objCustomer.m_szwalletId
        objResult.m_lPointsBalance = objCustomer.m_iStampBalance
        Dim lSecurityClerkOverride As Long = 0
        If objKeyEventArgs IsNot Nothing Then lSecurityClerkOverride = objKeyEventArgs.SecurityClerkOverride
        ' The customer line keeps the card number, description, wallet ID, reference and stamp
        ' balance. The line is returned in m_objCustomer.
        objResult.m_objCustomer = objTrans.AddEagleEyeRewardCustomer(objJournal, CurrencySymbolFormatted, szCardNo, objCustomer.Description, objCustomer.m_szwalletId, objCustomer.m_szReference,
                                                                     objCustomer.m_iStampBalance, objThisEcr, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice,
                                                                     lSecurityClerkOverride, bManualEntry)
        Return objResult
    End Function
End Class
