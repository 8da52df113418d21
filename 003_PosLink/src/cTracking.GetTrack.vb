' Finds or creates the transaction for a sale, table or tab offset, trying one source after
' another. It first returns the caller's current transaction when its type, offset and bill number
' all match. Otherwise it opens the track through OpenTrack_Local in a retry loop. If the float
' system is enabled for that track type and no usable transaction came back, it connects through
' ConnectToTrackMasterWithJournal and asks m_eTrackMasterResult.TcpTrackMaster in a second retry
' loop. Lock, login and multi-entry outcomes become dialogs offering retry, remote logoff, EFT
' lock release or local mode; when unattended, the first button is chosen and the prompt becomes
' the error text. A found transaction then drives the journal, the status bar and the price level,
' while failures return a cGetTrackResult whose m_objTrans is Nothing.
Imports EposDatabase
Imports EposDatabase.cUsrTxt
Imports EposDatabase.cJournalFile
Imports EposComms.cTCPClient2
Imports EposDatabase.cClerk
Imports EposDatabase.cPosError
Imports EposDatabase.cGlobalFlags
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cTransaction
Imports EposDatabase.cLog
Imports EposDatabase.cTrackingMaster


Partial Public Class cTracking

	'DO NOT CALL IF THIS PROCEDURE IS CALLED FROM A REMOTE CLIENT OR MODULE
	Public Function GetTrack(ByRef objCustomJournal As CustomControl.CustomJournal,
							 ByVal bFillJournal As Boolean,
							 ByVal eType As EposDatabase.cTransaction.eTrackType,
							 ByVal lOffset As Long,
							 ByVal bCreate As Boolean,
							 ByVal bGetSuspendedSale As Boolean,
							 ByVal bTraining As Boolean,
							 ByRef objStatusBartop As CustomControl.StatusBarControl,
							 ByRef objStatusBarBottom As CustomControl.StatusBarControl,
							 ByVal lBillNo As Integer,
							 ByVal objBaseForm As frmBase,
							 ByVal szSeatKey As String,
							 ByVal szTrackDesc As String,
							 ByVal bIgnoreClerkNextPickup As Boolean,
							 ByVal bFromPayment As Boolean,
							 ByVal bEngineer As Boolean,
							 ByRef objPreviousTransaction As EposDatabase.cTransaction,
							 ByRef objRearForm As CustomControl.frmRearScreen,
							 ByVal objBillLodge As PosLink.cBillLodgeProcess,
							 ByVal eCurrentMode As EngineEnums.eMode,
							 ByRef objCurrentClerk As EposDatabase.cClerkRec,
							 ByVal objCurrentTransaction As EposDatabase.cTransaction,
							 ByVal objThisEcr As EposDatabase.cECRRec,
							 ByVal bUnattended As Boolean,
							 ByRef szErrorMessage As String,
							 ByRef objRearDisplay As EposDatabase.cRearDisplay,
							 ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
							 ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
							 ByVal szFromFunc As String,
							 ByVal iSessionNo As Integer,
							 ByVal szAppPath As String) As cGetTrackResult

		' Single result object for every exit: success leaves the transaction in m_objTrans and,
		' where InitPriceLevel ran, a seat area record; failure leaves m_objTrans Nothing and
		' usually a reason in m_szErrorMessage.
		Dim objReturn As New cGetTrackResult
		' Reused by the local loop, the track master loop and the multi-entry loop, so every
		' branch reads eReturn, the lock fields and szFileName from whichever open call ran last.
		Dim result As TrackResult
		Dim bFloatSystemEnabled As Boolean = False
		Dim bHasASuspendedSale As Boolean = False
		Dim bFloatInLocationOnly As Boolean = False
		Dim bLockClerkToTab As Boolean = False
		Dim bAutoAssignBillNo As Boolean = False
		Dim bContinue As Boolean
		Dim eErrorSelection As eErrorSelection
		Dim objErrorTrack As EposDatabase.cTrackMasterRec
		Dim bReturn As Boolean
		Dim objSecList As New EposDatabase.cClerkSecurity
		Dim objClerk As EposDatabase.cClerkRec
		Dim objSec As EposDatabase.cClerkSecurityRec
		Dim bAllowedToSelectLocalMode As Boolean = True
		Dim bEftBillRelease As Boolean = False

		' Set when a dialog has to hide the caller's wait cursor, so the cursor can be shown again
		' once the dialog closes. After it becomes True it stays True for the rest of the call.
		Dim bAlreadyDisplayedWait As Boolean = False

		' Raised whenever an EFT lock is released by EditEFTLock. It survives the retry
		' iterations, so when the track master later returns kTrackFound, the subtotal lines are
		' stripped and an "Eft Bill Lodge Abort" journal entry is written. It is read only in the
		' track master kTrackFound branches.
		Dim bRemovedSubTotalFromBill As Boolean = False
		Dim objGlobalSettings As New EposDatabase.cGlobalSettings
		' Read once and passed to every TcpTrackMaster.OpenTrack call; the local open does not
		' receive it.
		Dim lMaxBillNo As Long = cGlobalOptions.GetOption.MaxBillNo

		' Keeps the ByRef message usable for concatenation and assignment on every path, even when
		' the caller passed Nothing.
		If szErrorMessage Is Nothing Then szErrorMessage = String.Empty

		' Works on the result of Clone rather than objCurrentClerk, because ClerkID may be
		' overwritten below for sales. With no current clerk, an empty cClerkRec stands in.
		If Not (objCurrentClerk Is Nothing) Then
			objClerk = objCurrentClerk.Clone
		Else
			objClerk = New cClerkRec
		End If
		' Negative IDs are clamped, so a ClerkID of -5 becomes 0. Zero is the value passed on as
		' "no clerk" to the lookups below.
		If objClerk.ClerkID < 1 Then
			objClerk.ClerkID = 0
		End If

		' A security level of 0 or less skips the lookup and leaves bAllowedToSelectLocalMode at
		' its default of True. A level with no cached record does the same.
		If objClerk.SecurityLevel(objThisEcr) > 0 Then
			objSec = objSecList.FindCache(objClerk.SecurityLevel(objThisEcr))
			If Not objSec Is Nothing Then
				bAllowedToSelectLocalMode = objSec.m_bAllowedToSelectLocalMode
			End If
		End If


		' For sales, the offset is written into the clone's ClerkID. For example, lOffset 12 turns
		' a current clerk 3 into clerk 12, and that ID is what OpenTrack_Local, the track master
		' and any new cTransaction receive.
		If eType = cTransaction.eTrackType.ekSale Then
			If Not objClerk.ClerkID = lOffset Then
				objClerk.ClerkID = lOffset
			End If
		End If

		' Security is looked up again after the sale-offset change. This objSec, not the earlier
		' one, supplies the EFT release right and the table and tab lock flags used in the Select
		' below.
		If Not objClerk Is Nothing Then
			objSec = objSecList.FindCache(objClerk.SecurityLevel(objThisEcr))
			If Not objSec Is Nothing Then
				bEftBillRelease = objSec.m_bAllowEftBillRelease
			End If
		End If

		' Each track type reads its own ECR enable flag and global options. Any other type returns
		' at once with "Invalid Track Type", before any logging, connection or Disconnect.
		Select Case eType
			Case cTransaction.eTrackType.ekSale
				bFloatSystemEnabled = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.kFTSEnable)
				bFloatInLocationOnly = cGlobalFlags.GetOption(eFlagOptions.kFTSLocTill)
				bAutoAssignBillNo = cGlobalFlags.GetOption(eFlagOptions.kTillAutoAssign)
				bLockClerkToTab = False
			Case cTransaction.eTrackType.ekTable
				bFloatSystemEnabled = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.kFTSTableEnable)
				bFloatInLocationOnly = cGlobalFlags.GetOption(eFlagOptions.kFTSLocTable)
				bAutoAssignBillNo = cGlobalFlags.GetOption(eFlagOptions.kTableAutoAssign)
				If Not objSec Is Nothing Then bLockClerkToTab = objSec.m_bLockClerkToTables
			Case cTransaction.eTrackType.ekTab
				bFloatSystemEnabled = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.kFTSTabEnable)
				bFloatInLocationOnly = cGlobalFlags.GetOption(eFlagOptions.kFTSLocTab)
				bAutoAssignBillNo = cGlobalFlags.GetOption(eFlagOptions.kTabAutoAssign)
				If Not objSec Is Nothing Then bLockClerkToTab = objSec.m_bLockClerkToTabs
			Case Else
				objReturn.m_objTrans = Nothing
				objReturn.m_szErrorMessage = "Invalid Track Type"
				szErrorMessage = "Invalid Track Type"
				Return objReturn
		End Select

		Dim lClerkLockedToTab As Long = 0
		' Zero means no clerk lock. Sales always send 0 because bLockClerkToTab is forced False
		' for them; tables and tabs send the clerk's ID when their security record locks the clerk
		' to them.
		If bLockClerkToTab Then lClerkLockedToTab = objClerk.ClerkID

		cLog.Log(szAppPath, eLogType.TrackAdd, "In GetTrack Type:" & eType & " Offset:" & lOffset & " FloatSystemEnabled: " & bFloatSystemEnabled & " FloatInLocationOnly:" & bFloatInLocationOnly & " AutoAssignBillNo:" & bAutoAssignBillNo & " LockClerkToTrack: ClerkLockedToTrack:" & lClerkLockedToTab & " From: " & szFromFunc & " Unattended:" & bUnattended & " Training:" & bTraining & " BillNo:" & lBillNo)

		' "NONE" is only a placeholder for the log line below, used when there is no current
		' transaction or a suspended sale is wanted.
		Dim szCurrentTrackDesc = "NONE"
		' Short-circuit return: when a suspended sale is not requested and the caller's
		' transaction already has the same type, offset and bill number, that object is returned
		' unchanged. The journal, status bar, price level and Disconnect steps are all skipped on
		' this path.
		If bGetSuspendedSale = False AndAlso objCurrentTransaction IsNot Nothing Then
			szCurrentTrackDesc = objCurrentTransaction.TrackDescription
			If objCurrentTransaction.TrackType = eType And objCurrentTransaction.Offset = lOffset And objCurrentTransaction.BillNo = lBillNo Then
				cLog.Log(szAppPath, eLogType.TrackAdd, "In GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return As Current Trans Match From: " & szFromFunc)
				objReturn.m_objTrans = objCurrentTransaction
				Return objReturn
			End If
		End If

		cLog.Log(gblOptions.szAppPath, eLogType.TrackAdd, "In GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " CurrentTrans: " & szCurrentTrackDesc & " From: " & szFromFunc)

		bContinue = True
		eErrorSelection = eErrorSelection.eNone
		' With the float system enabled, the local open is never allowed to create the track, so
		' creation is left to the track master. For example, bCreate True with float enabled gives
		' bCreateLocal False. The reopen of a chosen multi-entry record passes bCreate itself
		' instead.
		Dim bCreateLocal As Boolean = False
		If bFloatSystemEnabled = True Then
			bCreateLocal = False
		Else
			bCreateLocal = bCreate
		End If

		' Local retry loop. It repeats only after Retry on a login refusal, after an EFT lock
		' release, after any non-cancel button on an already-open track, or after a record is
		' picked from a multi-entry list. Every other outcome ends it.
		bReturn = False
		result.objTrans = Nothing
		objErrorTrack = Nothing
		While bContinue
			result.objTrans = Nothing
			' The first pass opens by this terminal's location and the caller's type, offset and
			' bill number. Once a record has been picked from a multi-entry list, its location,
			' type, offset, bill number and file name are used instead.
			If objErrorTrack Is Nothing Then
				result = OpenTrack_Local(objThisEcr.EcrLocation,
										 objClerk,
										 eType,
										 lOffset,
										 lBillNo,
										 bAutoAssignBillNo,
										 bGetSuspendedSale,
										 bTraining,
										 bFloatInLocationOnly,
										 szSeatKey,
										 szTrackDesc,
										 String.Empty, 'MASTER DOES NOT SEND BACK A FILE NAME ON OPEN FILE, SO NOTHING TO MATCH
										 lClerkLockedToTab,
										 bCreateLocal,
										 bIgnoreClerkNextPickup,
										 bEngineer,
										 bFloatSystemEnabled,
										 objThisEcr,
										 bUnattended,
										 szAppPath,
										 eLogType.TrackAdd)
			Else
				result = OpenTrack_Local(objErrorTrack.m_lLocation,
										 objClerk,
										 objErrorTrack.m_Type,
										 objErrorTrack.m_Offset,
										 objErrorTrack.m_lBillNo,
										 bAutoAssignBillNo,
										 bGetSuspendedSale,
										 bTraining,
										 bFloatInLocationOnly,
										 szSeatKey,
										 szTrackDesc,
										 objErrorTrack.m_szFileName,
										 lClerkLockedToTab,
										 bCreate,
										 bIgnoreClerkNextPickup,
										 bEngineer,
										 bFloatSystemEnabled,
										 objThisEcr,
										 bUnattended,
										 szAppPath,
										 eLogType.TrackAdd)
			End If

			' bReturn marks a user or unattended abandonment, which makes the method return
			' Nothing after the loop. Found, not found and unknown codes simply end the loop and
			' fall through.
			Select Case result.eReturn

				Case eNumTrackResultReturnCodes.kTrackLoginNotAllowed
					' The connection is dropped before the prompt. Unattended runs act as Cancel,
					' while an attended dialog left alone for 30 seconds closes on button 2, so
					' the open is retried.
					Disconnect()
					cLog.Log(szAppPath, eLogType.Err, "GetTrack Return: " & result.eReturn & " Error: " & result.szError, SeverityLevel.Err)
					szErrorMessage = txt("Error: #1", result.szError)
					Dim objInfoWin = New frmMsgBox(txt("Cannot Open #1", TrackDesc(eType)), String.Empty)
					objInfoWin.Prompt = szErrorMessage
					objInfoWin.ButtonText(1, "Cancel")
					objInfoWin.ButtonText(2, "Retry")
					objInfoWin.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
					Dim objResult As frmPopupBase.eButtonSelected
					If bUnattended Then
						objResult = frmPopupBase.eButtonSelected.eButton1
					Else
						objInfoWin.ShowDialog(objBaseForm)
						objResult = objInfoWin.ButtonSelected
					End If
					objInfoWin.Dispose()
					objInfoWin = Nothing
					cLog.Log(szAppPath, eLogType.Err, "GetTrack User Selects Button: " & objResult, SeverityLevel.Err)
					If objResult = frmPopupBase.eButtonSelected.eButton1 Then
						bReturn = True
						bContinue = False
					Else
						bContinue = True
					End If
				' The prompt is chosen in priority order: a payment-device lock first, then a lock
				' on another terminal (naming the clerk if known), otherwise the raw error text.
				' Only the payment-device case gets a second, lock-release button.
				Case eNumTrackResultReturnCodes.kTrackAlreadyOpenLocal
					cLog.Log(szAppPath, eLogType.Err, "GetTrack Return: " & result.eReturn & " Error: " & result.szError, SeverityLevel.Err)
					Dim objResult As frmPopupBase.eButtonSelected
					Dim objInfoWin = New frmMsgBox("Cannot Open " & TrackDesc(eType), String.Empty)
					eErrorSelection = eErrorSelection.eNone
					If result.EFTLockedOnECR > 0 Then
						objInfoWin.Prompt = result.TrackDescription & " is locked by a PDQ payment device." & vbNewLine & "To continue, please cancel or complete the transaction on the payment device"
						eErrorSelection = eErrorSelection.eShowUnLockEFT
					ElseIf result.LockedOnEcr > 0 Then
						If result.LockedToClerk > 0 Then
							objInfoWin.Prompt = TrackDesc(eType) & txt(" In Use By Clerk #1", result.LockedToClerk)
						Else
							objInfoWin.Prompt = TrackDesc(eType) & txt(" In Use On Terminal #1", result.LockedOnEcr)
						End If
					Else
						objInfoWin.Prompt = txt("Error: #1", result.szError)
					End If
					objInfoWin.initOK()
					If Not eErrorSelection = eErrorSelection.eNone Then
						Select Case eErrorSelection
							Case eErrorSelection.eShowUnLockEFT
								objInfoWin.ButtonText(2, txt("Release Lock"), objThisEcr.BilManagerEFTBillReleaseTimeout)
						End Select
					End If
					' Unattended runs copy the prompt into szErrorMessage and take button 1, which
					' abandons the open.
					If bUnattended Then
						szErrorMessage = objInfoWin.Prompt
						objResult = frmPopupBase.eButtonSelected.eButton1
					Else
						objInfoWin.ShowDialog(objBaseForm)
						objResult = objInfoWin.ButtonSelected
					End If
					objInfoWin.Dispose()
					objInfoWin = Nothing
					cLog.Log(szAppPath, eLogType.Err, "GetTrack User Selects Button: " & objResult, SeverityLevel.Err)
					' Button 1 abandons. Any other button with no EFT selection leaves bContinue
					' True, so the same open is tried again.
					If objResult = frmPopupBase.eButtonSelected.eButton1 Then
						bReturn = True
						bContinue = False
					Else

						If eErrorSelection = eErrorSelection.eShowUnLockEFT Then

							' A clerk without the EFT release right can borrow it through
							' ClerkSecurityOverride. The override record's flag then decides
							' whether the release goes ahead.
							If bEftBillRelease = False Then
								objSec = ClerkSecurityOverride(objBaseForm, "You Are Not Permitted To EFT Unlock", 0, 30, objThisEcr, bUnattended)
								If Not objSec Is Nothing Then bEftBillRelease = objSec.m_bAllowEftBillRelease
							End If

							If bEftBillRelease = True Then
								' With a bill lodge process, the EFT session is aborted first, and
								' the lock is rewritten with 0 only if the abort succeeds. A
								' failed abort shows or records its error text and abandons the
								' open. Without a bill lodge process, the lock is rewritten
								' directly. Either successful route loops back to reopen the
								' track.
								If Not objBillLodge Is Nothing Then
									Dim objStartResult As cBillLodgeProcess.cStartResult
									objStartResult = objBillLodge.AbortEFT(result.szFileName)
									If objStartResult.m_bResult = True Then
										Call EditEFTLock(result.szFileName, 0, objClerk, objThisEcr, Nothing, iSessionNo, bUnattended, szAppPath)
										bRemovedSubTotalFromBill = True
									Else
										If Not bUnattended Then
											SafeShowMsgBox(txt("Error"), objStartResult.m_szErrorText, 20, objBaseForm, bUnattended)
										Else
											szErrorMessage = objStartResult.m_szErrorText
										End If
										bReturn = True
										bContinue = False
									End If
								Else
									Call EditEFTLock(result.szFileName, 0, objClerk, objThisEcr, Nothing, iSessionNo, bUnattended, szAppPath)
									bRemovedSubTotalFromBill = True
								End If
							Else
								bReturn = True
								bContinue = False
							End If
						End If
					End If
				' szFileName carries line-feed separated encoded records, each decoded into a
				' cTrackMasterRec. For example, "A" & vbLf & "B" & vbLf splits into three parts;
				' the trailing empty part is skipped, leaving two records. Parsing here starts at
				' index 0.
				Case eNumTrackResultReturnCodes.kMultiEntries
					cLog.Log(szAppPath, eLogType.Err, "GetTrack Return: " & result.eReturn & " Error: " & result.szError, SeverityLevel.Err)
					' Cleared first so that a cancelled or unattended selection leaves it Nothing,
					' which ends the loop through bReturn below.
					objErrorTrack = Nothing
					Dim objCol As New Collection
					Dim objFilesInStr() As String = Split(result.szFileName, vbLf)
					For lLoop As Integer = 0 To objFilesInStr.Length - 1
						If objFilesInStr(lLoop) <> String.Empty Then
							Dim objM As New EposDatabase.cTrackMasterRec
							objM.DecodeString(objFilesInStr(lLoop))
							objCol.Add(objM)
						End If
					Next
					Dim objFrm As New frmTrackSelect(objCol)
					' Unattended runs never show the list; they just record "Multi Tracks
					' Available". Attended runs close the list after the global dialog timeout.
					If bUnattended Then
						szErrorMessage = "Multi Tracks Available"
					Else
						objFrm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
						objFrm.ShowDialog(objBaseForm)
						If objFrm.DialogResult = DialogResult.OK Then
							If Not IsNothing(objFrm.SelectedItem) Then
								objErrorTrack = CType(objFrm.SelectedItem, EposDatabase.cTrackMasterRec)
							End If
						End If
					End If
					objFrm.Dispose()
					objFrm = Nothing
					' A chosen record keeps bContinue True, so the next pass reopens that specific
					' record through the objErrorTrack branch.
					If objErrorTrack Is Nothing Then
						cLog.Log(szAppPath, eLogType.Err, "GetTrack User Never Selected Multi Track", SeverityLevel.Err)
						bReturn = True
						bContinue = False
					Else
						cLog.Log(szAppPath, eLogType.Err, "GetTrack User Selected Track " & objErrorTrack.TrackDescription, SeverityLevel.Err)
					End If
				' kTrackRecordNotFound and unlisted codes end the loop like a find does.
				' result.objTrans may then be Nothing, which is handled after the loop.
				Case eNumTrackResultReturnCodes.kTrackFound
					bContinue = False
				Case eNumTrackResultReturnCodes.kTrackRecordNotFound
					bContinue = False
				Case Else
					bContinue = False
			End Select
		End While

		' Every path that set bReturn disconnects and returns Nothing, carrying whatever error
		' text was gathered.
		If bReturn = True Then
			Disconnect()
			cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing1")
			objReturn.m_objTrans = Nothing
			objReturn.m_szErrorMessage = szErrorMessage
			Return objReturn
		End If

		objReturn.m_objTrans = result.objTrans
		bHasASuspendedSale = result.bHasASuspendedSale

		' When the local open gave nothing and the clerk is an engineer, a local-mode transaction
		' is built directly, without the track master, when creation is allowed; otherwise the
		' call fails. Other clerks go on to the track master step.
		If objReturn.m_objTrans Is Nothing Then
			If objClerk.EngineerClerk = True Then
				If bCreate = True Then
					objReturn.m_objTrans = New cTransaction(eType, lOffset, objClerk.ClerkID, objThisEcr.EcrNo, bTraining, objThisEcr.EcrLocation, objClerk.EngineerClerk, 0)
					objReturn.m_objTrans.LocalMode = True
				Else
					Disconnect()
					cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing2")
					objReturn.m_objTrans = Nothing
					objReturn.m_szErrorMessage = "Cannot Create Engineer Track"
					Return objReturn
				End If
			End If
		Else
			' An empty local transaction is not kept when the float system is on (engineer tracks
			' excepted). It is deleted as eFloatEmpty, and only if DeleteTrack reports success is
			' it dropped so the track master is asked instead. If the delete fails, the empty
			' local transaction is returned.
			If objReturn.m_objTrans.TotalItemsCount(True, True) = 0 Then
				If bFloatSystemEnabled = True Then
					If objReturn.m_objTrans.EngineerTrack = False Then
						Dim objResult As New cTrackingMaster
						Dim eResult = objResult.DeleteTrack(objReturn.m_objTrans, gblOptions.szAppPath, eNumTrackingType.eFloatEmpty, "GetTrack")
						If eResult.m_bOK = True Then
							objReturn.m_objTrans = Nothing
						End If
					End If
				End If
			End If
		End If

		' The track master is consulted only with the float system enabled. With it disabled and
		' no transaction, the method runs on to the end and returns Nothing without an error
		' message.
		If objReturn.m_objTrans Is Nothing Then
			If bFloatSystemEnabled = True Then
				' The DontAllowLocalMode setting overrides the clerk's own permission for the
				' connection dialog.
				If DontAllowLocalMode = True Then bAllowedToSelectLocalMode = False

				' The outcome is read from m_eTrackMasterResult straight after this call. eAbort
				' fails, eSucess enters the open loop, and eLocalMode builds a local transaction.
				Call ConnectToTrackMasterWithJournal(objCustomJournal, True, True, bAllowedToSelectLocalMode, objBaseForm, objClerk, objThisEcr, bUnattended, szAppPath)

				Select Case m_eTrackMasterResult.Result
					Case eTrackMasterResponse.eAbort
						Disconnect()
						cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing3")
						objReturn.m_objTrans = Nothing
						objReturn.m_szErrorMessage = "Failed To Connect To TrackMaster"
						szErrorMessage = "Failed To Connect To TrackMaster"
						Return objReturn
					Case eTrackMasterResponse.eSucess

						' Track master retry loop. Several branches call Disconnect before looping
						' again, so each pass reconnects when IsConnected is False.
						bContinue = True
						While bContinue
							If Not IsConnected Then
								Call ConnectToTrackMasterWithJournal(objCustomJournal, True, True, bAllowedToSelectLocalMode, objBaseForm, objClerk, objThisEcr, bUnattended, szAppPath)
							End If

							' Previously failed track messages are sent first, whenever gblOptions
							' counts any, so they reach the master before this open.
							If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then

								If gblOptions.lFailedTrackCommsCount > 0 Then
									SendFailedTrackComms(Nothing, eLogType.TrackAdd)
								End If

								' Unlike the local open, the master receives bCreate itself, the
								' previous transaction and the maximum bill number.
								result = m_eTrackMasterResult.TcpTrackMaster.OpenTrack(objThisEcr.EcrLocation, objClerk, eType, lOffset, lBillNo, bAutoAssignBillNo, bGetSuspendedSale, bTraining, bFloatInLocationOnly, bCreate, szSeatKey, szTrackDesc, lClerkLockedToTab, bIgnoreClerkNextPickup, objPreviousTransaction, lMaxBillNo)

							Else
								' With no TCP client, the result is cleared and reported as
								' already-open. Its lock fields are then zero, so the branch below
								' falls to the plain error prompt and offers Local Mode and Retry.
								result = Nothing
								result.eReturn = eNumTrackResultReturnCodes.kTrackAlreadyOpenLocal
							End If
							eErrorSelection = eErrorSelection.eNone
							cLog.Log(szAppPath, eLogType.TrackAdd, "GetTrack ReturnMessage: " & result.eReturn & " EcrLocation: " & objThisEcr.EcrLocation & " lBillNo: " & lBillNo & " AutoAssignBillNo: " & bAutoAssignBillNo & " GetSuspendedSale: " & bGetSuspendedSale & " Training: " & bTraining & " FloatInLocationOnly: " & bFloatInLocationOnly & " Create: " & bCreate & " SeatKey: " & szSeatKey & " TrackDesc: " & szTrackDesc & " ClerkLockedToTrack: " & lClerkLockedToTab & " IgnoreClerkNextPickup: " & bIgnoreClerkNextPickup & " MaxBillNo: " & lMaxBillNo)
							' Codes not listed here leave bContinue True, so the same open is sent
							' again on the next pass.
							Select Case result.eReturn
								' Same dialog as in the local loop, but Cancel returns here at
								' once instead of going through bReturn.
								Case eNumTrackResultReturnCodes.kTrackLoginNotAllowed
									Disconnect()
									cLog.Log(szAppPath, eLogType.Err, "GetTrack Return: " & result.eReturn & " Error: " & result.szError, SeverityLevel.Err)
									szErrorMessage = txt("Error: #1", result.szError)
									Dim objInfoWin = New frmMsgBox(txt("Cannot Open #1", TrackDesc(eType)), String.Empty)
									objInfoWin.Prompt = szErrorMessage
									objInfoWin.ButtonText(1, "Cancel")
									objInfoWin.ButtonText(2, "Retry")
									objInfoWin.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
									Dim objResult As frmPopupBase.eButtonSelected
									If bUnattended Then
										objResult = frmPopupBase.eButtonSelected.eButton1
									Else
										objInfoWin.ShowDialog(objBaseForm)
										objResult = objInfoWin.ButtonSelected
									End If
									objInfoWin.Dispose()
									objInfoWin = Nothing
									cLog.Log(szAppPath, eLogType.Err, "GetTrack User Selects Button: " & objResult, SeverityLevel.Err)
									If objResult = frmPopupBase.eButtonSelected.eButton1 Then
										bContinue = False
										cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing4")
										objReturn.m_objTrans = Nothing
										objReturn.m_szErrorMessage = szErrorMessage
										Return objReturn
									Else
										bContinue = True
									End If
								' Disconnects before prompting, so Retry, Remote Logoff or Release
								' Lock all reconnect at the top of the loop.
								Case eNumTrackResultReturnCodes.kTrackAlreadyOpenLocal
									Disconnect()
									cLog.Log(szAppPath, eLogType.Err, "GetTrack Return: " & result.eReturn & " Error: " & result.szError, SeverityLevel.Err)
									Dim objInfoWin = New frmMsgBox(txt("Cannot Open #1", TrackDesc(eType)), String.Empty)
									If result.EFTLockedOnECR > 0 Then
										objInfoWin.Prompt = result.TrackDescription & " is locked by a PDQ payment device." & vbNewLine & "To continue, please cancel or complete the transaction on the payment device"
										eErrorSelection = eErrorSelection.eShowUnLockEFT
									ElseIf result.LockedOnEcr > 0 Then
										If result.LockedToClerk > 0 Then
											'OTHER CLERK IS LOGGED ONTO TRACK LOCALLY
											Dim objClerkList = New cClerk
											Dim objClerkRec As cClerkRec
											Dim szClerk = txt("Clerk: #1", result.LockedToClerk)
											objClerkRec = objClerkList.FindCache(result.LockedToClerk)
											If Not objClerkRec Is Nothing Then
												szClerk = objClerkRec.ClerkNumberAndName
											End If
											objInfoWin.Prompt = TrackDesc(eType) & txt(" In Use By ") & szClerk
										Else
											'OTHER CLERK IS LOGGED ONTO TERMINAL
											Dim szTerm As String
											' The terminal's formatted description replaces
											' "Terminal n" when the terminal is known. Remote
											' logoff is offered only for sales, only when the
											' terminal was found, and only when
											' kTrackMasterUsePrimaryMastersCache is off.
											Dim objTerminal As cECRRec
											szTerm = txt("Terminal #1", result.LockedOnEcr)
											objTerminal = cIRCFile.FindTerminal(result.LockedOnEcr, objThisEcr)
											If Not objTerminal Is Nothing Then
												szTerm = objTerminal.FormattedDescription
											End If
											objInfoWin.Prompt = TrackDesc(eType) & txt(" In Use On ") & szTerm
											If cGlobalFlags.GetOption(eFlagOptions.kTrackMasterUsePrimaryMastersCache) = False Then
												If eType = cTransaction.eTrackType.ekSale Then
													If Not objTerminal Is Nothing Then
														eErrorSelection = eErrorSelection.eShowRemoteLogoff
													Else
														eErrorSelection = eErrorSelection.eNone
													End If
												End If
											Else
												eErrorSelection = eErrorSelection.eNone
											End If
										End If
									Else
										'SOME OTHER CLERK HAS LOCKED THE TRACK FILE LOCALLY
										If result.TrackLockedToClerk > 0 Then
											Dim objClerkList = New cClerk
											Dim objClerkRec As cClerkRec
											Dim szClerk = txt("Clerk: #1", result.TrackLockedToClerk)
											objClerkRec = objClerkList.FindCache(result.TrackLockedToClerk)
											If Not objClerkRec Is Nothing Then
												szClerk = objClerkRec.ClerkNumberAndName
											End If
											objInfoWin.Prompt = txt("#1 Locked To Clerk #2", TrackDesc(eType), szClerk)
										Else
											objInfoWin.Prompt = txt("Error: #1", result.szError)
											eErrorSelection = eErrorSelection.eShowLocalModeAndRetry
										End If
									End If
									objInfoWin.initOK()

									Select Case eErrorSelection
										Case eErrorSelection.eShowRemoteLogoff
											objInfoWin.ButtonText(2, txt("Remote Logoff"))
										Case eErrorSelection.eShowUnLockEFT
											objInfoWin.ButtonText(2, txt("Release Lock"), objThisEcr.BilManagerEFTBillReleaseTimeout)
										Case eErrorSelection.eShowLocalMode
											objInfoWin.ButtonText(2, txt("Local Mode"))
										Case eErrorSelection.eShowLocalModeAndRetry
											objInfoWin.ButtonText(2, txt("Local Mode"))
											objInfoWin.ButtonText(3, txt("Retry"))
										Case eErrorSelection.eNone
									End Select

									' The wait cursor is hidden while the dialog is up and
									' restored afterwards, so the operator can use the buttons.
									If Not objBaseForm Is Nothing Then
										If objBaseForm.CursorState = frmBase.eCursorState.eWait Then
											bAlreadyDisplayedWait = True
											objBaseForm.SafeShowWaitCursor(False)
										End If
									End If

									' Left alone for 30 seconds, this dialog closes on button 1
									' and abandons the open, unlike the login-refusal dialog,
									' which retries.
									objInfoWin.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton1)
									Dim objResult As frmPopupBase.eButtonSelected
									If bUnattended Then
										szErrorMessage = objInfoWin.Prompt
										objResult = frmPopupBase.eButtonSelected.eButton1
									Else
										objInfoWin.ShowDialog(objBaseForm)
										objResult = objInfoWin.ButtonSelected
									End If
									If Not objBaseForm Is Nothing Then
										If bAlreadyDisplayedWait = True Then objBaseForm.SafeShowWaitCursor(True)
									End If
									objInfoWin.Dispose()
									objInfoWin = Nothing
									cLog.Log(szAppPath, eLogType.Err, "GetTrack User Selects Button: " & objResult, SeverityLevel.Err)
									If objResult = frmPopupBase.eButtonSelected.eButton1 Then
										bContinue = False
										Disconnect()
										cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing5")
										objReturn.m_objTrans = Nothing
										objReturn.m_szErrorMessage = szErrorMessage
										Return objReturn
									Else
										' Each selection acts on its button, and the loop then
										' retries unless a branch returns or clears bContinue.
										' eNone simply retries.
										Select Case eErrorSelection
											Case eErrorSelection.eNone
											Case eErrorSelection.eShowRemoteLogoff
												'WE HAVE ALREADY CHECKED THAT THE CLERK SECURITY FOR THIS CLERK ALOWS THE OVERRIDE, SO CALL A JOBLOGREQUEST TO LOG OFF CLERK
												Dim objJobResult As cRemoteLogoffClerkResult
												' The remote logoff is requested for the locking
												' terminal and this offset. An error is shown, or
												' stored when unattended, only when the job did not
												' run and returned text; the open is retried either
												' way.
												objJobResult = RemoteLogoffClerk(gblOptions.szAppPath, result.LockedOnEcr, lOffset, objThisEcr)
												If objJobResult.m_bJobRan = False AndAlso objJobResult.m_szError.Length > 0 Then
													If Not bUnattended Then
														SafeShowMsgBox("Remote Clerk Error", objJobResult.m_szError, 30, objBaseForm, bUnattended)
													Else
														szErrorMessage = objJobResult.m_szError
													End If
												End If

											' A clerk without the release right can be overridden
											' as in the local loop. Still lacking it, the call
											' fails with "Transaction EFT Locked". A failed abort
											' returns its error text, and a released lock loops
											' back to reopen.
											Case eErrorSelection.eShowUnLockEFT
												If bEftBillRelease = False Then
													objSec = ClerkSecurityOverride(objBaseForm, "You Are Not Permitted To EFT Unlock", 0, 30, objThisEcr, bUnattended)
													If Not objSec Is Nothing Then bEftBillRelease = objSec.m_bAllowEftBillRelease
												End If
												If bEftBillRelease = True Then
													If Not objBillLodge Is Nothing Then
														If Not objBillLodge Is Nothing Then
															Dim objStartResult As cBillLodgeProcess.cStartResult
															objStartResult = objBillLodge.AbortEFT(result.szFileName)
															If objStartResult.m_bResult = True Then
																Call EditEFTLock(result.szFileName, 0, objClerk, objThisEcr, Nothing, iSessionNo, bUnattended, szAppPath)
																bRemovedSubTotalFromBill = True
															Else
																If Not bUnattended Then
																	SafeShowMsgBox(txt("Error"), objStartResult.m_szErrorText, 20, objBaseForm, bUnattended)
																Else
																	szErrorMessage = objStartResult.m_szErrorText
																End If
																bContinue = False
																Disconnect()
																cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing6")
																objReturn.m_objTrans = Nothing
																objReturn.m_szErrorMessage = szErrorMessage
																Return objReturn
															End If
														Else
															Call EditEFTLock(result.szFileName, 0, objClerk, objThisEcr, Nothing, iSessionNo, bUnattended, szAppPath)
															bRemovedSubTotalFromBill = True
														End If
													Else
														Call EditEFTLock(result.szFileName, 0, objClerk, objThisEcr, Nothing, iSessionNo, bUnattended, szAppPath)
														bRemovedSubTotalFromBill = True
													End If
												Else
													bContinue = False
													Disconnect()
													cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing7")
													objReturn.m_objTrans = Nothing
													objReturn.m_szErrorMessage = "Transaction EFT Locked"
													Return objReturn
												End If
											Case eErrorSelection.eShowLocalMode
												bContinue = False
												If bCreate = True Then
													objReturn.m_objTrans = New cTransaction(eType, lOffset, objClerk.ClerkID, objThisEcr.EcrNo, bTraining, objThisEcr.EcrLocation, objClerk.EngineerClerk, 0)
													objReturn.m_objTrans.LocalMode = True
													cJournalFile.AddJournalEntry(gblOptions.szAppPath, "<<LOCAL MODE ENABLED>>", cTransaction.eManualJournalTypes.ektjManual, objThisEcr, objClerk, objReturn.m_objTrans, True, 0, 0, Nothing, iSessionNo, 0)
												Else
													Disconnect()
													cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing8")
													objReturn.m_objTrans = Nothing
													objReturn.m_szErrorMessage = "Cannot Create Local Mode Transaction"
													szErrorMessage = objReturn.m_szErrorMessage
													Return objReturn
												End If
											' Button 2 builds a local-mode transaction when
											' creation is allowed and ends the loop; button 3
											' retries. Any other non-cancel button leaves
											' bContinue True and also retries.
											Case eErrorSelection.eShowLocalModeAndRetry
												Select Case objResult
													Case frmPopupBase.eButtonSelected.eButton2
														bContinue = False
														If bCreate = True Then
															objReturn.m_objTrans = New cTransaction(eType, lOffset, objClerk.ClerkID, objThisEcr.EcrNo, bTraining, objThisEcr.EcrLocation, objClerk.EngineerClerk, 0)
															objReturn.m_objTrans.LocalMode = True
															cJournalFile.AddJournalEntry(gblOptions.szAppPath, "<<LOCAL MODE ENABLED>>", cTransaction.eManualJournalTypes.ektjManual, objThisEcr, objClerk, objReturn.m_objTrans, True, 0, 0, Nothing, iSessionNo, 0)
														Else
															Disconnect()
															cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing9")
															objReturn.m_objTrans = Nothing
															objReturn.m_szErrorMessage = "Cannot Create Local Mode Transaction"
															szErrorMessage = objReturn.m_szErrorMessage
															Return objReturn
														End If
													Case frmPopupBase.eButtonSelected.eButton3
														bContinue = True
												End Select
										End Select
									End If
								' On the track master, a missing record is a hard failure
								' returning "Transaction Not Found", whereas the local loop just
								' falls through.
								Case eNumTrackResultReturnCodes.kTrackRecordNotFound
									Disconnect()
									cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing10")
									objReturn.m_objTrans = Nothing
									objReturn.m_szErrorMessage = "Transaction Not Found"
									szErrorMessage = objReturn.m_szErrorMessage
									Return objReturn
								' The loop is ended here; this branch leaves either by returning
								' or through Exit While after the chosen record is reopened.
								Case eNumTrackResultReturnCodes.kMultiEntries
									Disconnect()
									cLog.Log(szAppPath, eLogType.Err, "GetTrack Return: " & result.eReturn & " Error: " & result.szError, SeverityLevel.Err)
									bContinue = False
									Dim objCol As New Collection
									Dim objFilesInStr() As String = Split(result.szFileName, vbLf)
									' Parsing starts at index 2, so the first two line-feed
									' separated parts are never decoded as records. For example,
									' parts h1, h2, R1 and R2 yield only R1 and R2.
									For lLoop As Integer = 2 To objFilesInStr.Length - 1
										If objFilesInStr(lLoop) <> String.Empty Then
											Dim objM As New cTrackMasterRec
											objM.DecodeString(objFilesInStr(lLoop))
											objCol.Add(objM)
										End If
									Next
									Dim objFrm As New frmTrackSelect(objCol)

									If Not objBaseForm Is Nothing Then
										If objBaseForm.CursorState = frmBase.eCursorState.eWait Then
											bAlreadyDisplayedWait = True
											objBaseForm.SafeShowWaitCursor(False)
										End If
									End If

									' Unattended runs skip the list. Unlike the local branch,
									' objErrorTrack is not cleared before the list, so it keeps
									' any record picked earlier in this call.
									If Not bUnattended Then
										objFrm.ShowDialog(objBaseForm)
										If objFrm.DialogResult = DialogResult.OK Then
											If Not IsNothing(objFrm.SelectedItem) Then
												objErrorTrack = CType(objFrm.SelectedItem, EposDatabase.cTrackMasterRec)
											End If
										End If
									End If

									If Not objBaseForm Is Nothing Then
										If bAlreadyDisplayedWait = True Then objBaseForm.SafeShowWaitCursor(True)
									End If

									objFrm.Dispose()
									objFrm = Nothing

									' Nothing chosen fails with "Cannt Get MultiEntry Track". A
									' choice connects once, then reconnects at the top of each
									' pass of the inner loop before reopening that record by its
									' own location, type, offset and bill number.
									If Not objErrorTrack Is Nothing Then
										Call ConnectToTrackMasterWithJournal(objCustomJournal, True, True, bAllowedToSelectLocalMode, objBaseForm, objClerk, objThisEcr, bUnattended, szAppPath)
										If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
											Dim bContinueMultiEntry As Boolean = True
											While bContinueMultiEntry
												Call ConnectToTrackMasterWithJournal(objCustomJournal, True, True, bAllowedToSelectLocalMode, objBaseForm, objClerk, objThisEcr, bUnattended, szAppPath)
												If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then

													' bIgnoreClerkNextPickup is sent as False for a
													' chosen record, whatever the caller passed.
													result = m_eTrackMasterResult.TcpTrackMaster.OpenTrack(objErrorTrack.m_lLocation, objClerk, objErrorTrack.m_Type, objErrorTrack.m_Offset, objErrorTrack.m_lBillNo, bAutoAssignBillNo, bGetSuspendedSale, bTraining, bFloatInLocationOnly, bCreate, szSeatKey, szTrackDesc, lClerkLockedToTab, False, objPreviousTransaction, lMaxBillNo)
												Else
													result = Nothing
													result.eReturn = eNumTrackResultReturnCodes.kTrackAlreadyOpenLocal
												End If
												eErrorSelection = eErrorSelection.eNone
												cLog.Log(szAppPath, eLogType.Err, "GetTrack MultiEntrys Return: " & result.eReturn & " Error: " & result.szError, SeverityLevel.Err)
												' This mirrors the outer handling with differences.
												' A payment-device lock offers no release when the
												' ECR has a BillManagerEFTMediaNo above 0. Remote
												' logoff errors are ignored when unattended. A plain
												' error offers no local mode.
												Select Case result.eReturn
													Case eNumTrackResultReturnCodes.kTrackLoginNotAllowed
														Disconnect()
														szErrorMessage = txt("Error: #1", result.szError)
														Dim objInfoWin = New frmMsgBox(txt("Cannot Open #1", TrackDesc(eType)), String.Empty)
														objInfoWin.Prompt = szErrorMessage
														objInfoWin.ButtonText(1, "Cancel")
														objInfoWin.ButtonText(2, "Retry")
														objInfoWin.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
														Dim objResult As frmPopupBase.eButtonSelected
														If bUnattended Then
															objResult = frmPopupBase.eButtonSelected.eButton1
														Else
															objInfoWin.ShowDialog(objBaseForm)
															objResult = objInfoWin.ButtonSelected
														End If
														objInfoWin.Dispose()
														objInfoWin = Nothing
														If objResult = frmPopupBase.eButtonSelected.eButton1 Then
															bContinue = False
															cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing11")
															objReturn.m_objTrans = Nothing
															objReturn.m_szErrorMessage = szErrorMessage
															Return objReturn
														Else
															bContinueMultiEntry = True
														End If
													Case eNumTrackResultReturnCodes.kTrackAlreadyOpenLocal
														Disconnect()
														Dim objInfoWin = New frmMsgBox(txt("Cannot Open #1", TrackDesc(eType)), String.Empty)
														If result.EFTLockedOnECR > 0 Then
															If objThisEcr.BillManagerEFTMediaNo > 0 Then
																objInfoWin.Prompt = txt("Track Locked On PED")
																eErrorSelection = eErrorSelection.eNone
															Else
																objInfoWin.Prompt = result.TrackDescription & " is locked by a PDQ payment device." & vbNewLine & "To continue, please cancel or complete the transaction on the payment device"
																eErrorSelection = eErrorSelection.eShowUnLockEFT
															End If
														ElseIf result.LockedOnEcr > 0 Then
															If result.LockedToClerk > 0 Then
																Dim objClerkList = New cClerk
																Dim objClerkRec As cClerkRec
																Dim szClerk = txt("Clerk: #1", result.LockedToClerk)
																objClerkRec = objClerkList.FindCache(result.LockedToClerk)
																If Not objClerkRec Is Nothing Then
																	szClerk = objClerkRec.ClerkNumberAndName
																End If
																objInfoWin.Prompt = TrackDesc(eType) & txt(" In Use By #1", szClerk)
															Else
																Dim szTerm As String
																Dim objTerminal As cECRRec
																szTerm = txt("Terminal #1", result.LockedOnEcr)
																objTerminal = cIRCFile.FindTerminal(result.LockedOnEcr, objThisEcr)
																If Not objTerminal Is Nothing Then
																	szTerm = objTerminal.FormattedDescription
																End If
																objInfoWin.Prompt = TrackDesc(eType) & txt(" In Use On ") & szTerm
																If cGlobalFlags.GetOption(eFlagOptions.kTrackMasterUsePrimaryMastersCache) = False Then
																	If eType = cTransaction.eTrackType.ekSale Then
																		If Not objTerminal Is Nothing Then
																			eErrorSelection = eErrorSelection.eShowRemoteLogoff
																		Else
																			eErrorSelection = eErrorSelection.eNone
																		End If
																	End If
																Else
																	eErrorSelection = eErrorSelection.eNone
																End If
															End If
														Else
															If result.TrackLockedToClerk > 0 Then
																Dim objClerkList = New cClerk
																Dim objClerkRec As cClerkRec
																Dim szClerk = txt("Clerk: #1", result.TrackLockedToClerk)
																objClerkRec = objClerkList.FindCache(result.TrackLockedToClerk)
																If Not objClerkRec Is Nothing Then
																	szClerk = objClerkRec.ClerkNumberAndName
																End If
																objInfoWin.Prompt = TrackDesc(eType) & txt(" Locked To ") & szClerk
															Else
																objInfoWin.Prompt = txt("Error: #1", result.szError)
															End If
														End If
														objInfoWin.initOK()
														Select Case eErrorSelection
															Case eErrorSelection.eShowRemoteLogoff
																objInfoWin.ButtonText(2, txt("Remote Logoff"))
															Case eErrorSelection.eShowUnLockEFT
																objInfoWin.ButtonText(2, txt("Release Lock"), objThisEcr.BilManagerEFTBillReleaseTimeout)
															Case eErrorSelection.eNone
														End Select

														If Not objBaseForm Is Nothing Then
															If objBaseForm.CursorState = frmBase.eCursorState.eWait Then
																bAlreadyDisplayedWait = True
																objBaseForm.SafeShowWaitCursor(False)
															End If
														End If

														Dim objResult As frmPopupBase.eButtonSelected
														If bUnattended Then
															szErrorMessage = objInfoWin.Prompt
															objResult = frmPopupBase.eButtonSelected.eButton1
														Else
															objInfoWin.ShowDialog(objBaseForm)
															objResult = objInfoWin.ButtonSelected
														End If

														If Not objBaseForm Is Nothing Then
															If bAlreadyDisplayedWait = True Then objBaseForm.SafeShowWaitCursor(True)
														End If

														objInfoWin.Dispose()
														objInfoWin = Nothing
														If objResult = frmPopupBase.eButtonSelected.eButton1 Then
															Disconnect()
															cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing12")
															objReturn.m_objTrans = Nothing
															objReturn.m_szErrorMessage = szErrorMessage
															Return objReturn
														Else
															Select Case eErrorSelection
																Case eErrorSelection.eNone
																Case eErrorSelection.eShowRemoteLogoff
																	'WE HAVE ALREADY CHECKED THAT THE CLERK SECURITY FOR THIS CLERK ALOWS THE OVERRIDE, SO CALL A JOBLOGREQUEST TO LOG OFF CLERK
																	Dim objJobResult As cRemoteLogoffClerkResult
																	objJobResult = RemoteLogoffClerk(gblOptions.szAppPath, result.LockedOnEcr, lOffset, objThisEcr)
																	If objJobResult.m_bJobRan = False AndAlso objJobResult.m_szError.Length > 0 Then
																		If Not bUnattended Then
																			SafeShowMsgBox("Remote Clerk Error", objJobResult.m_szError, 30, objBaseForm, bUnattended)
																		End If
																	End If
																Case eErrorSelection.eShowUnLockEFT
																	If bEftBillRelease = False Then
																		objSec = ClerkSecurityOverride(objBaseForm, "You Are Not Permitted To EFT Unlock", 0, 30, objThisEcr, bUnattended)
																		If Not objSec Is Nothing Then bEftBillRelease = objSec.m_bAllowEftBillRelease
																	End If
																	' Still lacking the right after any override ends
																	' the call with "Transaction EFT Locked".
																	If bEftBillRelease = False Then
																		Disconnect()
																		cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing7")
																		objReturn.m_objTrans = Nothing
																		objReturn.m_szErrorMessage = "Transaction EFT Locked"
																		Return objReturn
																	End If
																	If Not objBillLodge Is Nothing Then
																		Dim objStartResult As cBillLodgeProcess.cStartResult
																		objStartResult = objBillLodge.AbortEFT(result.szFileName)
																		If objStartResult.m_bResult = True Then
																			Call EditEFTLock(result.szFileName, 0, objClerk, objThisEcr, Nothing, iSessionNo, bUnattended, szAppPath)
																			bRemovedSubTotalFromBill = True
																		Else
																			If Not bUnattended Then
																				SafeShowMsgBox(txt("Error"), objStartResult.m_szErrorText, 20, objBaseForm, bUnattended)
																			Else
																				szErrorMessage = objStartResult.m_szErrorText
																			End If
																			bContinue = False
																			Disconnect()
																			cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing13")
																			objReturn.m_objTrans = Nothing
																			objReturn.m_szErrorMessage = szErrorMessage
																			Return objReturn
																		End If
																	Else
																		Call EditEFTLock(result.szFileName, 0, objClerk, objThisEcr, Nothing, iSessionNo, bUnattended, szAppPath)
																		bRemovedSubTotalFromBill = True
																	End If
																Case eErrorSelection.eShowLocalMode
																	bContinueMultiEntry = False
																	If bCreate = True Then
																		objReturn.m_objTrans = New cTransaction(eType, lOffset, objClerk.ClerkID, objThisEcr.EcrNo, bTraining, objThisEcr.EcrLocation, objClerk.EngineerClerk, 0)
																		objReturn.m_objTrans.LocalMode = True
																		cJournalFile.AddJournalEntry(gblOptions.szAppPath, "<<LOCAL MODE ENABLED>>", cTransaction.eManualJournalTypes.ektjManual, objThisEcr, objClerk, objReturn.m_objTrans, True, 0, 0, Nothing, iSessionNo, 0)
																	Else
																		Disconnect()
																		cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing14")
																		objReturn.m_objTrans = Nothing
																		objReturn.m_szErrorMessage = "Cannot Create Local Track"
																		Return objReturn
																	End If
															End Select
														End If
													Case eNumTrackResultReturnCodes.kTrackRecordNotFound
														Disconnect()
														cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing15")
														objReturn.m_objTrans = Nothing
														objReturn.m_szErrorMessage = "Transaction Not Found"
														szErrorMessage = objReturn.m_szErrorMessage
														Return objReturn
													Case eNumTrackResultReturnCodes.kTrackFound
														bContinueMultiEntry = False
														objReturn.m_objTrans = result.objTrans
														If Not objReturn.m_objTrans Is Nothing Then
															If bRemovedSubTotalFromBill Then
																If objReturn.m_objTrans.DoneSubTotal Then
																	'BACK TO ORDER
																	If eCurrentMode = EngineEnums.eMode.eSalesMode Then
																		Dim objCurrency = CType(objGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings), cGlobalSettings.cCurrencySettings)
																		objReturn.m_objTrans.RemoveSubTotalLines(gblOptions.szAppPath, eLogType.Manual, objCustomJournal, objCurrency.CurrencySymbolFormatted, Nothing, objClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
																	End If
																End If
																objReturn.m_objTrans.AddJournalEntry("Eft Bill Lodge Abort", cTransaction.eManualJournalTypes.ektjEFTBillLodgeAbort, objThisEcr, objClerk, 0, 0)
															End If
														End If

														bHasASuspendedSale = result.bHasASuspendedSale
														If Not objCustomJournal Is Nothing Then
															objCustomJournal.Mode = CustomControl.CustomJournal.eJournalMode.eSale
														End If

													' Any other code ends the inner loop without a
													' transaction, which leads to "Failed To Get Track".
													Case Else
														bContinueMultiEntry = False
												End Select
											End While
											' This Exit While leaves the outer track master loop,
											' because the inner loop has already ended.
											If Not objReturn.m_objTrans Is Nothing Then Exit While

											Disconnect()
											cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing16")
											objReturn.m_objTrans = Nothing
											objReturn.m_szErrorMessage = "Failed To Get Track"
											Return objReturn
										Else
											Disconnect()
											cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing17")
											objReturn.m_objTrans = Nothing
											objReturn.m_szErrorMessage = "Failed To Get Track"
											Return objReturn
										End If
									Else
										Disconnect()
										cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing18")
										objReturn.m_objTrans = Nothing
										objReturn.m_szErrorMessage = "Cannt Get MultiEntry Track"
										szErrorMessage = objReturn.m_szErrorMessage
										Return objReturn
									End If
								' Subtotal lines are removed only if an EFT lock was released
								' earlier in this call, the bill had been subtotalled, and the
								' engine is in sales mode. The abort journal entry is written
								' whenever a lock was released.
								Case eNumTrackResultReturnCodes.kTrackFound
									bContinue = False
									objReturn.m_objTrans = result.objTrans
									If Not objReturn.m_objTrans Is Nothing Then
										If bRemovedSubTotalFromBill Then
											If objReturn.m_objTrans.DoneSubTotal Then
												'BACK TO ORDER
												If eCurrentMode = EngineEnums.eMode.eSalesMode Then
													Dim objCurrency = CType(objGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings), cGlobalSettings.cCurrencySettings)
													objReturn.m_objTrans.RemoveSubTotalLines(gblOptions.szAppPath, eLogType.Manual, objCustomJournal, objCurrency.CurrencySymbolFormatted, Nothing, objClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
												End If
											End If
											objReturn.m_objTrans.AddJournalEntry("Eft Bill Lodge Abort", cTransaction.eManualJournalTypes.ektjEFTBillLodgeAbort, objThisEcr, objClerk, 0, 0)
										End If
									End If

									bHasASuspendedSale = result.bHasASuspendedSale
									If Not objCustomJournal Is Nothing Then
										objCustomJournal.Mode = CustomControl.CustomJournal.eJournalMode.eSale
									End If
							End Select
						End While
						' A transaction ends the track master stage. kTrackFound with no
						' transaction ends the loop and falls to "Failed To Get Track".
						If Not objReturn.m_objTrans Is Nothing Then Exit Select

						Disconnect()
						cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing19")
						objReturn.m_objTrans = Nothing
						objReturn.m_szErrorMessage = "Failed To Get Track"
						Return objReturn
					' Local mode chosen in the connection dialog gives a new local transaction
					' only when creation is allowed, marked by a "<<LOCAL MODE ENABLED>>" journal
					' entry.
					Case eTrackMasterResponse.eLocalMode
						cLog.Log(szAppPath, eLogType.TrackAdd, "GetTrack Local Mode Selected bCreate = " & bCreate)
						If bCreate = True Then
							objReturn.m_objTrans = New cTransaction(eType, lOffset, objClerk.ClerkID, objThisEcr.EcrNo, bTraining, objThisEcr.EcrLocation, objClerk.EngineerClerk, 0)
							objReturn.m_objTrans.LocalMode = True
							cJournalFile.AddJournalEntry(gblOptions.szAppPath, "<<LOCAL MODE ENABLED>>", cTransaction.eManualJournalTypes.ektjManual, objThisEcr, objClerk, objReturn.m_objTrans, True, 0, 0, Nothing, iSessionNo, 0)
						Else
							Disconnect()
							cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing20")
							objReturn.m_objTrans = Nothing
							objReturn.m_szErrorMessage = "Cannot Create Local Mode Track"
							szErrorMessage = objReturn.m_szErrorMessage
							Return objReturn
						End If
				End Select
			End If
		Else
			' A transaction found without the track master, including one just built for an
			' engineer, is marked in the journal file as an engineer or local track, but only when
			' the float system is on.
			If bFloatSystemEnabled = True Then
				If objReturn.m_objTrans.EngineerTrack = True Then
					cJournalFile.AddJournalEntry(gblOptions.szAppPath, "<<GOT ENGINEER TRACK>>", cTransaction.eManualJournalTypes.ektjManual, objThisEcr, objClerk, objReturn.m_objTrans, True, 0, 0, Nothing, iSessionNo, 0)
				Else
					cJournalFile.AddJournalEntry(gblOptions.szAppPath, "<<GOT LOCAL TRACK>>", cTransaction.eManualJournalTypes.ektjManual, objThisEcr, objClerk, objReturn.m_objTrans, True, 0, 0, Nothing, iSessionNo, 0)
				End If
			End If
		End If

		' Shows the suspended-sale flag from the open result that supplied the transaction, and
		' clears the pane otherwise.
		If Not objStatusBartop Is Nothing Then
			If bHasASuspendedSale = True Then
				objStatusBartop.SetAltPaneText(CustomControl.StatusBarControl.eStatusTypes.eCurrentOperator, "Sale Suspended")
			Else
				objStatusBartop.SetAltPaneText(CustomControl.StatusBarControl.eStatusTypes.eCurrentOperator, String.Empty)
			End If
		End If

		If Not objCustomJournal Is Nothing Then
			'18 FEB 2015 - ALWAYS FILL JOURNAL IF REQUIRED, NOT JUST IF PLU ITEMS ARE PRESENT
			If Not objReturn.m_objTrans Is Nothing Then
				' A refill is forced when bFillJournal is set; otherwise the journal is filled
				' only when PluCount(False, True) is non-zero.
				If bFillJournal = True Then
					objReturn.m_objTrans.FillJournal(objCustomJournal, True, objThisEcr, , , objRearForm)
				Else
					If Not (objReturn.m_objTrans.PluCount(False, True) = 0) Then
						objReturn.m_objTrans.FillJournal(objCustomJournal, True, objThisEcr, , , objRearForm)
					End If
				End If
				' Only a forced fill sets the mode text: the wastage text for wastage
				' transactions, otherwise the refund text.
				If bFillJournal = True Then
					If Not objReturn.m_objTrans Is Nothing Then
						If objReturn.m_objTrans.WastageFlags.IsWastage Then
							objCustomJournal.ModeText = objReturn.m_objTrans.WastageFlags.JournalText
						Else
							objCustomJournal.ModeText = objReturn.m_objTrans.RefundFlags.JournalText
						End If
					Else
						objCustomJournal.ModeText = String.Empty
					End If
				End If
				' The journal is tagged with the transaction's bill, offset and type whenever a
				' transaction came back, whether or not it was refilled.
				objCustomJournal.BillNo = objReturn.m_objTrans.BillNo
				objCustomJournal.TransactionOffsetNo = objReturn.m_objTrans.Offset
				objCustomJournal.TransactionType = objReturn.m_objTrans.TrackType
			End If
		End If

		If Not objReturn.m_objTrans Is Nothing Then
			Dim objInitRes As cInitPriceLevelResult
			' The price level is set up with the caller's clerk, not the clone whose ID may carry
			' the sale offset. Its seat area record is returned to the caller.
			objInitRes = InitPriceLevel(objCustomJournal, objStatusBarBottom, objReturn.m_objTrans, objRearForm, objCurrentClerk, objThisEcr, objRearDisplay, objCCTVDevice, objSalesBroadcast)
			objReturn.m_objSeatAreaRec = objInitRes.m_objSeatAreaRec
			' Flags the transaction to write a pickup marker.
			objReturn.m_objTrans.WritePickUpMarker = True
		End If

		If Not objReturn.m_objTrans Is Nothing Then
			cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return " & objReturn.m_objTrans.TrackDescription & " GUID: " & objReturn.m_objTrans.TransactionGUID & " CreatedOnMasterTerminal: " & objReturn.m_objTrans.CreatedOnMasterTerminal & " Total: " & objReturn.m_objTrans.TotalToPay)
		Else
			cLog.Log(szAppPath, eLogType.TrackAdd, "Out GetTrack Type: " & eType & " Offset: " & lOffset & " Create: " & bCreate & " Unattended: " & bUnattended & " Return Nothing From GetTrack")
		End If


		Return objReturn
	End Function

End Class
