' Stores, reads and lists tracks (held transactions for tables, tabs and suspended sales), either
' on the tracking master terminal over TCP or locally as a serialized .Bin file under TRACKS plus
' a row in the TrackingMaster table. StoreToNextTableOrTab stamps the transaction and writes its
' pending sales, then either sends it to the master or takes a local sequence number and calls
' StoreLocal. UpdateTrackInfo pushes a changed track to the master, or rewrites the local file
' when the track is local. Every master exchange reads m_eTrackMasterResult, which the
' ConnectToTrackMaster calls fill in first. The list functions turn TrackingMaster rows into
' cTrackMasterRec collections, and ResetWastage sends a packed wastage string to one terminal.
Imports HWControls
Imports BioMetricsV2
Imports CustomControl
Imports EposComms
Imports System.Windows.Forms
Imports EposDatabase
Imports EposWebComms


Partial Public Class cTracking

	''' <summary>
	''' Moves the transaction to eNewTrackType and returns a result whose m_lLongValue carries the
	''' new number. When the ECR requires a location master for that type and the track is not
	''' local, the track goes to the master. Otherwise it gets a local sequence number and is saved
	''' through StoreLocal.
	''' </summary>
	Public Function StoreToNextTableOrTab( _
	 ByRef objJournal As CustomJournal, _
	 ByRef objTrans As EposDatabase.cTransaction, _
	 ByVal bAddTrackStoreMarker As Boolean, _
	 ByVal bHoldClerkToTable As Boolean, _
	 ByVal bShowCantConnectError As Boolean, _
	 ByVal bResetTrackNumber As Boolean, _
	 ByVal eNewTrackType As cTransaction.eTrackType, _
	 ByVal ObjBaseForm As System.Windows.Forms.Form, _
	 ByRef objCurrentClerk As cClerkRec, _
	 ByRef objRearForm As frmRearScreen, _
	 ByRef objPosError As cPosError, _
	 ByVal objThisEcr As cECRRec, _
	 ByVal objSalesBroadcast As cSalesBroadcast, _
	 ByVal objCCTVDevice As cCCTVDevice, _
	 ByVal iSessionNo As Integer, _
	 ByVal bUnattended As Boolean, _
	 ByVal szAppPath As String) As cStoreTrackResult


		Dim objCurrentClerkSecurity As cClerkSecurityRec = Nothing

		' The result starts as eError with an empty message. Only a master eOK reply or a
		' successful StoreLocal turns it into eOK, so callers must test m_eStatus.
		Dim objStoreTrackResult As New cStoreTrackResult
		objStoreTrackResult.m_szError = String.Empty
		objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError

		' Returns before any field of a transaction is touched.
		If objTrans Is Nothing Then
			objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
			objStoreTrackResult.m_szError = "No Transaction To Store"
			Return objStoreTrackResult
		End If

		If Not objCurrentClerk Is Nothing Then
			objCurrentClerkSecurity = (New cClerkSecurity).FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
		End If

		Dim bAllowedToEnterLocalMode As Boolean

		' Only a security record with a level above 0 replaces the default. With no clerk, no
		' cached record or level 0, the flag stays False.
		If (Not objCurrentClerkSecurity Is Nothing) AndAlso (objCurrentClerkSecurity.m_lSecurityLevel > 0) Then
			bAllowedToEnterLocalMode = objCurrentClerkSecurity.m_bAllowedToSelectLocalMode
		End If

		Dim lClerkID As Long = 0
		Dim bTraining As Boolean = IsTraining(objCurrentClerk)

		Dim cCurrencySettings As cGlobalSettings.cCurrencySettings
		cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings)

		' A cash sale takes its training state from the clerk. Any other track type keeps the
		' training flag saved on the transaction, so a table opened in training stays in training
		' whoever stores it.
		If objTrans.TrackType <> cTransaction.eTrackType.eCashSale Then
			bTraining = objTrans.TrainingTrack
		End If

		If Not objCurrentClerk Is Nothing Then
			lClerkID = objCurrentClerk.ClerkID
		End If

		Dim bLeaveOpen As Boolean = False

		' bLeaveOpen is set only for a waiter track with its option off, or a fast track with its
		' option off. Its only effect is whether ClerkForNextPickup may keep the clerk.
		If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eWaiterTrack AndAlso cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLeaveBillOpenOnTableWhenStored) = False Then
			bLeaveOpen = True
		End If

		If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eFastTrack AndAlso cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLeaveBillOpenOnTabWhenStored) = False Then
			bLeaveOpen = True
		End If

		' These stamps are made before serialization, so both the master copy and the local file
		' carry them. lClerkID is 0 when there is no clerk.
		objTrans.LastStoredTime = Now
		objTrans.LastEcrStored = objThisEcr.EcrNo
		objTrans.LastStoredClerk = lClerkID

		' ClerkForNextPickup holds the clerk only when bLeaveOpen and bHoldClerkToTable are both
		' true; every other combination clears it to 0.
		If bLeaveOpen Then

			If bHoldClerkToTable = True Then
				objTrans.ClerkForNextPickup = lClerkID
			Else
				objTrans.ClerkForNextPickup = 0
			End If
		Else
			objTrans.ClerkForNextPickup = 0
		End If

		If bAddTrackStoreMarker Then
			objTrans.AddTrackStoreMarker(objJournal, cCurrencySettings.CurrencySymbol, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm)
		End If

		' Lines are marked stored before WritePendingSales, so the pending-sales write sees them
		' in their stored state.
		MarkLinesStored(szAppPath, objTrans, False)

		' Sales are written only when the journal has items. A transaction with zero items skips
		' this step and leaves m_objWriteSalesRes unset.
		If objTrans.JournalItems.Count > 0 Then
			objStoreTrackResult.m_objWriteSalesRes = objTrans.WritePendingSales(mainModule.gblOptions.szAppPath, objThisEcr, objThisEcr.BusinessDate, True, True, objThisEcr.SendSalesToTerminal, 0, objCurrentClerk, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eCreateNewPrimarySecondsColumns), False, objPosError, EposDatabase.cGlobalOptions.GetOption.LocationCode, iSessionNo, True, cLog.eLogType.eUnknown)

			' A later master or local store replaces this status. The sales error then stays
			' visible only through m_objWriteSalesRes, and in the local branch StoreLocal returns
			' a new result object.
			If objStoreTrackResult.m_objWriteSalesRes.AnyError Then
				objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
			End If
		End If

		objTrans.CurrentSeatNo = 0

		objTrans.Transaction.NeedSubAdjustmentRecalc = True

		Dim bNeedMaster As Boolean

		' bNeedMaster comes from the ECR flag that matches the target type. For any other
		' eNewTrackType it stays False, so the track is always stored locally.
		If Not objThisEcr Is Nothing Then
			Select Case eNewTrackType
				Case cTransaction.eTrackType.eWaiterTrack
					bNeedMaster = objThisEcr.GetFlag1(cECRRec.eFlags1.eNeedLocationMasterToEnterTableMode)
					cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLocationMasterTerminal)
				Case cTransaction.eTrackType.eFastTrack
					bNeedMaster = objThisEcr.GetFlag1(cECRRec.eFlags1.eNeedLocationMasterToEnterFSMode)
					cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRequireMasterTerminalToEnterFastService)
			End Select
		End If

		Dim bSending As Boolean = False

		' bSending is read before LocalMode can change. It is true for a track now held by the
		' master, or a local track that was created on a master. For example, LocalMode False
		' gives True, while LocalMode True with CreatedOnMasterTerminal 0 gives False.
		If objTrans.LocalMode Then
			If objTrans.CreatedOnMasterTerminal > 0 Then
				bSending = True
			End If
		Else
			bSending = True
		End If

		Dim bLocalMode As Boolean = objTrans.LocalMode

		' A transaction already in local mode never goes to the master, whatever the ECR flag
		' says.
		If bNeedMaster Then
			If bLocalMode Then
				bNeedMaster = False
			End If
		End If

		If bNeedMaster = True Then

			Dim objTrackStream As System.IO.MemoryStream = Nothing
			Dim szTempPath As String = String.Empty

			' Store To Master

			ConnectToTrackMasterWithJournal(objJournal, False, False, False, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

			' The connect call leaves TcpTrackMaster as Nothing when no master connection was
			' made.
			If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then

				objTrackStream = New System.IO.MemoryStream
				szTempPath = String.Empty

				' The copy sent to the master is serialized with no track status and LocalMode
				' False. The original mode still travels separately as bLocalMode.
				objTrans.TrackStatus = cTransaction.eTrackStatus.eNone
				objTrans.LocalMode = False

				' Serialize returns a positive count on success. On failure, szTempPath receives
				' the error detail appended to the message.
				If objTrans.Serialize(objTrackStream, szTempPath) > 0 Then

					Dim objWaiterResult As cTCPClient2.cStoreTrackResult

					objWaiterResult = m_eTrackMasterResult.TcpTrackMaster.MakeTrackNextTableOrTab(lClerkID, objThisEcr.EcrLocation, objTrans, objTrackStream, bTraining, bLocalMode, eNewTrackType)

					Select Case objWaiterResult.m_eErrorCode

						Case cTCPClient2.cStoreTrackResult.eNumErrorCodes.eOK

							' m_lLongValue takes whatever number the master reported in
							' m_lLongData.
							objStoreTrackResult.m_lLongValue = objWaiterResult.m_lLongData
							objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eOK
							objStoreTrackResult.m_szError = String.Empty

						Case cTCPClient2.cStoreTrackResult.eNumErrorCodes.eFailed

							objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
							objStoreTrackResult.m_szError = "Unable To Store Track To Master"

						Case Else

							objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
							objStoreTrackResult.m_szError = "Unknown Error"

					End Select

				Else
					objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
					objStoreTrackResult.m_szError = "Cannot Serialize Track " + szTempPath
				End If

				' The stream is closed whether the master call succeeded, failed or was never
				' made.
				EposDatabase.cUtilities.CloseMemoryStream(objTrackStream)

			Else
				objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
				objStoreTrackResult.m_szError = "Unable To Connect To Tracking Master"
			End If

			' After an error the master link is dropped. After success the local backup row for
			' this transaction is deleted, and a failed delete returns eError even though the
			' master already holds the track.
			If objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError Then
				Disconnect()
			Else
				Dim objTrackingMaster As New cTrackingMaster
				Dim eDeleteTrackResult As cTrackingMaster.cDeleteTrackResult

				eDeleteTrackResult = objTrackingMaster.DeleteTrack(objTrans, gblOptions.szAppPath, cTrackingMaster.eNumTrackingType.eBackup, "StoreNextTableOrTab")

				If eDeleteTrackResult.m_bOK = False Then
					objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
					objStoreTrackResult.m_szError = "Cannot Delete Local Track"
					Return objStoreTrackResult
				End If
			End If

			' Done
		Else
			Dim lSeqNo As Long
			' A result of 0 or less means no number was issued, and the transaction is left as it
			' was.
			lSeqNo = (New EposComms.cTCPSession(gblOptions.szAppPath, Nothing, False, False, objThisEcr)).NextTabTableSequenceNo(eNewTrackType)

			If lSeqNo > 0 Then
				' From here the transaction is a local track of the new type, numbered by lSeqNo,
				' with no master origin.
				objTrans.TrackType = eNewTrackType
				objTrans.Offset = lSeqNo
				objTrans.LocalMode = True
				objTrans.CreatedOnMasterTerminal = 0

				Dim iCourseStatus As Integer = 0
				Dim objCourseStatus As cPrintGroupRec

				' The course status saved in the TrackingMaster row is the print group number, or
				' 0 when there is none.
				objCourseStatus = objTrans.CourseStatusRec

				If Not (objCourseStatus Is Nothing) Then
					iCourseStatus = objCourseStatus.m_lPrintGroupNo
				Else
					iCourseStatus = 0
				End If

				' The result object is replaced by StoreLocal's, so this branch reports
				' StoreLocal's status and message.
				objStoreTrackResult = StoreLocal(objTrans, False, lClerkID, iCourseStatus, ObjBaseForm, False, objThisEcr, bUnattended)

				If objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eOK Then

					objStoreTrackResult.m_lLongValue = lSeqNo

					' When the track had been on the master, a store marker is journalled and the
					' master copy is removed by GUID. That way the track is not left both locally
					' and on the master. If no connection is made, the removal is skipped and the
					' eOK result stands.
					If bSending Then
						cJournalFile.AddJournalEntry(gblOptions.szAppPath, "<<STORE TRACK LOCAL>>", cTransaction.eManualJournalTypes.eStoreTrackMarker, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, objPosError, iSessionNo, 0)

						ConnectToTrackMasterWithJournal(objJournal, False, False, False, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

						If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
							m_eTrackMasterResult.TcpTrackMaster.RemoveTrackFromMaster(objTrans.TransactionGUID, False, bLocalMode, 0D, String.Empty, False, cTransaction.eTrackType.eNone, 0)
						End If
					End If

				End If
			Else
				objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
				objStoreTrackResult.m_szError = "Failed To Get Next Track Number (Local)"
			End If

		End If

		Return objStoreTrackResult

	End Function

	''' <summary>
	''' Writes the transaction to TRACKS\&lt;GUID&gt;.Bin, then inserts or updates its
	''' TrackingMaster row. The row is touched only after the file is written, so a failed file
	''' write leaves the table unchanged.
	''' </summary>
	Private Function StoreLocal( _
	 ByRef cTrans As cTransaction, _
	 ByVal bBillRelease As Boolean, _
	 ByVal lCurrentClerk As Long, _
	 ByVal iCourseStatus As Integer, _
	 ByVal objBaseForm As System.Windows.Forms.Form, _
	 ByVal bFailedToStore As Boolean, _
	 ByVal objThisEcr As cECRRec, _
   ByVal bUnattended As Boolean) As cStoreTrackResult

		Dim szTrackPath As String = mainModule.gblOptions.szAppPath + "TRACKS\" + cTrans.TransactionGUID + ".Bin"
		Dim szErrorPath As String = String.Empty

		Dim objStoreTrackResult As New cStoreTrackResult
		objStoreTrackResult.m_szError = String.Empty

		' Store
		cTrans.LocalMode = True
		cTrans.LastEcrStored = objThisEcr.EcrNo

		If cTrans.Serialize(szTrackPath, szErrorPath) <= 0 Then

			' The critical message box is shown only when a user is present. The eError result is
			' returned in both cases.
			If bUnattended = False Then
				SafeShowMsgBox("Critical Error", "Cannot Save Track To" + vbCrLf + szTrackPath + vbCrLf + "Track Will Be Lost If Terminal Rebooted" + vbCrLf + szErrorPath, vbCritical + vbYesNo, objBaseForm, bUnattended)
			End If

			objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
			objStoreTrackResult.m_szError = "Failed To Store Track Error: " + szErrorPath

		Else
			Dim objLocalTrack As New cTrackingMaster
			Dim objFindTrackResult As cTrackingMaster.cFindTrackResult

			' Lookup is by transaction GUID. A lookup error stops here with its message and no row
			' is written.
			objFindTrackResult = objLocalTrack.FindTrack(True, cTrans.TransactionGUID, False, False)

			If objFindTrackResult.m_bError = False Then
				If objFindTrackResult.m_bFound Then
					' An existing row is edited in place. A new row gets its identity fields (file
					' name, creation time, local and not backup, no seats) only this once, so
					' later stores never reset them.
					objLocalTrack.Edit()
				Else
					objLocalTrack.AddNew()
					objLocalTrack.SetFields("TrackFileName", cTrans.TransactionGUID)
					objLocalTrack.SetFields("TimeCreated", cTrans.TimeCreated)
					objLocalTrack.SetFields("LocalTrack", True)
					objLocalTrack.SetFields("IsBackup", False)
					objLocalTrack.SetFields("SeatsAssigned", String.Empty)
				End If

				' On bill release the row is recorded as a fast track numbered by the bill number
				' instead of the transaction's own type and offset.
				If bBillRelease = True Then
					objLocalTrack.SetFields("TrackType", cTransaction.eTrackType.eFastTrack)
					objLocalTrack.SetFields("Offset", cTrans.BillNo)
				Else
					objLocalTrack.SetFields("TrackType", cTrans.TrackType)
					objLocalTrack.SetFields("Offset", cTrans.Offset)
				End If

				objLocalTrack.SetFields("LockedToClerk", cTrans.LockedToClerk)
				objLocalTrack.SetFields("Location", objThisEcr.EcrLocation)
				objLocalTrack.SetFields("Covers", cTrans.Covers(True))
				objLocalTrack.SetFields("CourseStatus", iCourseStatus)
				objLocalTrack.SetFields("BillNo", cTrans.BillNo)
				objLocalTrack.SetFields("OnEcr", 0)
				objLocalTrack.SetFields("TimeLastStored", Now)
				objLocalTrack.SetFields("SaleSuspend", cTrans.SuspendedSale)
				objLocalTrack.SetFields("Training", cTrans.TrainingTrack)
				objLocalTrack.SetFields("Engineer", cTrans.EngineerTrack)
				objLocalTrack.SetFields("ClerkForNextPickup", cTrans.ClerkForNextPickup)
				objLocalTrack.SetFields("TimeBillPrinted", cTrans.BillPrintTime)
				objLocalTrack.SetFields("SubTotal", cTrans.TotalToPay(True))
				objLocalTrack.SetFields("ClerkLastUsed", lCurrentClerk)
				objLocalTrack.SetFields("ItemCount", cTrans.PluCount(True, True))
				objLocalTrack.SetFields("TrackDesc", cTrans.TrackName)
				objLocalTrack.SetFields("EFTLockedByECR", cTrans.EFTLockECR)
				objLocalTrack.SetFields("TotalJournalItems", cTrans.ItemsCount(True))
				objLocalTrack.SetFields("FailedToStore", bFailedToStore)
				objLocalTrack.SetFields("LastEcrStored", cTrans.LastEcrStored)
        objLocalTrack.SetFields("FirstClerkSoldItem", cTrans.FirstClerkSoldItem)
        objLocalTrack.SetFields("MediaTotal", cTrans.TotalTendered(True, False))

				If objLocalTrack.LongValue("OrderKPStatus") <> 2 Then
					' Only Update Order KP Status If This Terminal Finished The Order
					objLocalTrack.SetFields("OrderKPStatus", cTrans.OrderKPStatus)
				Else
					If cTrans.OrderKPStatus <> 0 Then
					End If
				End If

				' OrderPrintTime is written only for a real date. An unset DateTime (year 1) is
				' kept out of the row, which keeps its previous value.
				If cTrans.PrintOrderToKPDateTime.Year >= 1900 Then
					objLocalTrack.SetFields("OrderPrintTime", cTrans.PrintOrderToKPDateTime)
				End If

				' Only a successful Update gives eOK. Otherwise the database's last error text is
				' returned.
				If objLocalTrack.Update Then
					objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eOK
					objStoreTrackResult.m_szError = String.Empty
				Else
					objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
					objStoreTrackResult.m_szError = "Failed To Update TrackMaster Table Error: " + objLocalTrack.GetLastError.Description
				End If

			Else
				objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
				objStoreTrackResult.m_szError = objFindTrackResult.m_szError
			End If

			' The record set is closed after every lookup, found or not.
			objLocalTrack.Close()

		End If

		Return objStoreTrackResult

	End Function

	''' <summary>
	''' Reports whether the clerk has any suspended cash-sale track other than szCurrentTrackGUID.
	''' When the ECR requires it, the master is asked first.
	''' </summary>
	Public Function AnySalesSuspended(ByVal lClerkID As Long, ByVal szCurrentTrackGUID As String, ByVal bTraining As Boolean, ByRef objCurrentClerk As cClerkRec, objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean

		' Starts True. If the master is required but the connection result is not eSucess, the
		' function returns the master's answer when a link exists, and True otherwise.
		Dim bHaveSales As Boolean = True
		Dim bKeepSeparateTrainingTracks As Boolean = False

		Dim bNeedLocationMaster As Boolean = objThisEcr.GetFlag1(cECRRec.eFlags1.eNeedLocationMasterWhenGettingAnySuspendedSales)

		bKeepSeparateTrainingTracks = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eKeepSeparateTrainingTracks)

		Dim objCurrentClerkSecurity As cClerkSecurityRec = Nothing

		If Not objCurrentClerk Is Nothing Then
			objCurrentClerkSecurity = (New cClerkSecurity).FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
		End If

		' Defaults to True here, so a clerk without a security level above 0 may still fall back
		' to local mode while connecting.
		Dim bAllowedToEnterLocalMode As Boolean = True

		If (Not objCurrentClerkSecurity Is Nothing) AndAlso (objCurrentClerkSecurity.m_lSecurityLevel > 0) Then
			bAllowedToEnterLocalMode = objCurrentClerkSecurity.m_bAllowedToSelectLocalMode
		End If

		Dim bOK As Boolean = False

		If bNeedLocationMaster Then

			ConnectToTrackMaster(True, True, bAllowedToEnterLocalMode, Nothing, cLog.eLogType.eTracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

			If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
				' Check On Master
				bHaveSales = m_eTrackMasterResult.TcpTrackMaster.AnySuspendedTracks(objThisEcr.EcrLocation, lClerkID, szCurrentTrackGUID, bTraining, bKeepSeparateTrainingTracks)
			End If

			If m_eTrackMasterResult.Result = eTrackMasterResponse.eSucess Then
				bOK = True
			End If

		Else
			bOK = True
		End If

		' Once bOK is set, the database check replaces any answer from the master.
		If bOK Then
			bHaveSales = False

			' Check In Database
			Dim objTrackMaster As New cTrackingMaster

			' Searches cash-sale tracks for this location and clerk. With no matching rows,
			' bHaveSales stays False.
			If objTrackMaster.FindTrack(True, objThisEcr.EcrLocation, cTransaction.eTrackType.eCashSale, lClerkID, -1, False, True, bTraining, bKeepSeparateTrainingTracks, True).m_bFound Then
				' Every row found is compared; rows for the caller's own track are skipped.
				While Not objTrackMaster.EOF
					If objTrackMaster.StringValue("TrackFileName") = szCurrentTrackGUID Then

					Else
						bHaveSales = True
					End If
					objTrackMaster.MoveNext()
				End While
			End If

			objTrackMaster.Close()
		End If

		Return bHaveSales

	End Function

	''' <summary>
	''' Saves a changed track. Non-local tracks go to the master through a temporary file, and local
	''' tracks are rewritten under TRACKS. It returns False only when the master path fails. The
	''' caller must then store the track itself, because this function does not.
	''' </summary>
	Public Function UpdateTrackInfo( _
	 ByVal objJournal As CustomJournal, _
	 ByRef cTrans As cTransaction, _
	 ByRef objCurrentClerk As cClerkRec, _
	 ByVal bErrorWhenCantConnect As Boolean, _
	 ByVal bReleaseTrackLock As Boolean, _
	 ByVal objThisEcr As cECRRec, _
	 ByVal bUnattended As Boolean, _
	 ByVal szAppPath As String, _
	 ByVal szCallingFunc As String, _
	 ByVal eLogID As cLog.eLogType) As Boolean

		Dim bStoreLocal As Boolean = False
		Dim objFileStream As System.IO.FileStream = Nothing
		Dim szTrackFileName As String = String.Empty
		Dim objCurrentClerkSecurity As cClerkSecurityRec = Nothing
		Dim objClerkSecurity As New cClerkSecurity
		Dim bAllowedToEnterLocalMode As Boolean = True
		Dim lCurrentClerkID As Long = 0

		If cTrans Is Nothing Then
			Return False
		End If

		If Not objCurrentClerk Is Nothing Then
			lCurrentClerkID = objCurrentClerk.ClerkID
			objCurrentClerkSecurity = objClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
		End If

		If (Not objCurrentClerkSecurity Is Nothing) AndAlso (objCurrentClerkSecurity.m_lSecurityLevel > 0) Then
			bAllowedToEnterLocalMode = objCurrentClerkSecurity.m_bAllowedToSelectLocalMode
		End If

		cLog.Log(szAppPath, eLogID, "In UpdateTrackInfo Called From: " + szCallingFunc)

		If cTrans.LocalMode = False Then

			cLog.Log(szAppPath, eLogID, "In UpdateTrackInfo Not LocalMode")

			' The temporary copy lives under Temp and is deleted after the master attempt, whether
			' it succeeded or not.
			szTrackFileName = gblOptions.szAppPath + "Temp\" + cTrans.TransactionGUID + ".Bin"

			Dim szErrorPath As String

			If cTrans.Serialize(szTrackFileName, szErrorPath) > 0 Then

				' A new connection is made only when none is open. Otherwise the existing
				' m_eTrackMasterResult is used.
				If IsConnected = False Then

					' Reconnect
					ConnectToTrackMasterWithJournal(objJournal, bErrorWhenCantConnect, True, bAllowedToEnterLocalMode, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

				End If

				If m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
					bStoreLocal = True
				Else

					Dim bResult As Boolean

					objFileStream = EposDatabase.cUtilities.OpenFileStream(szTrackFileName)

					' If the file cannot be opened, bResult stays False and the track is flagged
					' for local storage.
					If Not objFileStream Is Nothing Then

						' The training flag comes from the clerk and is False when there is no
						' clerk.
						bResult = m_eTrackMasterResult.TcpTrackMaster.UpdateTrackInfo(lCurrentClerkID, objThisEcr.EcrLocation, cTrans, objFileStream, If(objCurrentClerk Is Nothing, False, objCurrentClerk.TrainingClerk), objThisEcr.EcrNo, bReleaseTrackLock)

						EposDatabase.cUtilities.CloseFileStream(objFileStream)

					End If

					If bResult = False Then
						bStoreLocal = True
					End If

				End If

				EposDatabase.cUtilities.DeleteFile(szTrackFileName)

			Else
				' Handle Failure To Save
				bStoreLocal = True
			End If

		Else

			cLog.Log(szAppPath, eLogID, "In UpdateTrackInfo LocalMode")

			' If We Are In Local Mode Then We Just Want 
			' The Local File Updating

			Dim szErrorPath As String

			' In this branch bStoreLocal stays False, so the function returns True.
			szTrackFileName = gblOptions.szAppPath + "TRACKS\" + cTrans.TransactionGUID + ".Bin"

			If cTrans.Serialize(szTrackFileName, szErrorPath) > 0 Then
				' Passing 0 releases the track lock, while -1 keeps it.
				StoreTrackFile(cTrans, If(bReleaseTrackLock, 0, -1), True, True, objThisEcr)
			End If

		End If

		cLog.Log(szAppPath, eLogID, "Out UpdateTrackInfo LocalMode bStoreLocal = " + CStr(bStoreLocal))

		Return bStoreLocal = False

	End Function

	''' <summary>
	''' Lists local tracks for a location and type. When the track file can be read, each row's
	''' record is refreshed from that file.
	''' </summary>
	Public Function GetLocalTracksList( _
	 ByVal lLocation As Long, _
	 ByVal eType As EposDatabase.cTransaction.eTrackType, _
	 ByVal bSuspendedSale As Boolean, _
	 ByVal bTraining As Boolean, _
	 ByVal bFloatInLocationOnly As Boolean, _
	 ByVal bWantEngineer As Boolean, _
	 ByVal lOffset As Long) As Collection

		Dim objTheseTracks As New Collection

		' An offset below 1, such as 0, is passed to FindTrack as -1.
		If lOffset < 1 Then
			lOffset = -1
		End If

		Dim objTrackingMaster As New cTrackingMaster

		If objTrackingMaster.FindTrack(True, lLocation, eType, lOffset, -1, False, bSuspendedSale, bTraining, bFloatInLocationOnly, True).m_bFound Then
			While Not objTrackingMaster.EOF

				Dim objTrackMaster As New cTrackMasterRec
				objTrackMaster.InitFromDatabase(objTrackingMaster)

				Dim cTrans As cTransaction
				Dim szTrackPath As String
				Dim szErrorPath As String = String.Empty

				szTrackPath = objTrackMaster.GetTrackPath(gblOptions.szAppPath)

				' If the file cannot be deserialized, the record built from the row alone is still
				' listed.
				cTrans = cTransaction.Deserialize(szTrackPath, False, szErrorPath)

				If Not cTrans Is Nothing Then
					objTrackMaster.InitFromTrans(cTrans, 0)
				End If

				Dim bOK As Boolean

				bOK = True

				' Engineer tracks are dropped unless bWantEngineer is set. Non-engineer tracks are
				' always kept.
				If bWantEngineer = False AndAlso objTrackMaster.IsEngineerTrack = True Then
					bOK = False
				End If

				If bOK Then
					objTheseTracks.Add(objTrackMaster)
				End If

				objTrackingMaster.MoveNext()

			End While
		End If

		objTrackingMaster.Close()

		Return objTheseTracks

	End Function

	''' <summary>
	''' Finds local, non-backup tracks whose engineer and training flags match exactly. A track is
	''' listed when an uncorrected generic-discount-value line in it carries szCardNo as its
	''' AltDescription.
	''' </summary>
	Public Function GetLocalTrackListFromTrackCard( _
	 ByVal szCardNo As String, _
	 ByVal bTraining As Boolean, _
	 ByVal bEngineer As Boolean) As Collection

		Dim objTrackingMaster As New cTrackingMaster
		Dim objTheseTracks As New Collection

		Dim szTempFile As String

		szTempFile = String.Empty

		If objTrackingMaster.Open("Select * From TrackingMaster Where LocalTrack=1 and IsBackup=0", False) Then
			While objTrackingMaster.EOF = False

				Dim bOK As Boolean
				Dim objTrackMaster As New cTrackMasterRec

				bOK = True

				objTrackMaster.InitFromDatabase(objTrackingMaster)

				If objTrackMaster.m_bEngineer <> bEngineer Then
					bOK = False
				End If

				If objTrackMaster.m_bTraining <> bTraining Then
					bOK = False
				End If

				If bOK Then
					Dim cTrans As cTransaction

					cTrans = cTransaction.Deserialize(objTrackMaster.GetTrackPath(gblOptions.szAppPath), False, szTempFile)

					' Tracks whose file cannot be read are skipped, not listed.
					If Not cTrans Is Nothing Then

						Dim objGratuitiesList As ArrayList

						objGratuitiesList = cTrans.GetLineItems(cTransItem.eLineTypes.eGenericDiscountValue, 0)

						If Not objGratuitiesList Is Nothing AndAlso objGratuitiesList.Count > 0 Then
							' A track is added once when any uncorrected line's AltDescription
							' equals the card number.
							For Each r As cTransItem In objGratuitiesList
								If r.ErrorCorrected = False Then
									If r.AltDescription = szCardNo Then
										objTheseTracks.Add(objTrackMaster)
										Exit For
									End If
								End If
							Next
						End If

					End If

				End If

				objTrackingMaster.MoveNext()

			End While

		End If

		objTrackingMaster.Close()

		Return objTheseTracks

	End Function


	''' <summary>
	''' Lists matching TrackingMaster rows without reading the track files. The suspended-sale
	''' argument to FindTrack is always False here.
	''' </summary>
	Public Function GetLocalTrackInfoList( _
	 ByVal lOffset As Long, _
	 ByVal eTrackType As cTransaction.eTrackType, _
	 ByVal bTraining As Boolean, _
	 ByVal bEngineer As Boolean, _
	 ByVal lLocation As Long, _
	 ByVal bFloatInLocationOnly As Boolean) As Collection

		Dim objTrackingMaster As New cTrackingMaster
		Dim objTheseTracks As New Collection

		If objTrackingMaster.FindTrack(True, lLocation, eTrackType, lOffset, -1, False, False, bTraining, bFloatInLocationOnly, True).m_bFound Then
			While objTrackingMaster.EOF = False

				Dim objTrackMaster As New cTrackMasterRec

				objTrackMaster.InitFromDatabase(objTrackingMaster)

				' Only rows whose engineer flag equals bEngineer are kept, so engineer and normal
				' tracks never mix.
				If objTrackMaster.m_bEngineer <> bEngineer Then
					' Do Nothing
				Else
					objTheseTracks.Add(objTrackMaster)
				End If

				objTrackingMaster.MoveNext()

			End While
		End If

		objTrackingMaster.Close()

		Return objTheseTracks

	End Function

	''' <summary>
	''' Uses the FindTrack overload that takes a bill number. Of the rows it returns, only local
	''' rows are kept, and when bCheckForValidOpenTracks is set, only valid open ones.
	''' </summary>
	Public Function GetLocalTracksList(ByVal lLocation As Long, ByVal eType As EposDatabase.cTransaction.eTrackType, ByVal lOffset As Long, ByVal lBillNo As Long, ByVal bFloatInLocationOnly As Boolean, ByVal bCheckForValidOpenTracks As Boolean) As Collection

		Dim objTheseTracks As New Collection
		Dim objTrackingMaster As New cTrackingMaster

		If objTrackingMaster.FindTrack(lLocation, eType, lOffset, lBillNo, False, True, bFloatInLocationOnly, True) Then
			While Not objTrackingMaster.EOF
				Dim objTrackMaster As New cTrackMasterRec
				objTrackMaster.InitFromDatabase(objTrackingMaster)
				Dim bOK As Boolean
				bOK = True
				If bCheckForValidOpenTracks AndAlso objTrackMaster.ValidOpenTrack = False Then
					bOK = False
				End If

				If objTrackMaster.m_bLocal = False Then
					bOK = False
				End If

				If bOK Then
					objTheseTracks.Add(objTrackMaster)
				End If

				objTrackingMaster.MoveNext()
			End While
		End If

		objTrackingMaster.Close()

		Return objTheseTracks

	End Function

	''' <summary>
	''' Packs every non-null wastage line as "ID|Quantity" and sends the string to the terminal
	''' named in the record. It returns the terminal's reply, or an empty record when there is
	''' nothing to send, no terminal or no connection.
	''' </summary>
	Public Function ResetWastage(ByVal objRecord As cTCPClient2.cWasteageTillRec, ByVal objThisEcr As cECRRec) As cTCPClient2.cWasteageTillRec

		Dim objReply As New cTCPClient2.cWasteageTillRec

		If Not objRecord Is Nothing AndAlso Not objRecord.m_arrRecords Is Nothing Then

			Dim szData As String = String.Empty

			' Build Data Buffer For Wastage Reset
			For Each objTillRec As cWastageBookHead.cWastageBookHeadRec In objRecord.m_arrRecords
				If Not objTillRec Is Nothing Then
					If Not objTillRec.m_arrLines Is Nothing Then
						For Each objTillLine As cWastageBookDet.cWastageBookDetRec In objTillRec.m_arrLines
							If Not objTillLine Is Nothing Then
								' Pairs are joined by the ASCII unit separator, ChrW(31). For
								' example, lines ID 5 qty 2 and ID 9 qty 1 give "5|2", then the
								' separator, then "9|1".
								If szData.Length > 0 Then
									szData += ChrW(31)
								End If
								szData = szData + CStr(objTillLine.m_lID) + "|" + CStr(objTillLine.m_iQuantity)
							End If
						Next
					End If
				End If
			Next

			If szData.Length > 0 Then

				' Get Connection Details
				Dim objTerminal As cECRRec = (New cIRCFile).FindCache(objRecord.m_iTerminalNo)

				If Not objTerminal Is Nothing Then
					Dim objClient As New cTCPClient2(gblOptions.szAppPath, objThisEcr)
					If objClient.Connect(objTerminal, 16000) Then
						objReply = objClient.ResetWastage(szData)
					End If

					' Cleanup
					objClient.Disconnect()
				End If

			End If

		End If

		Return objReply

	End Function

End Class
