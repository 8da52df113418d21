' Applies an employee loyalty reward to the open transaction and checks a clerk's right to enter
' programming mode or leave the program. The reward key reads the rewards list from the
' transaction's loyalty-info line and picks one by key offset. It totals what has already been
' used, both recorded on the reward and on matching reward lines, and refuses the key once the
' quantity or value limit is spent. Otherwise it triggers the reward's adjustment for one unit and
' stamps the new lines with the loyalty card, scheme, order and reward ID. The menu check accepts
' the current clerk's own rights first and only then asks for a supervising clerk.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Cts.Oasys
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.CacheCollection
Imports EposDatabase.cAdjustments
Imports EposDatabase.cAdjustmentsItem
Imports EposDatabase.cCCTVDevice
Imports EposDatabase.cCCTVOperator
Imports EposDatabase.cCheckToLedger
Imports EposDatabase.cClerkCalculationGroupCollection
Imports EposDatabase.cClerkCountryLimitationCollection
Imports EposDatabase.cClerkDepartmentLimitationCollection
Imports EposDatabase.cClerkRec
Imports EposDatabase.cClerkSecurity
Imports EposDatabase.cClerkSecurityRec
Imports EposDatabase.cCurrencyConversion
Imports EposDatabase.cFileUtils
Imports EposDatabase.cFixedFunctionKeyMaping
Imports EposDatabase.cGroup
Imports EposDatabase.cGroups
Imports EposDatabase.cImageEnums
Imports EposDatabase.cImageItem
Imports EposDatabase.cImageLibrary
Imports EposDatabase.cImageRec
Imports EposDatabase.cImports
Imports EposDatabase.cKeyAction
Imports EposDatabase.cKeyboards
Imports EposDatabase.cLabels
Imports EposDatabase.cLabelsRec
Imports EposDatabase.cLanguageEnum
Imports EposDatabase.cLocationRec
Imports EposDatabase.cLocations
Imports EposDatabase.cLog
Imports EposDatabase.cMaintenance
Imports EposDatabase.cPalletCollection
Imports EposDatabase.cPostcode
Imports EposDatabase.cPRTDevice
Imports EposDatabase.cRearDisplay
Imports EposDatabase.cReasonRec
Imports EposDatabase.cReasons
Imports EposDatabase.cReceipts
Imports EposDatabase.cRejects
Imports EposDatabase.cSageInterface
Imports EposDatabase.cSalesBroadcast
Imports EposDatabase.cSmartOrderReturnItemCollection
Imports EposDatabase.cSmartPaySetup
Imports EposDatabase.cSMSystemSupportCollection
Imports EposDatabase.cSonicMagic
Imports EposDatabase.cSonicMagic.cScannedItems
Imports EposDatabase.cSpecialInstruction
Imports EposDatabase.cSupervisorGroups
Imports EposDatabase.cSupervisorLevels
Imports EposDatabase.cTransaction
Imports EposDatabase.cTransactionEmployee
Imports EposDatabase.cTransactionItems
Imports EposDatabase.cTransactionItems.cLayawayInfo.cLayawayItem
Imports EposDatabase.cTransItem
Imports EposDatabase.cTransItem.cLotteryGame
Imports EposDatabase.cTransItem.cTransItemLotteryCollection
Imports EposDatabase.cTransItemPluMix
Imports EposDatabase.cTransItemPluMix.cPluMixLineItemCollection
Imports EposDatabase.cTransItemPluMix.cPluMixLineItemRec
Imports EposDatabase.cTransItemPluWeight
Imports EposDatabase.cUiLink
Imports EposDatabase.cUsrTxt
Imports EposDatabase.cWastage
Imports EposDatabase.cWastage.cWastageTransaction
Imports EposDatabase.FunctionFlags
Imports EposDatabase.FunctionFlags.cHldg
Imports EposDatabase.FunctionFlags.cMov
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports EposDatabase.FunctionFlags.cVen
Imports PosLink.mainModule
Imports EposPromotions
Imports NWMLEngine.NWMLEnums
Imports PaymentMode.PaymentEngine
Imports PaymentMode.PaymentEngine.PaymentEngine
Imports PaymentMode.PaymentEngine.PaymentEngineClass
Imports PaymentMode.PaymentEngine.PaymentEngineInterface
Imports QuatazaDotComTransactionWeb.pwaDotComTransCalls
Imports QuatazaDotComTransactionWeb.pwaDotComTransCalls.PricingPromotionsWebService
Imports Spe
Imports PosLink.cEngineBase.eEventType
Imports PosLink.cEngineBase.eNextCursorPos
Imports PosLink.cEngineBase.eScanDataType
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports PosLink.cTCPIPProtocolWeb
Imports EposDatabase.cAssetItem
Imports EposDatabase.cCaptureItems
Imports EposDatabase.cCredentialContext
Imports EposDatabase.cCreditLimits
Imports EposDatabase.cPayment
Imports EposDatabase.cProductMix
Imports EposDatabase.cSales
Imports EposDatabase.cShortDatedItems
Imports EposDatabase.cStockControl
Imports EposDatabase.cTransEndConfig
Imports EposDatabase.cTransItemBrand
Imports NWML.NWMLEnums
Imports PaymentMode.clsPaymentMode
Imports EposDatabase.ProcessLoyaltyRule.LoyaltyRuleCollection
Imports PaymentMode.Cashback
Imports KeyaKPI
Imports EposDatabase.cWebBasketControl
Imports EposDatabase.cWebBasketDataControl
Imports EposDatabase.cIotData
Imports EposDatabase.cIotEventControl
Imports PosLink.cEposEngine.CurrentTotalDetails
Imports EposDatabase.cBrarevelonIDTicketing
Imports WebSocketSharp
Imports EposDatabase.cUiLink.Filters.UiFilterRes

