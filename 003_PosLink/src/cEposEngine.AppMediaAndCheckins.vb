' Handles payments made through app or QR-code media and polls a check-in web service for the
' engine. Each Handle…Media function starts a cMediaCardResult as ResultOK with the requested
' value. It loads that media's interface settings and runs a frmWebServiceComms dialog. On success
' it writes any authorised discounts, tips or vouchers into the transaction, first removing
' existing subtotal lines and then rebuilding them so the new lines sit before the subtotal.
' PollCheckinsProc is a blocking loop that keeps the latest check-in list in the shared field
' m_objPepperCheckinsResult. GetPepperUserDetail fills a checked-in guest result with balance,
' points, rewards and photo, then asks for confirmation.
Imports NewtonsoftJson = Newtonsoft.Json 'Need to do this for referncing in a Partial class unless the referenced object is in this file.
Imports System.Text.RegularExpressions

Imports EposDatabase.FunctionFlags
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher
Imports CustomControl.ExtensionMethods 'This needs to be at the top

Imports PosLink.EngineEnums
Imports PosLink.EngineEnums.Engine
Imports PosLink.EngineEnums.ControlType
Imports PosLink.EngineEnums.Keytokens
Imports PosLink.EngineEnums.HashTable
Imports PosLink.EngineEnums.JournalTypes
Imports PosLink.EngineEnums.NotificationType
Imports PosLink.EngineEnums.SecurityTokens
Imports PosLink.EngineEnums.SubTotalTypes
Imports PosLink.EngineEnums.FiscalTypes
Imports PosLink.EngineEnums.ImageResult
Imports PosLink.EngineEnums.ValidationType
Imports PosLink.EngineEnums.EventLogType
Imports PosLink.EngineEnums.EventBcTxnTypes
Imports PosLink.EngineEnums.SubTotalTxnTypes
Imports PosLink.EngineEnums.RefundTxnTypes
Imports PosLink.EngineEnums.VoidTxnTypes
Imports PosLink.EngineEnums.UpdateStatus

Partial Public Class cEposEngine
	Inherits cEngineBase

#Region "Properties"
#End Region

