' Handles several point-of-sale function-key actions: starting the external StockLink program for
' the configured location, editing foreign-currency exchange rates and sending the changes to
' other terminals, changing the transaction's price level, opening a table floor plan, and clerk
' sign-on, switch and sign-off. Each action builds a KEYRETURN_STRUCT whose iRetCode, szText and
' bResetFunctionBarPage tell the caller the outcome, and several success paths leave iRetCode at
' the value the new structure starts with. SignOnCheck guards actions that need a clerk and can
' drive a clerk-logon key, built in memory, through Functions_KeyAction. ClerkLogon_Function reads
' the keypad text and hands every actual sign-on or sign-off to LogonLogoff. Terminal state in
' gblOptions, such as the default price level and default floor plan, is read and updated along
' the way.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports EposComms
Imports EposWebComms
Imports EposWebComms.cMessageFields
Imports System
Imports System.Data.Odbc
Imports CustomControl
Imports CustomControl.KeyboardControl
Imports CustomControl.KeyboardControl.cButton
Imports System.Windows.Forms

Partial Public Class cEposEngine
	Inherits cEngineBase

	''' <summary>
	''' Checks that the configured StockLink location code exists in the StockLink Location table,
	''' then starts StockLink for that location; failures come back as ResultError with text and
	''' bResetFunctionBarPage False.
	''' </summary>
	Private Function LoadBusinessSheet_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

		Dim objReturn As New KEYRETURN_STRUCT
		objReturn.szJournalText = ""
		objReturn.szText = ""

		Dim objRecordSet As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, _
		cGlobalOptions.GetOption.m_szStockLinkDataBaseUser, _
		cGlobalOptions.GetOption.m_szStockLinkDataBasePass, _
		cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner, True)


		Dim bFound As Boolean = False
		' Single quotes in the location code are doubled so the code stays one SQL string literal;
		' a failed open is treated the same as no matching row.
		If objRecordSet.Open("Select * From Location Where Code='" & Replace(cGlobalOptions.GetOption.StockLinkLocationCode, "'", "''") & "'") = True Then
			If objRecordSet.EOF = False Then
				bFound = True
			End If
		End If
		' The recordset is closed whether or not the open succeeded, before the result is acted
		' on.
		objRecordSet.Close()


		If bFound = False Then

			objReturn.bResetFunctionBarPage = False

			objReturn.iRetCode = eNumRetCode.ResultError
			objReturn.szText = cUsrTxt.Txt("Invalid StockLink Location Code")

		Else
			objReturn.iRetCode = eNumRetCode.ResultOK
		End If

		If objReturn.iRetCode = eNumRetCode.ResultOK Then

			Dim cProgram As New cRunProgram

			Dim szProgramToRun As String = ""
			' The path is built before the folder is checked, so an empty folder would leave only
			' the bare file name; the check below keeps that case from launching.
			szProgramToRun = StockLinkFolder & "StockLink.exe"

			If Not String.IsNullOrEmpty(StockLinkFolder) Then
				Dim szArgs As String = "-WRBDPOSLINK," & cGlobalOptions.GetOption.StockLinkLocationCode
				' Any running StockLink instance is ended first, so the launch below is the only
				' one that takes this location as its argument.
				cSendMessage.KillApp("StockLink")
				cProgram.RunProgram(gblOptions.szAppPath, szProgramToRun, szArgs, Nothing, cRunProgram.eWindowStyle.Maximized, "", False, False)
			Else
				objReturn.bResetFunctionBarPage = False
				objReturn.iRetCode = eNumRetCode.ResultError
				objReturn.szText = cUsrTxt.Txt("Invalid Folder") & vbNewLine & cGlobalOptions.GetOption.StockLinkDataBasePath & "\StockLink.exe"
			End If
		End If

		Return objReturn
	End Function

	''' <summary>
	''' Collects the medias set up as other currencies, lets the user edit their rates in
	''' frmExchRates, then sends each changed rate to the other terminals.
	''' </summary>
	Private Function SetExchangeRates_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT
		objReturn.szJournalText = ""
		objReturn.szText = ""

		Dim pMedia As New cMedia

		Dim pThisMedia As cMediaRec
		Dim arMedias As New ArrayList
		' Only medias whose OtherCurrency column is 1 and whose OtherCurrencyType is non-empty are
		' offered; a flagged media with no currency type is skipped.
		If pMedia.Open("Select * From Medias Where OtherCurrency = 1 Order By MediaNo", True) = True Then
			While pMedia.EOF = False
				pThisMedia = New cMediaRec
				pThisMedia.InitFromDatabase(pMedia)
				If pThisMedia.OtherCurrencyType.Length > 0 Then
					arMedias.Add(pThisMedia)
				End If
				pMedia.MoveNext()
			End While
		Else
			objReturn.iRetCode = eNumRetCode.ResultError
			objReturn.szText = cUsrTxt.Txt("Failed To Open Media Table")
		End If
		pMedia.Close()

		' Nothing sets ResultOK on success here, so the dialog runs only while the return code
		' still has the value New KEYRETURN_STRUCT gives it.
		If objReturn.iRetCode = eNumRetCode.ResultOK Then
			If arMedias.Count > 0 Then
				Dim pFrmExchRates As New frmExchRates(arMedias, GetCurrentSession)
				pFrmExchRates.ShowDialog(m_ObjBaseForm)
				' MediasChanged is read after the dialog closes; each key is taken as a media
				' number and looked up in the media cache, and keys with no cached media are
				' skipped, so nothing is sent for them.
				For Each pDictionary As DictionaryEntry In pFrmExchRates.MediasChanged
					If pDictionary.Key IsNot Nothing Then
						pThisMedia = pMedia.FindCache(CType(pDictionary.Key, Long))
						If pThisMedia IsNot Nothing Then
							SendExchRateToOtherTerminals(pThisMedia, objThisEcr)
						End If
					End If
				Next
				pFrmExchRates.Dispose()
				' Journal currency is reinitialised after all sends, even when no rate changed.
				InitJournalCurrency(0)
			Else
				' An open table with no qualifying media is an error rather than a silent success.
				objReturn.iRetCode = eNumRetCode.ResultError
				objReturn.szText = cUsrTxt.Txt("No Other Currency's Configured")
			End If
		End If
		pMedia = Nothing
		Return objReturn
	End Function

	''' <summary>
	''' Moves the current transaction to a price level taken from the function's flags or, when that
	''' level is below 1, from an enquiry dialog that closes itself after the configured timeout.
	''' </summary>
	Private Function PriceLevelChange_Function(ByRef objTrans As cTransaction, _
												ByVal objRec As cFunctionsRec, _
												ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szJournalText = ""
		objReturn.szText = ""

		Dim f_objPriceLevels As cPriceLevelsRec = Nothing
		Dim pPriceLevels As New cPricelevels
		Dim pFlags As New FunctionFlags.cPriceLevels(objRec)
		If objTrans Is Nothing = False Then

			Dim lPriceLevel As Integer = CInt(pFlags.m_lPriceLevel)
			If lPriceLevel < 1 Then
				Dim pfrm As New frmEnquiry(frmEnquiry.eEnquiryType.ePriceLevels, gblOptions.cThisECR, -1, -1, False, False, Nothing)
				pfrm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
				pfrm.ShowDialog(m_ObjBaseForm)
				' A cancelled dialog or a selection below 1 gives an error with empty text, and no
				' price level lookup follows.
				If pfrm.DialogResult = Windows.Forms.DialogResult.OK Then
					lPriceLevel = CInt(pfrm.SelectedOffset)
					If lPriceLevel < 1 Then
						objReturn.iRetCode = eNumRetCode.ResultError
					End If
				Else
					objReturn.iRetCode = eNumRetCode.ResultError
				End If
				pfrm.Dispose()
				pfrm = Nothing
			End If

			If objReturn.iRetCode = eNumRetCode.ResultOK Then
				f_objPriceLevels = pPriceLevels.FindCache(lPriceLevel)
				If f_objPriceLevels Is Nothing = False Then
					' When the chosen level already equals the transaction's level nothing changes
					' and the result stays OK.
					If f_objPriceLevels.m_PriceLevelNo <> objTrans.PriceLevel Then
						'PriceLevels
						Dim bSendPriceLevelBroadCast As Boolean = False
						' Change method 0 broadcasts the change; method 2 also makes this level
						' the terminal's default; any other method changes only this transaction
						' without a broadcast.
						If pFlags.m_lChangeMethod = 0 Then
							bSendPriceLevelBroadCast = True
						End If
						If pFlags.m_lChangeMethod = 2 Then
							'Change the Default Price Level
							gblOptions.cThisECR.DefaultPriceLevel = CInt(f_objPriceLevels.m_PriceLevelNo)
						End If
						objTrans.SetPriceLevel(m_objStatusBarBottom, bSendPriceLevelBroadCast, CInt(f_objPriceLevels.m_PriceLevelNo), False, gblOptions.cThisECR, True)
					End If
				Else
					objReturn.iRetCode = eNumRetCode.ResultError
					objReturn.bResetFunctionBarPage = False
					' For example, level 5 missing from the cache gives the text Price Level 5 Not
					' Found, which is not passed through cUsrTxt.
					objReturn.szText = "Price Level " & CStr(lPriceLevel) & " Not Found"
				End If
			End If
		Else

			objReturn.iRetCode = eNumRetCode.ResultError
			objReturn.bResetFunctionBarPage = False
			objReturn.szText = cUsrTxt.NoTransaction

		End If

		Return objReturn
	End Function

	''' <summary>
	''' Picks a floor plan level and shows it; the result is always the untouched new structure,
	''' even when no plan is shown.
	''' </summary>
	Private Function TablePlan_Function(ByVal objRec As cFunctionsRec, _
										ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
										ByRef objTrans As cTransaction) As KEYRETURN_STRUCT

		Dim objReturn As New KEYRETURN_STRUCT

		objReturn.szJournalText = ""
		objReturn.szText = ""

		' The terminal default comes first. It is replaced by the clerk security plan when clerk
		' security is loaded, FloorPlansInClerkSecurity is off and that plan is positive: terminal
		' default 2 and clerk plan 4 give 4 with the flag off and 2 with it on.
		Dim lFloorPlan As Long = 0
		If gblOptions.cThisECR.DefaultFloorPlanLevel > 0 Then
			lFloorPlan = gblOptions.cThisECR.DefaultFloorPlanLevel
		End If
		If gblOptions.objClerkSecurity Is Nothing = False Then
			If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.FloorPlansInClerkSecurity) = False Then
				If gblOptions.objClerkSecurity.m_lFloorPlan > 0 Then
					lFloorPlan = gblOptions.objClerkSecurity.m_lFloorPlan
				End If
			End If
		End If

		' With no positive level from either source, the lowest LevelNo among the table plan heads
		' is used and saved as the terminal default, so later calls take it directly.
		If lFloorPlan < 1 Then
			lFloorPlan = New cTablePlanHead().MinNo("LevelNo", String.Empty)
			gblOptions.cThisECR.DefaultFloorPlanLevel = CInt(lFloorPlan)
		End If

		' If that lookup also gives no positive level, no plan is shown.
		If lFloorPlan > 0 Then
			ShowTablePlan(CInt(lFloorPlan), False, objTrans)
		End If

		Return objReturn
	End Function

	''' <summary>
	''' Ensures a clerk is signed on before an action goes ahead; nothing is done when licence info
	''' is missing or the product is eCata, and the result is OK when the current clerk's ID is 1 or
	''' more.
	''' </summary>
	Private Function SignOnCheck(ByRef objJournal As CustomJournal,
								 ByRef objTrans As cTransaction,
								 ByRef objFromKeyboard As KeyboardControl,
								 ByVal bFromMacro As Boolean,
								 ByRef objRearForm As frmRearScreen,
								 ByVal bUnattended As Boolean,
								 ByVal objRearDisplay As cRearDisplay,
								 ByRef objSalesBroadcast As cSalesBroadcast,
								 ByRef objCCTVDevice As cCCTVDevice,
								 ByRef objCurrentClerk As cClerkRec,
								 ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

		Dim objReturn As New KEYRETURN_STRUCT
		Dim lClerkId As Long = -1
		objReturn.szText = ""
		objReturn.iRetCode = eNumRetCode.ResultOK


		If gblOptions.objLicenceInfo Is Nothing = False Then
			If gblOptions.objLicenceInfo.Product <> cLicenceInfo.eProduct.eCata Then

				If objCurrentClerk Is Nothing = False Then
					lClerkId = objCurrentClerk.ClerkID
				Else
					lClerkId = -1
				End If

				If lClerkId < 1 Then

					Dim eSignon As frmPopupBase.eButtonSelected
					Dim szMessage As String = ""

					' Self-order terminals sign on a fixed clerk number as a clerk switch without
					' prompting, but only in sales mode; in other modes the result stays OK with
					' no clerk.
					If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eSelfOrder Then
						If Me.CurrentMode = EngineEnums.eMode.eSalesMode Then
							If LogonLogoff(objJournal, CStr(999999998L), cClerkRec.eLogonType.eSwitchClerk,
											False,
											True,
											False,
											True,
											True,
											objRearForm,
											bUnattended,
											objRearDisplay,
											objSalesBroadcast,
											objCCTVDevice,
											objCurrentClerk,
											objTrans,
											"SignOnCheck", objThisEcr, False) Then
								objReturn.iRetCode = eNumRetCode.ResultOK
							Else
								objReturn.iRetCode = eNumRetCode.ResultError
							End If
						End If
					Else

						' With IssueSalesReceiptNotSignedOn set, no prompt is shown and the logon
						' key path below runs at once.
						If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.IssueSalesReceiptNotSignedOn) = True Then
							eSignon = frmPopupBase.eButtonSelected.eButton1
						Else
							Dim bOneButtonOnly As Boolean
							Dim eDefaultPopUp As frmPopupBase.eButtonSelected

							' With VoucherSignOnCheck set, only an OK notice is shown and the
							' choice is then forced to button 2, so the check always ends in
							' error; otherwise the question defaults to button 2, Cancel.
							If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.VoucherSignOnCheck) = True Then
								szMessage = cUsrTxt.Txt("Not Signed On")
								bOneButtonOnly = True
								eDefaultPopUp = frmPopupBase.eButtonSelected.eButton1
							Else
								szMessage = cUsrTxt.Txt("Not Signed On") & vbNewLine & cUsrTxt.Txt("Sign On Now") & " ?"
								bOneButtonOnly = False
								eDefaultPopUp = frmPopupBase.eButtonSelected.eButton2
							End If

							' Unattended terminals never show a popup and are treated as having
							' declined.
							If bUnattended = True Then
								eSignon = frmPopupBase.eButtonSelected.eButton2
							Else
								If bOneButtonOnly = True Then
									eSignon = SafeShowMsgBox(cUsrTxt.Txt("Error"), szMessage, 30, cUsrTxt.Txt("OK"), "", "", "", eDefaultPopUp)
								Else
									eSignon = SafeShowMsgBox(cUsrTxt.Txt("Error"), szMessage, 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), "", "", eDefaultPopUp)
								End If
							End If

							If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.VoucherSignOnCheck) = True Then
								eSignon = frmPopupBase.eButtonSelected.eButton2
							End If
						End If

						' Button 1 signs on through the normal key path, button 2 returns an error
						' with empty text, and any other result leaves the OK code.
						Select Case eSignon
							Case frmPopupBase.eButtonSelected.eButton1

								' A numeric clerk logon key with offset 1 is built in memory and
								' run through Functions_KeyAction, whose whole result replaces
								' this one.
								Dim pClerkLogon As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1, cButton.eKeyBoardType.Numeric)
								pClerkLogon.KeyType = cButton.enumKeyTypes.eClerkLogon
								pClerkLogon.KeyOffset = 1
								objReturn = Functions_KeyAction(objJournal,
																objTrans,
																pClerkLogon,
																objFromKeyboard,
																True, bFromMacro,
																String.Empty,
																New PosLinkKeyEventArgs(),
																objRearForm,
																False,
																objRearDisplay,
																objSalesBroadcast,
																objCCTVDevice,
																String.Empty,
																objCurrentClerk,
																objThisEcr)

							Case frmPopupBase.eButtonSelected.eButton2
								objReturn.bResetFunctionBarPage = False
								objReturn.iRetCode = eNumRetCode.ResultError
								objReturn.szText = ""

						End Select

					End If
				End If

				' Every error path clears the keypad and keeps the current function bar page.
				If objReturn.iRetCode = eNumRetCode.ResultError Then
					objReturn.bResetFunctionBarPage = False
					ResetKeyPad(bUnattended)
				End If
			End If
		End If

		Return objReturn
	End Function

	''' <summary>
	''' Reads a clerk key press: a passed clerk ID switches to that clerk, and otherwise the keypad
	''' text chooses between sign-off, sign-on by number or a prompt for an ID. Each LogonLogoff
	''' call site passes its own label string, and a False result from it becomes ResultError.
	''' </summary>
	Private Function ClerkLogon_Function(ByRef objJournal As CustomJournal,
										 ByVal bFromSignOnCheck As Boolean,
										 ByRef objKey As KeyboardControl.cButton,
										 ByVal lUseClerkID As Long,
										 ByVal bIgnoreClerkRestrictions As Boolean,
										 ByRef objKeyEventArgs As PosLinkKeyEventArgs,
										 ByRef objRearForm As frmRearScreen,
										 ByVal bUnattended As Boolean,
										 ByVal szKeyPadText As String,
										 ByRef objRearDisplay As cRearDisplay,
										 ByRef objSalesBroadcast As cSalesBroadcast,
										 ByRef objCCTVDevice As cCCTVDevice,
										 ByRef objCurrentClerk As cClerkRec,
										 ByRef objCurrentTrans As cTransaction,
										 ByVal objThisEcr As cECRRec) As KEYRETURN_STRUCT

		Dim objReturn As New KEYRETURN_STRUCT
		objReturn.szJournalText = ""
		objReturn.szText = ""

		Dim eClkReply As DialogResult

		Dim bInitFromClass As Boolean = False

		Dim lCurrentClerkId As Long = 0
		Dim lNewClerkId As Long = 0
		Dim eLogon As cClerkRec.eLogonType = cClerkRec.eLogonType.eSignOn

		If objCurrentClerk Is Nothing = False Then
			lCurrentClerkId = objCurrentClerk.ClerkID
		End If
		If objKey Is Nothing = False Then
			bInitFromClass = objKey.InitFromClass
		End If

		' Coming from SignOnCheck, the keypad is ignored, so the new ID stays 0 and the checks
		' below decide what happens.
		If bFromSignOnCheck = False Then

			If lUseClerkID > 0 Then
				eLogon = cClerkRec.eLogonType.eSwitchClerk
				lNewClerkId = lUseClerkID
			Else
				' Outside menu mode, NewScanDoesntClerkOff discards the keypad text, so a typed
				' number cannot sign off or pick a clerk here.
				If CurrentMode <> EngineEnums.eMode.eMenu AndAlso cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.NewScanDoesntClerkOff) = True Then
					szKeyPadText = String.Empty
					ResetKeyPad(bUnattended)
				End If

				' Keypad text 0 means sign off; with nobody signed on, the keypad is cleared,
				' memory is flushed and OK is returned.
				If szKeyPadText = "0" Then
					'Clerk Logoff
					If lCurrentClerkId < 1 Then
						'Has Menu been pressed twice in a row
						ResetKeyPad(bUnattended)

						objReturn.bResetFunctionBarPage = False
						objReturn.iRetCode = eNumRetCode.ResultOK
						objReturn.szText = ""

						MemoryManagement.FlushAllMemory()

						Return objReturn

					Else
						If LogonLogoff(objJournal,
										String.Empty,
										cClerkRec.eLogonType.eSignOff,
										True,
										bFromSignOnCheck,
										True,
										False,
										bIgnoreClerkRestrictions,
										objRearForm,
										bUnattended,
										objRearDisplay,
										objSalesBroadcast,
										objCCTVDevice,
										objCurrentClerk,
										objCurrentTrans,
										"ClerkLogon_Function", objThisEcr, False) = False Then

							objReturn.bResetFunctionBarPage = False
							objReturn.iRetCode = eNumRetCode.ResultError

						End If

						ResetKeyPad(bUnattended)
						Return objReturn

					End If

				Else
					' An empty keypad with a clerk signed on also signs off, but unlike the 0 case
					' the keypad is not reset.
					If szKeyPadText.Length = 0 AndAlso lCurrentClerkId > 0 Then
						If LogonLogoff(objJournal,
										String.Empty,
										cClerkRec.eLogonType.eSignOff,
										True,
										bFromSignOnCheck,
										True,
										False,
										bIgnoreClerkRestrictions,
										objRearForm,
										bUnattended,
										objRearDisplay,
										objSalesBroadcast,
										objCCTVDevice,
										objCurrentClerk,
										objCurrentTrans,
										"ClerkLogon_Function1", objThisEcr, False) = False Then

							objReturn.bResetFunctionBarPage = False
							objReturn.iRetCode = eNumRetCode.ResultError

						End If

						Return objReturn

					End If

					' For example, keypad text 42 gives new ID 42, which is later signed on with
					' eSignOn.
					If szKeyPadText.Length > 0 Then
						lNewClerkId = StringToLong(szKeyPadText)
					Else
						lNewClerkId = 0
					End If

					ResetKeyPad(bUnattended)

				End If
			End If

		End If

		' A key set up with InitFromClass, with no new ID and a clerk signed on, signs that clerk
		' off.
		If bInitFromClass AndAlso (lNewClerkId = 0 And lCurrentClerkId > 0) Then

			If LogonLogoff(objJournal,
									String.Empty,
									cClerkRec.eLogonType.eSignOff,
									False,
									bFromSignOnCheck,
									True,
									False,
									bIgnoreClerkRestrictions,
									objRearForm,
									bUnattended,
									objRearDisplay,
									objSalesBroadcast,
									objCCTVDevice,
									objCurrentClerk,
									objCurrentTrans,
									"ClerkLogon_Function2", objThisEcr, False) = False Then

				objReturn.bResetFunctionBarPage = False
				objReturn.iRetCode = eNumRetCode.ResultError

			End If

			Return objReturn

		ElseIf lNewClerkId = 0 And CurrentMode = EngineEnums.eMode.eMenu Then
			objReturn.bResetFunctionBarPage = False
			objReturn.iRetCode = eNumRetCode.ResultOK
			Return objReturn
		Else

			Dim lNewClerkIdEntered As Long = 0

			' With no ID yet, GetClerkID is asked for one; lNewClerkIdEntered and eClkReply are
			' read afterwards as its answer, and Cancel returns an error.
			If lNewClerkId = 0 Then
				'ClerkLoggons If New ClerkID = 0  ,preview for ALL other clerks
				'means dont show on new clerkID is zero
				GetClerkID(lNewClerkIdEntered, eLogon, eClkReply, String.Empty)

				If eClkReply = System.Windows.Forms.DialogResult.Cancel Then
					objReturn.iRetCode = eNumRetCode.ResultError
					objReturn.bResetFunctionBarPage = False
					Return objReturn
				End If
			Else
				lNewClerkIdEntered = lNewClerkId
			End If

			' An ID of 0 after that signs off the current clerk, or gives an error with empty text
			' when nobody is signed on.
			If lNewClerkIdEntered = 0 Then
				If lCurrentClerkId > 0 Then
					If LogonLogoff(objJournal,
									String.Empty,
									cClerkRec.eLogonType.eSignOff,
									False,
									bFromSignOnCheck,
									True,
									False,
									bIgnoreClerkRestrictions,
									objRearForm,
									bUnattended,
									objRearDisplay,
									objSalesBroadcast,
									objCCTVDevice,
									objCurrentClerk,
									objCurrentTrans,
									"ClerkLogon_Function3", objThisEcr, False) = False Then

						objReturn.bResetFunctionBarPage = False
						objReturn.iRetCode = eNumRetCode.ResultError
					End If
				Else
					objReturn.bResetFunctionBarPage = False
					objReturn.iRetCode = eNumRetCode.ResultError
					objReturn.szText = ""
				End If

			Else

				' A non-zero ID is signed on with eLogon, which is eSwitchClerk when an ID was
				' passed in; otherwise it is whatever remains after GetClerkID, starting from
				' eSignOn.
				If LogonLogoff(objJournal,
								CStr(lNewClerkIdEntered),
								eLogon,
								False,
								bFromSignOnCheck,
								True,
								False,
								bIgnoreClerkRestrictions,
								objRearForm,
								bUnattended,
								objRearDisplay,
								objSalesBroadcast,
								objCCTVDevice,
								objCurrentClerk,
								objCurrentTrans,
								"ClerkLogon_Function4", objThisEcr, False) = False Then

					objReturn.bResetFunctionBarPage = False
					objReturn.iRetCode = eNumRetCode.ResultError
					objReturn.szText = ""
				End If

			End If

			Return objReturn
		End If

	End Function

End Class