#End Region

Partial Public Class cEposEngine
    Inherits cEngineBase

	''' <summary>
	''' Handles one press of an employee-reward key. lKeyOffset selects the reward and szItemData is
	''' stored as the voucher code on the resulting lines. The returned iRetCode is zero on success;
	''' otherwise szText holds the message to show.
	''' </summary>
	Private Function UseEmployeeReward_Keyaction(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, objFromKeybard As CustomControl.KeyboardControl, bFromMacro As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen,
												 bUnattended As Boolean, lKeyDatabaseID As Long, lKeyOffset As Long, szItemData As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
												 ByRef objCCTVDevice As EposDatabase.cCCTVDevice, objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

		' KEYRETURN_STRUCT is a structure, so Nothing gives its default with iRetCode zero
		' (success), and the check below always passes on entry.
		Dim retStruct As KEYRETURN_STRUCT = Nothing
		retStruct = Nothing

		' Pending PLU selection on the journal is cleared before anything else, whatever the
		' outcome of the key.
		m_objPluSelectMode.Reset(objJournal)

		If (objTrans IsNot Nothing) AndAlso ((retStruct.iRetCode = 0)) Then

			' The loyalty-info line holds both the reward list and the card and scheme numbers
			' copied onto new lines. Without it, the key adds nothing and still returns success.
			Dim objTransactionLoyaltyRewards As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eLoyaltyInfo)

			If (objTransactionLoyaltyRewards IsNot Nothing) Then

				Dim objLoyaltyRewardsArray As cTransactionItems.cLoyaltyInfo.cCounterResult() = objTransactionLoyaltyRewards.GetLoyaltyRewards()

				If (objLoyaltyRewardsArray IsNot Nothing) AndAlso objLoyaltyRewardsArray.Length > 0 Then

					Dim objLoyaltyRewardChosen As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult = Nothing

					Try
						' The key offset picks the reward by position. An out-of-range offset
						' throws, is asserted, and leaves no reward chosen, so the key returns
						' an error.
						objLoyaltyRewardChosen = objLoyaltyRewardsArray(CInt(lKeyOffset))

					Catch ex As Exception
						DoAssert(ex)
						retStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
						retStruct.szText = "Invalid Reward Selected"
					End Try

					If (objLoyaltyRewardChosen IsNot Nothing) Then

						' The used figures on the reward are prior usage. Lines already rung in
						' this transaction are added to them below.
						Dim lAllowedQty As Integer = objLoyaltyRewardChosen.m_lQtyAllowed
						Dim dAllowedValue As Double = objLoyaltyRewardChosen.m_dValueAllowed
						Dim lRedeemQty As Integer = objLoyaltyRewardChosen.m_lQtyUsed
						Dim dRedeemValue As Double = objLoyaltyRewardChosen.m_dValueUsed

						Dim objLineItems As System.Collections.ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.eEmployeeRewards)

						'already used this reward?
						If (objLineItems IsNot Nothing) AndAlso (objLineItems.Count > 0) Then
							' Error-corrected lines are skipped, so voiding a reward line gives
							' its quantity and value back.
							For Each objItem As cTransItem In objLineItems
								If (objItem.ErrorCorrected = False) AndAlso (objItem.EmployeeRewardID = objLoyaltyRewardChosen.ID) Then
									lRedeemQty += objItem.Quantity
									' Reward lines carry negative totals, so negating them adds
									' the discount as a positive redeemed amount.
									dRedeemValue += (objItem.TotalValue * -1)
								End If
							Next
						End If

						' Rounding to pence avoids floating residue deciding the "<= 0" tests.
						' Example: allowed 10.00, used 2.50, one line of -3.00 gives redeemed 5.50
						' and remaining 4.50.
						dRedeemValue = Math.Round(dRedeemValue, 2)

						' Example: allowed quantity 3, used 1, two live lines of quantity 1 give
						' redeemed 3 and remaining 0, which is refused below.
						Dim lRemainingQty As Long = lAllowedQty - lRedeemQty
						Dim dRemainingValue As Double = Math.Round((dAllowedValue - dRedeemValue), 2)

						' An allowed quantity of zero or less means the reward has no quantity
						' limit.
						If (objLoyaltyRewardChosen.m_lQtyAllowed > 0) AndAlso (lRemainingQty <= 0) Then
							retStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
							retStruct.szText = "Insufficient Qty To Use This Adjustment"
						End If

						' This check runs after the quantity check, so when both limits are spent
						' the value message is the one returned.
						If (objLoyaltyRewardChosen.m_dValueAllowed > 0) AndAlso (dRemainingValue <= 0) Then
							retStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
							retStruct.szText = "Insufficient Value To Use This Adjustment"
						End If

						If (retStruct.iRetCode = 0) Then

							' Each key press applies a single unit of the reward.
							Dim lQuantity As Integer = 1

							If (objLoyaltyRewardChosen.m_lQtyAllowed <= 0) OrElse (lRemainingQty > 0) Then

								' The reward names an adjustment number, and the adjustment
								' definition is taken from the cached adjustments.
								Dim objAdjustmentCache As EposDatabase.cAdjustmentsItem = New EposDatabase.cAdjustments().FindCache(objLoyaltyRewardChosen.m_lAdjustMentNo)

								If (objAdjustmentCache IsNot Nothing) Then

									' The remaining value computed above is passed along with
									' quantity 1. The reward type marks the lines as a loyalty
									' adjustment.
									Dim objAdjustmentResult As EposDatabase.cTransaction.cAdjustmentResult = objTrans.TriggerAdjustment(gblOptions.szAppPath, eLogType.None, objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objAdjustmentCache.m_lAdjustMentNo,
																																		   objRearForm, objRearDisplay, objSalesBroadcast, False, False, False, objCCTVDevice, szItemData, lQuantity, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.ebrdCouponPromotion, String.Empty, 0, 0, False, False, cTransItem.enumAdjustmentRewardType.eLoyaltyAdjust,
																																		   gblOptions.cThisECR.EcrLocation, 0, 1, dRemainingValue, False)

									' On failure the adjustment's own error text is returned to
									' the caller.
									If (objAdjustmentResult.ReturnCode = cTransaction.enumErrorStatus.Error) Then
										retStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
										retStruct.szText = objAdjustmentResult.ErrorText

									Else

										If (objAdjustmentResult.AdjustmentLines IsNot Nothing) AndAlso (objAdjustmentResult.AdjustmentLines.Count > 0) Then

											'OK So all adjustments move from the basket to the journal, but then these might be linked
											'to any loyalty adjustment that has been linked. So loyalty adjustment LINK to reward used


											For Each objAdjustItem As cTransItem In objAdjustmentResult.AdjustmentLines


												' Each created line inherits the order from the
												' loyalty-info line so it stays tied to the same
												' loyalty order.
												objAdjustItem.OrderID = objTransactionLoyaltyRewards.OrderID

												objAdjustItem.VoucherCodeUsed = szItemData


												'why?
												objAdjustItem.EmployeeRewardID = objLoyaltyRewardChosen.ID

												'even if we seperate out into kas sys and non kas sys loyalty involved
												'they both have a card scheme in one from of another
												objAdjustItem.CardNoUsed = objTransactionLoyaltyRewards.CardNoUsed
												' Card and scheme numbers are copied so the reward
												' lines report against the same loyalty account as
												' the loyalty-info line.
												objAdjustItem.SchemeNoUsed = objTransactionLoyaltyRewards.SchemeNoUsed
												'a reward created as a result of loyalty is multiuse within this concept
												objAdjustItem.MultiUseDiscount = objLoyaltyRewardChosen.m_bMulti

											Next

											' Usage is totalled again after the new lines are
											' added. Because totals are negative, allowed plus
											' their sum is the value still left, e.g. 10.00 +
											' (-5.50) = 4.50.
											Dim dRedeemedAmount As Double = 0

											objLineItems = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.eEmployeeRewards)

											If (objLineItems IsNot Nothing) AndAlso (objLineItems.Count > 0) Then
												For Each objItem As cTransItem In objLineItems
													If (objItem.ErrorCorrected = False) AndAlso (objItem.EmployeeRewardID = objLoyaltyRewardChosen.ID) Then
														dRedeemedAmount += objItem.TotalValue
													End If
												Next
											End If

											dRemainingValue = dAllowedValue + dRedeemedAmount

										End If

										' Unattended runs have no operator screen, so only
										' attended ones rebuild the rewards keyboard to show the
										' new state.
										If (bUnattended = False) Then
											SafeInitEmployeeRewardsKeyboard(objJournal, True, True, objTrans)
										End If
									End If
								End If
							End If
						End If
					End If
				End If
			End If
		End If

		Return retStruct
	End Function

	''' <summary>
	''' Returns whether the requested main-menu mode may be entered. Only programming and exit are
	''' handled; any other mode returns False.
	''' </summary>
	Public Function MenuSecurityCheck(objCurrentClerk As EposDatabase.cClerkRec, enumMode As EngineEnums.eNumMainMenuOptions, bUnattended As Boolean, ByRef objTrans As EposDatabase.cTransaction) As Boolean
		Dim bAllowed As Boolean = False
		Dim szLockedFieldTitle As String = (String.Empty)
		Dim objPreviousClerk As cClerkSecurityOverrideResult = Nothing
		Dim objSecurity As New EposDatabase.cClerkSecurity

		Select Case enumMode

			Case EngineEnums.eNumMainMenuOptions.eProgramming

				szLockedFieldTitle = ("Enter Clerk For Programming Mode")

				' The current clerk's own rights are checked first, so a permitted clerk enters
				' without any prompt.
				Dim objClerkRights As EposDatabase.cClerkSecurityRec = objSecurity.GetClerkSecurity(objCurrentClerk, gblOptions.cThisECR)

				If (objClerkRights IsNot Nothing) AndAlso (objClerkRights.m_bAllowedProgramMode = True) Then
					Return True
				End If

				' Otherwise another clerk is asked for, using the translated title. Access then
				' depends on that clerk's program-mode right. No result or no security record
				' leaves access refused.
				objPreviousClerk = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt(szLockedFieldTitle), bUnattended, objTrans, False)

				If (objPreviousClerk IsNot Nothing) Then
					If (objPreviousClerk.m_objClerkSecurity IsNot Nothing) Then
						bAllowed = objPreviousClerk.m_objClerkSecurity.m_bAllowedProgramMode
					End If
				End If

			Case EngineEnums.eNumMainMenuOptions.eExit

				szLockedFieldTitle = ("Enter Clerk For Exit Mode")

				Dim objClerkRights As EposDatabase.cClerkSecurityRec = objSecurity.GetClerkSecurity(objCurrentClerk, gblOptions.cThisECR)

				' Same pattern as programming mode, but using the right to exit the program.
				If (objClerkRights IsNot Nothing) AndAlso (objClerkRights.m_bAllowedProgramExit = True) Then
					Return True
				End If

				' The override clerk's exit right decides. A missing result or security record
				' leaves bAllowed False.
				objPreviousClerk = ClerkSecurityOverride(objCurrentClerk, cUsrTxt.Txt(szLockedFieldTitle), bUnattended, objTrans, False)

				If (objPreviousClerk IsNot Nothing) Then
					If (objPreviousClerk.m_objClerkSecurity IsNot Nothing) Then
						bAllowed = objPreviousClerk.m_objClerkSecurity.m_bAllowedProgramExit
					End If
				End If
		End Select

		' Reached only when the own-rights shortcut did not return. The value is the override
		' result, or False for unhandled modes.
		Return bAllowed
	End Function

End Class