#Region "Methods"

	''' <summary>
	''' Takes a barcode payment. If no swipe number is passed, the barcode is prompted for. The
	''' returned result holds the authorised value and transaction ID. Any discount the service
	''' authorises is added as per-item discount lines plus one general line for the remainder. A
	''' cancelled prompt, a missing interface, a payment-screen restriction or a service error all
	''' give ResultError.
	''' </summary>
	Private Function HandleYOYOMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByVal dValue As Double,
								   ByVal objMediaRec As EposDatabase.cMediaRec,
								   ByRef objTrans As EposDatabase.cTransaction,
								   ByVal szSwipeNo As String,
								   ByRef objCurrentClerk As EposDatabase.cClerkRec,
								   ByRef objKeyEventArgs As PosLinkKeyEventArgs,
								   ByRef objRearForm As CustomControl.frmRearScreen,
								   ByVal bUnattended As Boolean,
								   ByVal eAddSource As EposDatabase.cTransItem.eAddSource,
								   ByRef objRearDisplay As EposDatabase.cRearDisplay,
								   ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
								   ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
								   ByVal szAppPath As String) As cMediaCardResult

		' The entry dialog is only created when no swipe number was passed in.
		Dim objFrm As frmEntry

		' Defaults are set up front so every error path below returns a result with empty text and
		' the original value, changing only the return code.
		Dim objReturn As New cMediaCardResult
		objReturn.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
		objReturn.m_szText = String.Empty
		objReturn.m_dValue = dValue
		objReturn.m_szGuestName = String.Empty
		objReturn.m_szJournalText = String.Empty

		' A cancelled or empty entry leaves szSwipeNo empty, which falls through to the
		' ResultError at the final Else.
		If szSwipeNo.Length = 0 Then
			'Show a prompt to get the barcode.
			objFrm = New frmEntry("Enter Barcode",
					  EposDatabase.cMagCardConfig.eNumCardTypes.YOYOBarcode,
					  1029,
					  False, False, String.Empty)
			objFrm.ShowDialog(m_ObjBaseForm)
			If objFrm.DialogResult = DialogResult.OK Then
				szSwipeNo = objFrm.ReturnString
			End If
			objFrm.Dispose()
		End If

		If szSwipeNo.Length > 0 Then
			' The interface settings are read fresh on each call; a Nothing result means the
			' interface is not set up and the payment is refused.
			Dim objInterface As EposDatabase.cInterfaces.cYOYOInterface = _
			 CType((New EposDatabase.cInterfaces).GetInterFace(EposDatabase.cInterfaces.eInterfaceType.YOYOInterface), EposDatabase.cInterfaces.cYOYOInterface)
			If Not objInterface Is Nothing Then

				' When this flag is set, the payment is refused outside the payment screen, with a
				' user message in m_szText.
				If objInterface.YoYoFlag(EposDatabase.cInterfaces.cYOYOInterface.eNumYOYOFlags.Payment_Screen_only) = True AndAlso _
			   CurrentMode <> EngineEnums.eMode.ePaymentScreen Then

					objReturn.m_iRetCode = eNumRetCode.ResultError
					objReturn.m_szText = EposDatabase.cUsrTxt.Txt("Only Allowed In Payment Screen")
				End If

				' A later step does not reset m_iRetCode, so once the payment-screen check fails
				' nothing further is attempted.
				If objReturn.m_iRetCode = eNumRetCode.ResultOK Then
					'We can carry on.....

					Dim arrTrans() As cYOYORequests.cPaymentResult.cYOYOTransItem = Nothing
					Dim arrPayments() As cYOYORequests.cPaymentResult.cYOYOPayItem = Nothing
					' Builds the per-item array that goes to the dialog; the per-item pay results
					' read further down come back through these same arrTrans elements, so later
					' loops guard against it being Nothing or empty.
					cYOYORequests.MakeYOYOTransArray(objThisEcr, objTrans, arrTrans, dValue, False, arrPayments)

					EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.YOYOTrace, "In Handle YOYO Media Swipe: " & szSwipeNo & " Val: " & CStr(dValue))

					Dim objYOYO As New frmWebServiceComms

					' The dialog performs the service exchange and returns the overall outcome,
					' including the authorised value, transaction ID, barcode type and total
					' discount.
					Dim objResult As cYOYORequests.cPaymentResult = objYOYO.ShowYOYODialog(dValue, objMediaRec, objTrans, szSwipeNo, arrTrans,
					objCurrentClerk)

					objYOYO.Dispose()

					If objResult.m_bError = False Then
						'Response OK...
						objReturn.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
						' The authorised value replaces the requested value, so the tender
						' recorded is what the service approved rather than what was asked.
						objReturn.m_dValue = objResult.m_dAuthValue
						objReturn.m_szTransRef = objResult.m_szTransactionID
						objReturn.m_szCardRedeemedOn = szSwipeNo
						objReturn.m_szReference = objResult.m_szTransactionID
						Dim bIsPaymentType As Boolean = False
						EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.YOYOTrace, "YOYO Got Response OK Val: " & CStr(objResult.m_dAuthValue))

						' Only payment and refund barcodes count as payment types; loyalty,
						' voucher and any other value leave bIsPaymentType False, which skips the
						' per-item value update further down.
						Select Case objResult.m_eBarCodeType
							Case cYOYORequests.eYOYOBarcodeType.ePayment
								bIsPaymentType = True

							Case cYOYORequests.eYOYOBarcodeType.eLoyalty
								bIsPaymentType = False

							Case cYOYORequests.eYOYOBarcodeType.eRefund
								bIsPaymentType = True

							Case cYOYORequests.eYOYOBarcodeType.eVoucher
								bIsPaymentType = False
						End Select

						' Discounts must go in before the subtotal, so existing subtotal lines are
						' removed here and rebuilt by PrepareSubTotal once all discount lines are
						' added.
						If objResult.m_dDiscountAuthorised <> 0 Then
							'YoYo is authorising discounts against the transaction!!!!!!
							'Need to add these into the transaction....

							Dim bHadSub As Boolean = False
							If objTrans.DoneSubTotal = True Then
								bHadSub = True
								objTrans.RemoveSubTotalLines(gblOptions.szAppPath, EposDatabase.cLog.eLogType.NotSet, _
												objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast,
												True, objRearForm, objRearDisplay, objCCTVDevice)
							End If

							'If we have a YOYO Transaction with a discount authorised then we output a separate Discount Line for EACH item and match the 'ValueSentToYOYO' of that Item.
							'Then we produce a generic'Autodiscount' line for the items that weren't in the Yoyo Transaction (if any !!).
							Dim objAdj As EposDatabase.cAdjustmentsItem = (New EposDatabase.cAdjustments).FindCache(99999)
							If objAdj Is Nothing Then
								objAdj = New EposDatabase.cAdjustmentsItem
								objAdj.m_lAdjustMentNo = 99999
								objAdj.SetDescription(EposDatabase.cUsrTxt.Txt("YoYo Adjustment"))
							End If

							' Starts as the total discount authorised; each per-item discount is
							' taken off so that whatever is left becomes one general adjustment
							' line.
							Dim dTotalDiscountGiven = objResult.m_dDiscountAuthorised

							Dim arrItems As New ArrayList
							If arrTrans IsNot Nothing AndAlso arrTrans.Length > 0 Then
								For Each objYoYoTransItem In arrTrans
									If objYoYoTransItem.m_objPayResult IsNot Nothing AndAlso objYoYoTransItem.m_objPayResult.m_dDiscountAuthorised <> 0 AndAlso
							   objYoYoTransItem.m_objItem IsNot Nothing Then

										' The list is cleared before each item so every discount
										' line applies to exactly one transaction item and never
										' to items from earlier passes.
										arrItems.Clear() 'ALWAYS reset this !!
										arrItems.Add(objYoYoTransItem.m_objItem)

										' The authorised amount is negated so it is added as a
										' reduction; the resulting line is tagged with the service
										' transaction ID.
										Dim objResultDisc = objTrans.AddDiscount(objJournal, objCurrentClerk,
													  objAdj.m_lAdjustMentNo,
													  objAdj.Description,
													  objYoYoTransItem.m_objPayResult.m_dDiscountAuthorised * -1,
													  objThisEcr, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, arrItems,
													  objThisEcr.EcrLocation,
													  eAddSource, CurrencySymbolFormatted, String.Empty, , String.Empty, , False,
													  szAppPath,
													  "HandleYOYOMedia")

										If Not objResultDisc.m_objDiscitem Is Nothing Then
											objResultDisc.m_objDiscitem.TransactionRef = objResult.m_szTransactionID
											' Accumulates the value of the discount lines actually
											' added for this item; it is used below when working
											' out the value sent for the item.
											objYoYoTransItem.m_dDiscountGiven += objResultDisc.m_objDiscitem.TotalValue
										End If

										' The authorised amount, not the value of the line added,
										' is subtracted. Rounding to two places stops float
										' residue from leaving a tiny non-zero remainder. For
										' example, 5.00 authorised with items given 2.00 and 1.50
										' leaves 1.50 for the general line.
										dTotalDiscountGiven = dTotalDiscountGiven - objYoYoTransItem.m_objPayResult.m_dDiscountAuthorised
										dTotalDiscountGiven = Math.Round(dTotalDiscountGiven, 2)

									End If
								Next
							End If

							' Covers authorised discount not matched to any item in the array.
							' Passing Nothing as the item list applies it to the transaction
							' rather than to chosen items.
							If dTotalDiscountGiven <> 0 Then
								'Add an Adjustment Line...
								Dim objResultDisc = objTrans.AddDiscount(objJournal, objCurrentClerk,
								  objAdj.m_lAdjustMentNo,
								  objAdj.Description,
								  dTotalDiscountGiven * -1,
								  objThisEcr, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, Nothing,
								  objThisEcr.EcrLocation,
								  eAddSource, CurrencySymbolFormatted, String.Empty, , String.Empty, , False,
								  szAppPath,
								  "HandleYOYOMedia")

								If Not objResultDisc.m_objDiscitem Is Nothing Then
									objResultDisc.m_objDiscitem.TransactionRef = objResult.m_szTransactionID
								End If
							End If

							' The subtotal is only rebuilt if one existed before, so a transaction
							' that had not been subtotalled stays that way.
							If bHadSub = True Then
								PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast,
												objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended,
												 , True, , EposDatabase.cLog.eLogType.NotSet)
							End If
						End If

						' For payment and refund barcodes, each item's ValueSentToYOYO is
						' increased by its total to pay plus the discount-line value recorded for
						' it above. Items with no pay result or no linked item are skipped.
						If bIsPaymentType = True AndAlso Not arrTrans Is Nothing AndAlso arrTrans.Length > 0 Then
							'this is a Negative transaction (Chargeable !!).
							For Each objYoYoTransItem In arrTrans
								If objYoYoTransItem.m_objPayResult IsNot Nothing AndAlso objYoYoTransItem.m_objItem IsNot Nothing Then

									Dim dValToYoYoThisItem As Double = objYoYoTransItem.m_dTotalToPay + objYoYoTransItem.m_dDiscountGiven
									objYoYoTransItem.m_objItem.ValueSentToYOYO += dValToYoYoThisItem

								End If
							Next

						End If

					Else
						'Response ERROR...
						EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.YOYOTrace, "YOYO Got ERROR")
						objReturn.m_iRetCode = eNumRetCode.ResultError
					End If

				Else
					objReturn.m_iRetCode = eNumRetCode.ResultError
				End If
			Else
				objReturn.m_iRetCode = eNumRetCode.ResultError
			End If
		Else
			' Reached when no barcode was entered or passed in.
			objReturn.m_iRetCode = eNumRetCode.ResultError
		End If

		Return objReturn

	End Function

	''' <summary>
	''' Takes a Zapper QR payment. The dialog returns the value plus any tip, voucher or discount,
	''' and these are added to the transaction before the subtotal is rebuilt. When no Zapper
	''' interface is found, the result is ResultError and no dialog is
	''' shown.
	''' </summary>
	Private Function HandleZapperQRMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByVal dValue As Double,
								   ByVal objMediaRec As EposDatabase.cMediaRec,
								   ByRef objTrans As EposDatabase.cTransaction,
								   ByVal szSwipeNo As String,
								   ByRef objCurrentClerk As EposDatabase.cClerkRec,
								   ByRef objKeyEventArgs As PosLinkKeyEventArgs,
								   ByRef objRearForm As CustomControl.frmRearScreen,
								   ByVal bUnattended As Boolean,
								   ByRef objFromKeyboard As CustomControl.KeyboardControl,
								   ByVal bFromMacro As Boolean,
								   ByRef objRearDisplay As EposDatabase.cRearDisplay,
								   ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
								   ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
								   ByVal szAppPath As String) As cMediaCardResult

		' Same result defaults as the barcode handler; on success only m_dValue is replaced, by
		' the value the dialog returns.
		Dim objReturn As New cMediaCardResult
		objReturn.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
		objReturn.m_szText = String.Empty
		objReturn.m_dValue = dValue
		objReturn.m_szGuestName = String.Empty
		objReturn.m_szJournalText = String.Empty
		' The dialog form is created before the interface check and disposed after both branches,
		' so it is released whether or not the interface exists.
		Dim objZapper As New frmWebServiceComms
		Dim objInterface As EposDatabase.cInterfaces.cZapperInterface = _
		 CType((New EposDatabase.cInterfaces).GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ZapperInterface), EposDatabase.cInterfaces.cZapperInterface)
		If Not objInterface Is Nothing Then

			Dim objResult As cWebServiceCommsProc.cParams = _
								objZapper.ShowZapperDialog(dValue, objMediaRec, objTrans, szSwipeNo, objRearForm, String.Empty, objCurrentClerk)
			If objResult.m_bError = False Then

				'Response OK...
				objReturn.m_dValue = objResult.m_dValue

				'First add in Tips/Vouchers/Discounts
				Dim objAdj As New EposDatabase.cAdjustments
				Dim objAdjItem As EposDatabase.cAdjustmentsItem
				Dim bHadSub As Boolean = False

				' The subtotal is only rebuilt when one was done and at least one of tip, voucher
				' or discount is non-zero, so a plain payment leaves the subtotal lines untouched.
				If objTrans.DoneSubTotal = True Then
					'Check we need to redo the subs.
					If objResult.m_dTip <> 0 Then
						bHadSub = True

					End If
					If objResult.m_dVoucherValue <> 0 Then
						bHadSub = True

					End If
					If objResult.m_dDiscountAmount <> 0 Then
						bHadSub = True

					End If
				End If

				If bHadSub = True Then
					objTrans.RemoveSubTotalLines(gblOptions.szAppPath, EposDatabase.cLog.eLogType.NotSet,
									objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast,
									True, objRearForm, objRearDisplay, objCCTVDevice)
				End If

				If objResult.m_dTip <> 0 Then
					' The tip is added as its own transaction line, marked with the Zapper add
					' source.
					objTrans.AddTip(objJournal, CurrencySymbol, objResult.m_dTip, objCurrentClerk, objThisEcr, , , ,
									 , , , objThisEcr.EcrLocation, EposDatabase.cTransItem.eAddSource.Zapper)

				End If

				If objResult.m_dVoucherValue <> 0 Then
					' The voucher uses adjustment 99999 and the discount uses 99998; each falls
					' back to an in-memory item when it is missing from the cache. Both amounts
					' are negated so they reduce the total.
					objAdjItem = objAdj.FindCache(99999)
					If objAdjItem Is Nothing Then
						objAdjItem = New EposDatabase.cAdjustmentsItem
						objAdjItem.m_lAdjustMentNo = 99999
						objAdjItem.SetDescription(EposDatabase.cUsrTxt.Txt("Zapper Voucher"))
					End If

					objTrans.AddDiscount(objJournal, objCurrentClerk,
									  objAdjItem.m_lAdjustMentNo,
									  objAdjItem.Description(),
									   objResult.m_dVoucherValue * -1,
									   objThisEcr, , , , , , objThisEcr.EcrLocation,
										EposDatabase.cTransItem.eAddSource.Zapper,
										 CurrencySymbolFormatted, String.Empty, , String.Empty, , False,
									   szAppPath, "HandleZappaQRMedia")

				End If

				If objResult.m_dDiscountAmount <> 0 Then
					objAdjItem = objAdj.FindCache(99998)
					If objAdjItem Is Nothing Then
						objAdjItem = New EposDatabase.cAdjustmentsItem
						objAdjItem.m_lAdjustMentNo = 99998
						objAdjItem.SetDescription(EposDatabase.cUsrTxt.Txt("Zapper Discount"))
					End If

					objTrans.AddDiscount(objJournal, objCurrentClerk,
										 objAdjItem.m_lAdjustMentNo,
										  objAdjItem.Description,
										  objResult.m_dDiscountAmount * -1,
										  objThisEcr, , , , , , objThisEcr.EcrLocation,
											EposDatabase.cTransItem.eAddSource.Zapper,
											CurrencySymbolFormatted, String.Empty, , String.Empty, , False,
										  szAppPath, "HandleZappaQRMedia")

				End If

				If bHadSub = True Then
					'Put them back in
					PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast,
									objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended,
									 , True, , EposDatabase.cLog.eLogType.NotSet)
				End If

			Else
				' The dialog's error text and a translated title are returned so the caller can
				' show them in a message box.
				objReturn.m_szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("Zapper Error")
				objReturn.m_iRetCode = eNumRetCode.ResultError
				objReturn.m_szText = objResult.m_szError
			End If
		Else
			objReturn.m_iRetCode = eNumRetCode.ResultError
		End If
		objZapper.Dispose()
		objZapper = Nothing

		Return objReturn

	End Function

	''' <summary>
	''' Works in two passes. If the first dialog asks for loyalty processing, the customer is found
	''' by email, loyalty details and allowed rewards are applied, and the total is worked out
	''' again. The dialog is then called a second time for the new amount, with the reference from
	''' the first call. A customer not found for the email gives an error and no second call.
	''' </summary>
	Private Function HandlePaydiantQRMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByVal dValue As Double,
								   ByVal objMediaRec As EposDatabase.cMediaRec,
								   ByRef objTrans As EposDatabase.cTransaction,
								   ByVal szSwipeNo As String,
								   ByRef objCurrentClerk As EposDatabase.cClerkRec,
								   ByRef objKeyEventArgs As PosLinkKeyEventArgs,
								   ByRef objRearForm As CustomControl.frmRearScreen,
								   ByVal bUnattended As Boolean,
								   ByRef objFromKeyboard As CustomControl.KeyboardControl,
								   ByVal bFromMacro As Boolean,
								   ByVal objRearDisplay As EposDatabase.cRearDisplay,
								   ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
								   ByRef objCCTVDevice As EposDatabase.cCCTVDevice) As cMediaCardResult

		' Same result defaults as the other handlers; a loyalty lookup failure sets ResultError
		' here and blocks the success branch below.
		Dim objReturn As New cMediaCardResult
		objReturn.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
		objReturn.m_szText = String.Empty
		objReturn.m_dValue = dValue
		objReturn.m_szGuestName = String.Empty
		objReturn.m_szJournalText = String.Empty
		Dim objPaydiant As New frmWebServiceComms
		Dim objInterface As EposDatabase.cInterfaces.cPaydiantQRScanInterface =
		 CType((New EposDatabase.cInterfaces).GetInterFace(EposDatabase.cInterfaces.eInterfaceType.PaydiantQR), EposDatabase.cInterfaces.cPaydiantQRScanInterface)
		If Not objInterface Is Nothing Then
			Dim objResult As cWebServiceCommsProc.cParams =
								objPaydiant.ShowPaidentDialog(dValue, objMediaRec, objTrans, szSwipeNo, objRearForm, False, String.Empty, objInterface.IntegrationType)
			If objResult.m_bError = False Then
				If objResult.m_bProcessLoyalty Then
					Dim objLoyaltyResult As New cEnterLoyaltyDetailsResult

					' The customer's email, name, phone and date of birth split into day, month
					' and year from the first dialog are used to look up the loyalty card.
					objLoyaltyResult.m_objCardDetails = GetCardDetailsByEmail(objResult.m_szCustomerEmail, objResult.m_szFirstName, objResult.m_szLastName, objResult.m_szPhone, objResult.m_dtDOB.Day(), objResult.m_dtDOB.Month(), objResult.m_dtDOB.Year(), True, False, objCurrentClerk)
					If objLoyaltyResult.m_objCardDetails Is Nothing Then
						objReturn.m_iRetCode = eNumRetCode.ResultError
					Else
						' Loyalty details are applied without a confirmation prompt, after which
						' every reward the transaction allows is used in turn, changing the amount
						' due.
						EnterLoyaltyDetailsProc(objLoyaltyResult, objTrans, objJournal, False, objCurrentClerk, objKeyEventArgs, objRearForm, , , , True, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eNeverShow)
						Dim objAllowRewardsResult As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans)
						If objAllowRewardsResult.m_arrAllowedAdjustments.Count > 0 Then
							For Each objTb As EposDatabase.cKeyboardDetRec In objAllowRewardsResult.m_arrAllowedAdjustments
								UseLoyaltyReward_Keyaction(objJournal, objTrans, objFromKeyboard, bFromMacro, objKeyEventArgs, m_objRearForm, True, objTb.m_ID, objTb.m_KeyOffset, objTb.m_szItemData, objCurrentClerk, objRearDisplay, objSalesBroadcast, objCCTVDevice, , objThisEcr)
							Next
						End If
						' The total is recalculated after rewards and rounded to two places before
						' any currency conversion.
						Dim dValue2 = objTrans.TotalToPay()

						dValue2 = Math.Round(dValue2, 2)
						dValue = dValue2

						If objMediaRec IsNot Nothing Then
							' For a foreign-currency media the local total is divided by the
							' exchange rate, so 20.00 at a rate of 1.25 becomes 16.00; a zero rate
							' leaves the local amount unconverted. The media's own rounding is
							' then applied.
							If objMediaRec.OtherCurrency = True Then
								If objMediaRec.m_dExchRate <> 0 Then
									dValue = dValue2 / objMediaRec.m_dExchRate
								End If
								dValue = Math.Round(dValue, 2)
							End If
							dValue = Convert.ToDouble(objMediaRec.HandleRounding(dValue, , objTrans.NegativeTypeSale()))
						End If

						' A negative-type sale always sends a negative amount, whatever the sign
						' of the recalculated total.
						If objTrans.NegativeTypeSale() Then
							If dValue > 0 Then
								dValue = dValue * -1
							End If
						End If

						' The result of the second call replaces the first, so its error flag,
						' authorised value and reference decide the outcome below.
						objResult = objPaydiant.ShowPaidentDialog(dValue, objMediaRec, objTrans, objResult.m_szSwipeNo, objRearForm, True, objResult.m_szTransRef, objInterface.IntegrationType)
					End If

				End If
			End If
			' The form is disposed only when the interface exists; when it does not, this form is
			' never disposed here.
			objPaydiant.Dispose()
			objPaydiant = Nothing

			' The result here comes from the last dialog call, which is the second one when
			' loyalty was processed. A loyalty customer not found keeps its error.
			If objResult.m_bError = False AndAlso objReturn.m_iRetCode = eNumRetCode.ResultOK Then
				objReturn.m_iRetCode = eNumRetCode.ResultOK
				objReturn.m_dValue = objResult.m_dAuthValue
				objReturn.m_szTransRef = objResult.m_szTransRef
				' The card recorded is the swipe number passed in, not the one returned by the
				' dialog.
				objReturn.m_szCardRedeemedOn = szSwipeNo

				If objResult.m_dDiscountAmount <> 0 Then

				End If
			Else
				objReturn.m_iRetCode = eNumRetCode.ResultError
			End If
		Else
			objReturn.m_iRetCode = eNumRetCode.ResultError
		End If

		Return objReturn

	End Function

	''' <summary>
	''' Runs until m_bRunning is False, sleeping between passes, so it is meant for its own thread.
	''' Each pass re-reads the interface settings so enabling, disabling or changing credentials
	''' takes effect without a restart. A 404 from the tab request ends the loop.
	''' </summary>
	Private Sub PollCheckinsProc()
		Dim objInterface As New EposDatabase.cInterfaces
		Dim objPepperRequests As cPepperRequests = Nothing
		Dim objPepperInterface As EposDatabase.cInterfaces.cPepperInterface
		' The business date at start is remembered so the image cache can be cleared once per
		' business-day change.
		Dim dtReportsDate As Date = gblOptions.cThisECR.BusinessDate
		While m_bRunning = True
			objPepperInterface = objInterface.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.PepperInterface, gblOptions.szAppPath)
			Dim bClerkLoggedIn As Boolean = False
			' Reading the current clerk is wrapped so any exception while the clerk is read counts
			' as nobody logged in.
			Try
				If Not gblOptions.objCurrentClerk Is Nothing Then
					If gblOptions.objCurrentClerk.ClerkID > 0 Then
						bClerkLoggedIn = True
					End If
				End If
			Catch ex As Exception
				bClerkLoggedIn = False
			End Try
			If objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.Enable) Then
				' The request object is created once and reused; later passes only refresh its
				' credentials from the current settings.
				If objPepperRequests Is Nothing Then
					objPepperRequests = New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objPepperInterface.URL, objPepperInterface.ApplicationID, objPepperInterface.APIToken, objPepperInterface.LocationID, objPepperInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
				Else
					objPepperRequests.SetCredentials(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objPepperInterface.URL, objPepperInterface.ApplicationID, objPepperInterface.APIToken, objPepperInterface.LocationID, objPepperInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
				End If

				' Tabs are only fetched while a clerk with a positive ID is logged in and the
				' engine is not in program mode. The result is stored in the shared field for
				' other code to read.
				If bClerkLoggedIn = True AndAlso
				CurrentMode <> eMode.eProgramMode Then
					m_objPepperCheckinsResult = objPepperRequests.GetPepperTabs(EposDatabase.cLog.eLogType.NotSet)
					If Not m_objPepperCheckinsResult Is Nothing Then
						If m_objPepperCheckinsResult.m_iStatusCode = System.Net.HttpStatusCode.NotFound Then
							'web service not configured so exit the thread
							Exit While
						End If
						Dim arrCheckins = m_objPepperCheckinsResult.m_arrCheckins
					End If
				End If
				If Not objPepperRequests Is Nothing Then
					' When the terminal's business date changes, cached images are dropped and the
					' stored date is moved on.
					If dtReportsDate <> gblOptions.cThisECR.BusinessDate Then
						objPepperRequests.ClearImageCache()
						dtReportsDate = gblOptions.cThisECR.BusinessDate
					End If
				End If
			Else
				' Disabling the interface drops the last stored check-ins so stale data is not
				' shown.
				If Not m_objPepperCheckinsResult Is Nothing Then
					m_objPepperCheckinsResult = Nothing
				End If
			End If


			' Polls every 5 seconds while a clerk is logged in and every 2 seconds otherwise.
			If bClerkLoggedIn Then
				Threading.Thread.Sleep(5000)
			Else
				Threading.Thread.Sleep(2000)
			End If
		End While
		' On exit, the shared result is cleared and the request object disposed.
		If Not m_objPepperCheckinsResult Is Nothing Then
			m_objPepperCheckinsResult = Nothing
		End If
		If Not objPepperRequests Is Nothing Then
			objPepperRequests.Dispose()
			objPepperRequests = Nothing
		End If
	End Sub

	''' <summary>
	''' Looks up a checked-in user and merges the details into objResult. The function returns the
	''' raw lookup result, but a declined photo confirmation only sets the error on objResult, so
	''' callers need to check both.
	''' </summary>
	Private Function GetPepperUserDetail(ByVal szUserID As String, ByRef objResult As cListCheckedinGuestsResult, ByVal dValue As Double, ByVal bUnattended As Boolean, ByVal eLog As EposDatabase.cLog.eLogType) As cPepperRequests.cGetPepperUserDetailResult
		Dim objPepperInterface As EposDatabase.cInterfaces.cPepperInterface = _
						 CType((New EposDatabase.cInterfaces).GetInterFace(EposDatabase.cInterfaces.eInterfaceType.PepperInterface, gblOptions.szAppPath), EposDatabase.cInterfaces.cPepperInterface)

		EposDatabase.cLog.Log(gblOptions.szAppPath, eLog, "GetPepperUserDetail: " & szUserID & " Timeout: " & objPepperInterface.TimeOut)
		Dim objPepperRequests As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objPepperInterface.URL, objPepperInterface.ApplicationID, objPepperInterface.APIToken, objPepperInterface.LocationID, objPepperInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
		Dim objPepperResult As cPepperRequests.cGetPepperUserDetailResult
		If bUnattended Then
			' Unattended lookups use a fixed timeout of 10 instead of the configured one, so an
			' unattended terminal does not wait the full configured time.
			objPepperResult = objPepperRequests.GetPepperUserDetail(szUserID, 10)
		Else
			objPepperResult = objPepperRequests.GetPepperUserDetail(szUserID, objPepperInterface.TimeOut)
		End If
		objResult.m_szLocationID = objPepperInterface.LocationID
		If objPepperResult.m_bError = False Then
			' A tab is created for the user when none exists, and the full name is only filled in
			' when the tab's name is empty, so a name already held is kept.
			If objResult.m_objPepperTab Is Nothing Then
				objResult.m_objPepperTab = New cPepperRequests.cPepperCheckinRec
				objResult.m_objPepperTab.UserId = szUserID
			End If
			If objResult.m_objPepperTab.FullName.Length = 0 Then
				objResult.m_objPepperTab.FullName = objPepperResult.m_szFullName
			End If
			objResult.m_dBalance = objPepperResult.m_dBalance
			objResult.m_lPoints = objPepperResult.m_lPoints

			If Not objPepperResult.m_arrAwards Is Nothing Then
				Dim iIndex As Integer
				For Each objReward In objPepperResult.m_arrAwards
					' Only rewards with redemption type AUTO and an all-numeric token become
					' rewards on the tab; the token becomes the adjustment number, so "105" gives
					' adjustment 105, while a token containing letters is skipped.
					If Not objReward.m_szRedemptionType Is Nothing AndAlso objReward.m_szRedemptionType.Length > 0 Then
						Select Case objReward.m_szRedemptionType.ToUpper
							Case "AUTO" 'Example {"m_szId":"auto_10152918346452932","m_szType":"auto_voucher","m_szRedemptionType":"Auto","m_szRedemptionToken":"A_105","m_szTitle":"Free Melon","m_bMulti":false,"m_iCost":143,"m_iAvailable":1}
								If EposDatabase.cUtilities.AllNumbers(objReward.m_szRedemptionToken) Then

									If objResult.m_objPepperTab.m_arrRewards Is Nothing Then
										iIndex = 0
									Else
										iIndex = objResult.m_objPepperTab.m_arrRewards.Length
									End If
									' The rewards array grows by one element per accepted reward;
									' m_lLongData holds the reward's 1-based position in that
									' array.
									ReDim Preserve objResult.m_objPepperTab.m_arrRewards(iIndex)
									objResult.m_objPepperTab.m_arrRewards(iIndex) = New EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult
									objResult.m_objPepperTab.m_arrRewards(iIndex).RedemptionType = objReward.m_szRedemptionType.ToUpper
									objResult.m_objPepperTab.m_arrRewards(iIndex).m_lAdjustMentNo = EposDatabase.cUtilities.StringToInt(objReward.m_szRedemptionToken)
									objResult.m_objPepperTab.m_arrRewards(iIndex).Description = objReward.m_szTitle
									objResult.m_objPepperTab.m_arrRewards(iIndex).ID = objReward.m_szID
									objResult.m_objPepperTab.m_arrRewards(iIndex).RewardType = objReward.m_szType
									objResult.m_objPepperTab.m_arrRewards(iIndex).m_bMulti = objReward.m_bMulti
									objResult.m_objPepperTab.m_arrRewards(iIndex).m_lQtyAllowed = objReward.m_iAvailable
									objResult.m_objPepperTab.m_arrRewards(iIndex).m_lCost = objReward.m_iCost
									objResult.m_objPepperTab.m_arrRewards(iIndex).m_lLongData = iIndex + 1
									objResult.m_objPepperTab.m_arrRewards(iIndex).m_bAutoApply = objReward.m_bAutoApply

									If objReward.m_bMulti Then objResult.m_objPepperTab.m_arrRewards(iIndex).m_lQtyAllowed = 1


								End If
						End Select
					End If
				Next
			End If
			' The photo is fetched with a timeout of 5 only when the user has one and the tab does
			' not already hold photo bytes, so repeat lookups reuse the stored image.
			If objPepperResult.m_bError = False AndAlso objPepperResult.m_bHasPhoto AndAlso Not objResult.m_objPepperTab Is Nothing AndAlso objResult.m_objPepperTab.m_arrPhotoBytes Is Nothing Then
				Dim objPhotoResult As cPepperRequests.cPepperLogoResult = objPepperRequests.GetPepperUserLogo(szUserID, eLog, 5)
				If objPhotoResult.m_bError = False Then
					objResult.m_objPepperTab.m_szPhotoURL = objPhotoResult.m_szURL
					objResult.m_objPepperTab.m_arrPhotoBytes = objPhotoResult.m_arrPhotoBytes
				End If
			End If

			' Attended terminals show the guest photo for confirmation unless photo display is
			' disabled. The dialog auto-closes after the global dialog timeout, and any result
			' other than OK marks objResult as an error with empty text.
			If bUnattended = False AndAlso Not objPepperInterface.PepperFlag(EposDatabase.cInterfaces.cPepperInterface.eNumPepperFlags.Disable_Photo_Display) Then
				Dim objFrmConfirmLoyaltyPicture As New frmConfirmLoyaltyPicture(objResult.m_objPepperTab, dValue, objPepperResult)
				objFrmConfirmLoyaltyPicture.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
				objFrmConfirmLoyaltyPicture.ShowDialog(m_ObjBaseForm)
				If objFrmConfirmLoyaltyPicture.DialogResult <> Windows.Forms.DialogResult.OK Then
					objResult.m_bError = True
					objResult.m_szError = String.Empty
				End If
				objFrmConfirmLoyaltyPicture.Dispose()
			End If
		Else
			' A failed lookup copies the service error text into objResult.
			objResult.m_bError = True
			objResult.m_szError = objPepperResult.m_szError
		End If
		objPepperRequests.Dispose()
		objPepperRequests = Nothing
		' The log reflects only the lookup result, so a declined photo confirmation is still
		' logged as OK.
		If objPepperResult.m_bError Then
			EposDatabase.cLog.Log(gblOptions.szAppPath, eLog, "GetPepperUserDetail Error: " & objPepperResult.m_szError)
		Else
			EposDatabase.cLog.Log(gblOptions.szAppPath, eLog, "GetPepperUserDetail OK")
		End If

		Return objPepperResult

	End Function
#End Region

End Class
