' Applies loyalty-scheme rewards to a transaction at subtotal, with one private routine per scheme
' on the partial cEposEngine class. Each routine takes the transaction's uncorrected card or
' points lines for its scheme and keeps the ones that match the user or customer filter it was
' given. For each kept line it removes that member's earlier auto-added voucher lines, then adds
' rewards again. The 5 Loyalty, PlayTech Neon and ThankQ routines find adjustment numbers
' themselves and fire any not yet triggered through Adjustment_KeyAction. The Pepper and Eagle Eye
' routines ask GetAllowedAdjustments for auto-apply rewards and fire them with
' objTrans.TriggerAdjustment; every resulting line is then tagged with the scheme's voucher system
' and member data.
Imports System.Data.SqlClient
Imports EposDatabase.cTransaction
Imports CustomControl.CustomJournal
Imports EposDatabase.cTransItem
Imports EposDatabase.cItemsRec
Imports EposDatabase.cClerkRec
Imports EposDatabase.cTransTotals
Imports EposDatabase.cAdjustmentsItem
Imports EposDatabase.cCardsitem
Imports System.Math


Imports PosLink.mainModule
Imports EposDatabase
Imports EposDatabase.cOptions
Imports EposDatabase.cLog
Imports EposDatabase.cKeyActionRec
Imports EposDatabase.cAdjustments
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports CustomControl
Imports System.Windows.Forms



Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "process subtotal"

    ''' <summary>
    ''' For each 5 Loyalty line that passes the user filter, clears that user's auto-added
    ''' FiveLoyalty lines and decodes the member profile held in the line's StringData1. Every
    ''' voucher flagged auto-apply that has not been triggered yet is then fired through
    ''' Adjustment_KeyAction as a CARDPOINTS reward with the eSSTAddCardPoints trigger source.
    ''' szUserID must not be Nothing, because its Length is read.
    ''' </summary>
    Private Sub Process5LoyaltySubTotal(ByRef objJournal As CustomControl.CustomJournal _
                                   , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                   , ByRef objTrans As cTransaction _
                                   , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                                   , ByRef objRearform As frmRearScreen _
                                   , ByVal bUnattended As Boolean _
                                   , ByRef objSalesBroadcast As cSalesBroadcast _
                                   , ByRef objRearDisplay As cRearDisplay _
                                   , ByRef objCCTVDevice As cCCTVDevice _
                                   , ByVal objEcr As cECRRec _
                                   , ByVal szUserID As String _
                                   , ByVal bCalcSubTotalAdjustments As Boolean _
                                   , ByVal objThisEcr As cECRRec)
        ' Without a transaction there are no lines to scan and nothing to remove or add.
        If objTrans Is Nothing Then Exit Sub
        '---------------------------------------------------------
        ' find all 5 loyalty cardpoint lines
        Dim arr As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.FIVELoyalty)
        ' Decides per line whether it passes the user filter; it is reset to False at the top of
        ' each pass.
        Dim bOK As Boolean

        ' When the transaction has no uncorrected 5 Loyalty line, the routine ends without
        ' removing anything.
        If arr.Count > 0 Then
            Dim objItem As cTransItem
            For Each objItem In arr
                bOK = False
                ' An empty szUserID accepts every card line; otherwise only lines whose UserID
                ' equals it. Example: with szUserID "A" and lines for users "A" and "B", only the
                ' "A" line is processed and "B" keeps its existing rewards.
                If szUserID.Length > 0 Then
                    If objItem.UserID = szUserID Then
                        bOK = True
                    Else
                        bOK = False
                    End If
                Else
                    bOK = True
                End If
                If bOK Then
                    ' Removal happens before the triggered-times check below, so that check runs
                    ' on the transaction after this user's earlier auto-added FiveLoyalty lines
                    ' have been removed, and rewards are rebuilt for the current basket.
                    objTrans.RemoveAutoAddedVoucherItems(mainModule.gblOptions.szAppPath, cLog.eLogType.CRM, objJournal, objCurrentClerk, objEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, enumVoucherSystem.FiveLoyalty, objItem.UserID)
                    ' they have entered a cardnumber, look for adjustments for this membertype
                    Dim objUserProfileResult As New c5LoyaltyRequests.cUserProfileResult
                    ' The card line carries the member profile as encoded text; Decode fills
                    ' m_arrVouchers from it.
                    objUserProfileResult.Decode(objItem.StringData1)
                    ' A profile with no voucher list adds nothing, but this user's old auto-added
                    ' lines have already been removed above.
                    If Not objUserProfileResult.m_arrVouchers Is Nothing Then
                        For Each objVoucher As c5LoyaltyRequests.cVouchers In objUserProfileResult.m_arrVouchers
                            If objVoucher.m_bAutoApply Then
                                ' The voucher ID, converted to a string, is the key together with
                                ' the adjustment number and user. A count of zero means this
                                ' voucher is not yet on the transaction for this user, so a second
                                ' subtotal does not apply it twice.
                                If CInt(objTrans.AdjustmentTriggeredTimes(objVoucher.m_lAdjustmentNo, CStr(objVoucher.m_lID), enumVoucherSystem.FiveLoyalty, objItem.UserID)) = 0 Then
                                    Dim objAdjustmentResult As cTransaction.cAdjustmentResult = Nothing
                                    ' objAdjustmentResult starts as Nothing and is filled by this
                                    ' call with the lines it added, if any.
                                    Dim ret As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, objVoucher.m_lAdjustmentNo, Nothing, False, CStr(objVoucher.m_lID), enumVoucherSystem.FiveLoyalty, objKeyEventArgs, m_objRearForm, bUnattended, objAdjustmentResult, False, cTransItem.enumAdjustmentRewardType.CARDPOINTS, cAdjustments.enumBOGOFTriggerSource.eSSTAddCardPoints, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                                    ' The call may add no lines, and then there is nothing to tag.
                                    If Not objAdjustmentResult Is Nothing AndAlso Not objAdjustmentResult.AdjustmentLines Is Nothing Then
                                        For Each objTransItem As cTransItem In objAdjustmentResult.AdjustmentLines
                                            ' Tags each new line with the card type, voucher
                                            ' system and user that the removal call above matches
                                            ' on, and marks it auto-added.
                                            objTransItem.CardTypeUsed = cTransItem.eCardType._5Loyalty
                                            objTransItem.VoucherSystem = enumVoucherSystem.FiveLoyalty
                                            objTransItem.AutoAddedLine = True
                                            objTransItem.UserID = objItem.UserID
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Like the 5 Loyalty routine, but it filters card lines by customer number and looks up one
    ''' adjustment per line by the line's membership type description. It skips disabled adjustments
    ''' and adds no points on a refund made by transaction.
    ''' </summary>
    Private Sub ProcessPlayTechNeonSubTotal(ByRef objJournal As CustomControl.CustomJournal _
                              , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                              , ByRef objTrans As cTransaction _
                              , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                              , ByRef objRearform As frmRearScreen _
                              , ByVal bUnattended As Boolean _
                              , ByRef objSalesBroadcast As cSalesBroadcast _
                              , ByRef objRearDisplay As cRearDisplay _
                              , ByRef objCCTVDevice As cCCTVDevice _
                              , ByVal objEcr As cECRRec _
                              , ByVal lCustomerNo As Long _
                              , ByVal bCalcSubTotalAdjustments As Boolean _
                              , ByVal objThisEcr As cECRRec)
        If objTrans Is Nothing Then Exit Sub
        '---------------------------------------------------------

        If objTrans.RefundFlags.IsRefund Then
            ' For a refund by whole transaction the routine exits before any removal, so existing
            ' lines stay as they are.
            If objTrans.RefundFlags.m_bRefundnByTransaction Then
                Exit Sub    ' no cardpoints added if refund by transaction
            End If
        End If
        ' find all playtechneon points lines
        Dim arr As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.PLAYTECHNEON)
        ' Set per card line by the customer-number filter below.
        Dim bOK As Boolean
        If arr.Count > 0 Then
            ' Created once and reused for the cached description lookups of every card line.
            Dim objAdjustments As New cAdjustments
            Dim objItem As cTransItem
            For Each objItem In arr
                bOK = False
                ' A customer number of zero or less accepts every line. Example: with lCustomerNo
                ' 42, only lines whose CustomerNo is 42 are processed.
                If lCustomerNo > 0 Then
                    If objItem.CustomerNo = lCustomerNo Then
                        bOK = True
                    Else
                        bOK = False
                    End If
                Else
                    bOK = True
                End If
                If bOK Then
                    ' The customer number, as a string, is the user key for this scheme's
                    ' auto-added lines.
                    objTrans.RemoveAutoAddedVoucherItems(mainModule.gblOptions.szAppPath, cLog.eLogType.CRM, objJournal, objCurrentClerk, objEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, enumVoucherSystem.PlayTechNeon, CStr(objItem.CustomerNo))
                    ' A line without a membership type only has its old auto-added lines removed;
                    ' no new adjustment is looked for.
                    If objItem.MembershipType.Length > 0 Then
                        ' they have entered a cardnumber, look for adjustments for this membertype
                        Dim objAdjustment As cAdjustmentsItem = objAdjustments.FindCacheByDescription(objItem.MembershipType)
                        ' If no adjustment has this membership type as its description, nothing is
                        ' added for the line.
                        If Not objAdjustment Is Nothing Then
                            ' A disabled adjustment is skipped on purpose: the empty branch adds
                            ' nothing.
                            If objAdjustment.Disabled = True Then
                            Else
                                ' Here the membership type, not a voucher ID, is the key with the
                                ' adjustment number and customer, so each adjustment is applied at
                                ' most once per membership type and customer.
                                If CInt(objTrans.AdjustmentTriggeredTimes(objAdjustment.m_lAdjustMentNo, objItem.MembershipType, enumVoucherSystem.PlayTechNeon, CStr(objItem.CustomerNo))) = 0 Then
                                    Dim objAdjustmentResult As cTransaction.cAdjustmentResult = Nothing
                                    Dim ret As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, objAdjustment.m_lAdjustMentNo _
                                                        , Nothing, False, objItem.MembershipType, enumVoucherSystem.PlayTechNeon _
                                                        , objKeyEventArgs, m_objRearForm, bUnattended _
                                                        , objAdjustmentResult, False, cTransItem.enumAdjustmentRewardType.CARDPOINTS, cAdjustments.enumBOGOFTriggerSource.eSSTAddCardPoints, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                                    ' Lines are tagged only when the call returned a result
                                    ' holding an adjustment line list.
                                    If Not objAdjustmentResult Is Nothing AndAlso Not objAdjustmentResult.AdjustmentLines Is Nothing Then
                                        For Each objTransItem As cTransItem In objAdjustmentResult.AdjustmentLines
                                            objTransItem.CardTypeUsed = cTransItem.eCardType.PlayTechNeon
                                            objTransItem.VoucherSystem = enumVoucherSystem.PlayTechNeon
                                            objTransItem.AutoAddedLine = True
                                            ' UserID gets the customer number, matching the string
                                            ' key used by the removal call for this scheme.
                                            objTransItem.UserID = objItem.CustomerNo
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Like the PlayTech Neon routine, but one membership type can map to several adjustments.
    ''' Membership scheme records are looked up by scheme code, and each detail record names an
    ''' adjustment number to fire.
    ''' </summary>
    Private Sub ProcessThankQSubTotal(ByRef objJournal As CustomControl.CustomJournal _
                            , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                            , ByRef objTrans As cTransaction _
                            , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                            , ByRef objRearform As frmRearScreen _
                            , ByVal bUnattended As Boolean _
                            , ByRef objSalesBroadcast As cSalesBroadcast _
                            , ByRef objRearDisplay As cRearDisplay _
                            , ByRef objCCTVDevice As cCCTVDevice _
                            , ByVal objEcr As cECRRec _
                            , ByVal lCustomerNo As Long _
                            , ByVal bCalcSubTotalAdjustments As Boolean _
                            , ByVal objThisEcr As cECRRec)
        ' Without a transaction there is nothing to process.
        If objTrans Is Nothing Then Exit Sub
        '---------------------------------------------------------
        ' find all thankq points lines
        Dim arr As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ThankQ)
        ' Set per card line by the customer-number filter below.
        Dim bOK As Boolean
        ' No ThankQ line means nothing is removed or added.
        If arr.Count > 0 Then
            Dim objItem As cTransItem
            For Each objItem In arr
                bOK = False
                ' A customer number of zero or less accepts every ThankQ line; otherwise only
                ' lines for that customer.
                If lCustomerNo > 0 Then
                    If objItem.CustomerNo = lCustomerNo Then
                        bOK = True
                    Else
                        bOK = False
                    End If
                Else
                    bOK = True
                End If
                If bOK Then
                    ' Both lookup objects are created afresh for each accepted card line.
                    Dim objAdjustments As New cAdjustments

                    ' try to find membership schemes for this membertype
                    Dim objMembershipSchemes As New cMembershipSchemes
                    ' This customer's auto-added ThankQ lines are cleared before the schemes are
                    ' walked, so the rewards are rebuilt from scratch.
                    objTrans.RemoveAutoAddedVoucherItems(mainModule.gblOptions.szAppPath, cLog.eLogType.CRM, objJournal, objCurrentClerk, objEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, enumVoucherSystem.ThankQ, CStr(objItem.CustomerNo))
                    ' A line without a membership type only has its old lines removed.
                    If objItem.MembershipType.Length > 0 Then
                        ' they have entered a cardnumber, look for adjustments for this membertype
                        Dim arrMembershipSchemes As ArrayList = objMembershipSchemes.FindBySchemeCode(objItem.MembershipType)
                        ' Every scheme returned for the code is walked; an empty result adds
                        ' nothing.
                        For Each objMembershipSchemesRec As cMembershipSchemes.cMembershipSchemesRec In arrMembershipSchemes
                            ' A scheme without detail records has no adjustments to fire.
                            If Not objMembershipSchemesRec.m_arrDetRecs Is Nothing Then
                                For Each objRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec In objMembershipSchemesRec.m_arrDetRecs
                                    Dim objAdjustment As cAdjustmentsItem
                                    ' Each detail record names an adjustment by number, resolved
                                    ' from the cache.
                                    objAdjustment = objAdjustments.FindCache(objRec.m_lAdjustmentNo)
                                    ' Adjustments missing from the cache or disabled fall into the
                                    ' empty branch and add nothing. Otherwise the adjustment fires
                                    ' only when its trigger count for this membership type and
                                    ' customer is zero.
                                    If objAdjustment Is Nothing OrElse objAdjustment.Disabled = True Then
                                    ElseIf CInt(objTrans.AdjustmentTriggeredTimes(objAdjustment.m_lAdjustMentNo _
                                                                       , objItem.MembershipType, enumVoucherSystem.PlayTechNeon, CStr(objItem.CustomerNo))) = 0 Then
                                        Dim objAdjustmentResult As cTransaction.cAdjustmentResult = Nothing
                                        Dim ret As KEYRETURN_STRUCT = Adjustment_KeyAction(objJournal, objTrans, objAdjustment.m_lAdjustMentNo _
                                                      , Nothing, False, objItem.MembershipType, enumVoucherSystem.ThankQ _
                                                      , objKeyEventArgs, m_objRearForm, bUnattended _
                                                      , objAdjustmentResult, False, cTransItem.enumAdjustmentRewardType.CARDPOINTS, cAdjustments.enumBOGOFTriggerSource.eSSTAddCardPoints, True, 0, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, objThisEcr)
                                        ' The adjustment may add no lines; then the loop below is
                                        ' skipped.
                                        If Not objAdjustmentResult Is Nothing AndAlso Not objAdjustmentResult.AdjustmentLines Is Nothing Then
                                            For Each objTransItem As cTransItem In objAdjustmentResult.AdjustmentLines
                                                objTransItem.CardTypeUsed = cTransItem.eCardType.ThankQ
                                                objTransItem.VoucherSystem = enumVoucherSystem.ThankQ
                                                objTransItem.AutoAddedLine = True
                                                ' Each new line is tagged with the ThankQ card type
                                                ' and voucher system, marked auto-added and given
                                                ' the customer number as its user.
                                                objTransItem.UserID = objItem.CustomerNo
                                            Next
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs only when the configured auto-apply method equals eMethod. In subtotal mode a user's
    ''' rewards are rebuilt only when new items were added or none were auto-added yet. Rewards come
    ''' from GetAllowedAdjustments, and each one with a positive quantity is fired with
    ''' TriggerAdjustment.
    ''' </summary>
    Private Sub ProcessPepperSubTotal(ByRef objJournal As CustomControl.CustomJournal _
                       , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                       , ByRef objTrans As cTransaction _
                       , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                       , ByRef objRearform As frmRearScreen _
                       , ByVal bUnattended As Boolean _
                       , ByRef objSalesBroadcast As cSalesBroadcast _
                       , ByRef objRearDisplay As cRearDisplay _
                       , ByRef objCCTVDevice As cCCTVDevice _
                       , ByVal objEcr As cECRRec _
                       , ByVal eMethod As cInterfaces.cPepperInterface.eNumAutoApplyMetods _
                       , ByVal szUserID As String)
        '---------------------------------------------------------
        ' find all pepper points lines
        Dim arr As ArrayList
        ' Set per card line by the user filter and the already-done check below.
        Dim bOK As Boolean
        ' True only in subtotal mode, where old lines are removed; it then marks the new lines as
        ' auto-added.
        Dim bRemove As Boolean

        ' Without a transaction there is nothing to process.
        If objTrans Is Nothing Then Exit Sub

        ' The Pepper interface settings hold the chosen auto-apply method; calls made with any
        ' other method return here without changing the transaction.
        If CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eElviDor), cInterfaces.cPepperInterface).AutoApplyMethod <> eMethod Then
            Exit Sub
        End If
        ' Collects the uncorrected Pepper card lines the loop below works through.
        arr = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.PEPPER)

        ' No Pepper line means nothing is removed or added.
        If arr.Count > 0 Then
            For Each objItem As cTransItem In arr
                bOK = False
                ' An empty szUserID accepts every Pepper line; otherwise only lines with that
                ' UserID.
                If szUserID.Length > 0 Then
                    If objItem.UserID = szUserID Then
                        bOK = True
                    Else
                        bOK = False
                    End If
                Else
                    bOK = True
                End If

                ' Only subtotal mode checks for earlier work.
                If bOK AndAlso eMethod = cInterfaces.cPepperInterface.eNumAutoApplyMetods.eSubTotal Then
                    ' check whether any were already done
                    If Not objTrans.NewSubTotalItemsAdded Then
                        ' If nothing new has been added at subtotal and this user already has
                        ' auto-added Pepper lines, they are kept and no reward is fired again.
                        ' Example: a second subtotal with the basket unchanged leaves the first
                        ' subtotal's rewards alone.
                        If objTrans.GetAutoAddedVoucherItems(enumVoucherSystem.PepperLink, objItem.UserID).Count > 0 Then
                            bOK = False
                        End If
                    End If
                End If
                If bOK Then
                    bRemove = False
                    ' Old auto-added lines are removed only in subtotal mode. For any other
                    ' method, new lines are added next to existing ones and are not flagged
                    ' auto-added.
                    If eMethod = cInterfaces.cPepperInterface.eNumAutoApplyMetods.eSubTotal Then
                        bRemove = True
                        ' Clears this user's earlier auto-added Pepper lines so the rewards can be
                        ' rebuilt.
                        objTrans.RemoveAutoAddedVoucherItems(mainModule.gblOptions.szAppPath, cLog.eLogType.CRM, objJournal, objCurrentClerk, objEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, enumVoucherSystem.PepperLink, objItem.UserID)
                    End If

                    ' The allowed rewards are computed from the whole transaction, not from
                    ' objItem, for the eSpring loyalty type.
                    Dim objGetAllowedAdjustmentsResult As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans, False, EposDatabase.FunctionFlags.cLoyaltyRewards.eLoyaltyType.eSpring)

                    ' With no auto-apply rewards, nothing is added for this card line.
                    If Not objGetAllowedAdjustmentsResult.m_arrAutoApplyRewards Is Nothing Then
                        If objGetAllowedAdjustmentsResult.m_arrAutoApplyRewards.Count > 0 Then
                            ' Each reward is checked on its own; only Pepper-type rewards are
                            ' handled below.
                            For Each objAutoApplyReward As cGetAllowedAdjustmentsResult.cAutoApplyAdjustmentRec In objGetAllowedAdjustmentsResult.m_arrAutoApplyRewards
                                Select Case objAutoApplyReward.m_eType
                                    Case cTransItem.eLineTypes.PEPPER
                                        ' A quantity of zero or less is left alone, as the
                                        ' comments below say. Example: a reward with quantity 0
                                        ' adds nothing, while quantity 1 fires its adjustment.
                                        Select Case objAutoApplyReward.m_lQtyToUse
                                            Case Is <= 0
                                                ' warning - point discount type reward - not auto"
                                                ' or some type of voucher we havent spposrted yet"
                                            Case Else
                                                ' Fires the reward's adjustment with its reward ID,
                                                ' maximum trigger count and point cost, logged under
                                                ' the Pepper log type.
                                                Dim objAdjustmentResult As cTransaction.cAdjustmentResult = objTrans.TriggerAdjustment(gblOptions.szAppPath, cLog.eLogType.PEPPER, objJournal, CurrencySymbol, objCurrentClerk, objEcr, objAutoApplyReward.m_lAdjustmentNo, objRearform, objRearDisplay, objSalesBroadcast, False, False, False, objCCTVDevice, objAutoApplyReward.m_szRewardID, objAutoApplyReward.m_iMaxTriggerTimes, enumVoucherSystem.PepperLink, String.Empty, 0, 0, bUnattended, False, cTransItem.enumAdjustmentRewardType.UNKNOWN, objEcr.EcrLocation, 0, objAutoApplyReward.m_iCost, 0, False)
                                                ' An error result adds nothing and the loop moves on
                                                ' to the next reward.
                                                If objAdjustmentResult.ReturnCode = enumErrorStatus.eError Then
                                                ElseIf Not objAdjustmentResult.AdjustmentLines Is Nothing _
                                                    AndAlso objAdjustmentResult.AdjustmentLines.Count > 0 Then
                                                    ' Each new line records the order, reward ID, point
                                                    ' cost and multi-use flag from the reward.
                                                    For Each objTransItem As cTransItem In objAdjustmentResult.AdjustmentLines
                                                        objTransItem.OrderID = objAutoApplyReward.m_szOrderID
                                                        objTransItem.VoucherCodeUsed = objAutoApplyReward.m_szRewardID
                                                        objTransItem.PepperRewardID = objAutoApplyReward.m_szRewardID
                                                        objTransItem.CardPointsUsed = objAutoApplyReward.m_iCost
                                                        objTransItem.MultiUseDiscount = objAutoApplyReward.m_bMulti
                                                        ' The auto-added flag follows bRemove, so only lines
                                                        ' added in subtotal mode are picked up by a later
                                                        ' removal.
                                                        objTransItem.AutoAddedLine = bRemove
                                                        ' UserID comes from the reward record, not from the
                                                        ' card line.
                                                        objTransItem.UserID = objAutoApplyReward.m_szUserID
                                                        objTransItem.VoucherSystem = EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.PepperLink
                                                    Next
                                                End If
                                        End Select
                                End Select
                            Next
                        End If
                    End If

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the Pepper subtotal flow for Eagle Eye without the method check. Old lines are removed
    ''' and rewards are rebuilt only when new items were added or the user has no auto-added Eagle
    ''' Eye lines yet. Each new line also gets the card line's wallet ID.
    ''' </summary>
    Private Sub ProcessEagleEyeSubTotal(ByRef objJournal As CustomControl.CustomJournal _
                                      , ByRef objCurrentClerk As EposDatabase.cClerkRec _
                                      , ByRef objTrans As cTransaction _
                                      , ByRef objKeyEventArgs As PosLinkKeyEventArgs _
                                      , ByRef objRearform As frmRearScreen _
                                      , ByVal bUnattended As Boolean _
                                      , ByRef objSalesBroadcast As cSalesBroadcast _
                                      , ByRef objRearDisplay As cRearDisplay _
                                      , ByRef objCCTVDevice As cCCTVDevice _
                                      , ByVal objEcr As cECRRec _
                                      , ByVal szUserId As String)

        ' Holds the uncorrected Eagle Eye card lines found below.
        Dim arr As ArrayList
        ' Set per accepted card line; it is cleared when this user's rewards should stay as they
        ' are.
        Dim bOK As Boolean

        ' Without a transaction there is nothing to process.
        If objTrans Is Nothing Then Exit Sub

        ' Collects the uncorrected Eagle Eye card lines the loop below works through.
        arr = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.EAGLEEYE)

        ' No Eagle Eye line means nothing is removed or added.
        If arr.Count > 0 Then
            For Each objItem As cTransItem In arr
                ' Only card lines that HasUserId accepts for szUserId are processed; rejected
                ' lines get no removal and no rewards.
                If objItem.HasUserId(szUserId) Then
                    ' Starts as True for each accepted line, so a skip decided for one user does
                    ' not carry over to the next.
                    bOK = True

                    ' check whether any were already done
                    If Not objTrans.NewSubTotalItemsAdded Then
                        ' If nothing new has been added at subtotal and this user already has
                        ' auto-added Eagle Eye lines, the existing rewards are kept unchanged.
                        If objTrans.GetAutoAddedVoucherItems(enumVoucherSystem.EagleEye, objItem.UserID).Count > 0 Then
                            bOK = False
                        End If
                    End If
                    ' Only now are this user's lines cleared and rebuilt.
                    If bOK Then
                        ' Clears this user's earlier auto-added Eagle Eye lines before the rewards
                        ' are added again.
                        objTrans.RemoveAutoAddedVoucherItems(mainModule.gblOptions.szAppPath, cLog.eLogType.CRM, objJournal, objCurrentClerk, objEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride, enumVoucherSystem.EagleEye, objItem.UserID)

                        ' Auto-apply rewards are computed for the whole transaction under the
                        ' Eagle Eye loyalty type.
                        Dim objGetAllowedAdjustmentsResult As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans, False, EposDatabase.FunctionFlags.cLoyaltyRewards.eLoyaltyType.eEagleEye)
                        ' With no auto-apply rewards, nothing is added for this card line.
                        If Not objGetAllowedAdjustmentsResult.m_arrAutoApplyRewards Is Nothing Then
                            If objGetAllowedAdjustmentsResult.m_arrAutoApplyRewards.Count > 0 Then
                                ' Each reward is checked on its own; only Eagle Eye rewards are
                                ' handled below.
                                For Each objAutoApplyReward As cGetAllowedAdjustmentsResult.cAutoApplyAdjustmentRec In objGetAllowedAdjustmentsResult.m_arrAutoApplyRewards
                                    Select Case objAutoApplyReward.m_eType
                                        Case cTransItem.eLineTypes.EAGLEEYE
                                            ' A reward with a quantity of zero or less is not
                                            ' applied automatically.
                                            Select Case objAutoApplyReward.m_lQtyToUse
                                                Case Is <= 0
                                                    ' warning - point discount type reward - not auto"
                                                    ' or some type of voucher we havent spposrted yet"
                                                Case Else
                                                    ' Fires the reward's adjustment with its reward ID,
                                                    ' maximum trigger count and point cost, logged under
                                                    ' the Eagle Eye log type.
                                                    Dim objAdjustmentResult As cTransaction.cAdjustmentResult = objTrans.TriggerAdjustment(gblOptions.szAppPath, cLog.eLogType.EAGLEEYE, objJournal, CurrencySymbol, objCurrentClerk, objEcr, objAutoApplyReward.m_lAdjustmentNo, objRearform, objRearDisplay, objSalesBroadcast, False, False, False, objCCTVDevice, objAutoApplyReward.m_szRewardID, objAutoApplyReward.m_iMaxTriggerTimes, enumVoucherSystem.EagleEye, String.Empty, 0, 0, bUnattended, False, cTransItem.enumAdjustmentRewardType.UNKNOWN, objEcr.EcrLocation, 0, objAutoApplyReward.m_iCost, 0, False)
                                                    ' An error result adds nothing for this reward.
                                                    If objAdjustmentResult.ReturnCode = enumErrorStatus.eError Then
                                                    ElseIf Not objAdjustmentResult.AdjustmentLines Is Nothing _
                                                        AndAlso objAdjustmentResult.AdjustmentLines.Count > 0 Then
                                                        ' Each new line records the order, reward ID, point
                                                        ' cost and multi-use flag from the reward.
                                                        For Each objTransItem As cTransItem In objAdjustmentResult.AdjustmentLines
                                                            objTransItem.OrderID = objAutoApplyReward.m_szOrderID
                                                            objTransItem.VoucherCodeUsed = objAutoApplyReward.m_szRewardID
                                                            objTransItem.PepperRewardID = objAutoApplyReward.m_szRewardID
                                                            objTransItem.CardPointsUsed = objAutoApplyReward.m_iCost
                                                            objTransItem.MultiUseDiscount = objAutoApplyReward.m_bMulti
                                                            ' Always marked auto-added, so the removal step
                                                            ' clears it on the next rebuild.
                                                            objTransItem.AutoAddedLine = True
                                                            ' The wallet ID is copied from the card line that
                                                            ' the reward was found for.
                                                            objTransItem.WalletId = objItem.WalletId
                                                            ' UserID is taken from the reward, while the removal
                                                            ' above used the card line's UserID.
                                                            objTransItem.UserID = objAutoApplyReward.m_szUserID
                                                            objTransItem.VoucherSystem = enumVoucherSystem.EagleEye
                                                        Next
                                                    End If
                                            End Select
                                    End Select
                                Next
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

#End Region

End Class
