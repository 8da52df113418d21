' Runs a configured batch of till reports from start to finish. RunBatchReport checks the batch
' header, scans its detail lines, writes pending sales when one line needs them, and then runs a
' chain of attended checks: open ledger deposits, open wastage entries, open tracks and a Z clear
' confirmation. Any of these checks can stop the run or require a clerk security override. It then
' settles the terminal list (passed in, picked in an enquiry dialog, or found by location), checks
' cash declarations over TCP, asks once per enquiry type for any offset saved as "-2", and packs
' each line into a Chr(2)/Chr(3) delimited list for BuildReport, which builds, clears and prints
' or mails the result. GetEnquiryType maps a report and offset slot to the dialog used to ask for
' it, and a single KEYRETURN_STRUCT carries the outcome, its iRetCode deciding whether later steps
' run at all.
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.Information
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.Interaction
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Net.Webclient
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Convert
Imports System.Delegate
Imports CustomControl
Imports CustomControl.RoundedButton
Imports CustomControl.RoundedListview
Imports CustomControl.RoundedTextbox
Imports EposComms
Imports EposDatabase.cParameterOptions.ParameterFileSegmentOffsets
Imports EposComms.cTCPClient2
Imports EposComms.cTCPMessageSplitterBase
Imports EposComms.cTCPClient2.cStockItemInfoLabelPrintRequest.cStockItemLabelInfoCategory
Imports EposComms.cTCPClient2.cTerminalPrintResult.ePrintResultCode
Imports EposComms.cTCPClient2.cServerVersionInfoResult
Imports EposComms.cTCPClient2.cBatchSalesReportRequest
Imports EposComms.cTCPClient2.cBatchQuantityReportRequest
Imports EposComms.cTCPClient2.cTerminalConnected
Imports EposComms.cTCPClient2.cServerRegion
Imports EposComms.cTCPClient2.cClerkSecurityOverrideResult
Imports EposComms.cTCPClient2.cRequestIntKeylockResult
Imports EposComms.cTCPClient2.cCashDecRequiredResult
Imports EposComms.cTCPClient2.cSupervisorLoginResult
Imports EposComms.cTCPClient2.cServerVersion
Imports ADODB
Imports PosLink.cEposEngine.cMathsResultRec
Imports PosLink.cEposEngine.cOperation
Imports PosLink.cEposEngine.cVariable
Imports PosLink.cEposEngine.cMacros
Imports EposDatabase.cTillLayoutSysGem
Imports PosLink.mainModule
Imports EposComms.cTCPClient2.cSupplierSendLogsTerminalResult
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.ClerkFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.UserFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.InitialPasswordFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.EnablePasswordFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.GlobalDayStateFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.TerminalDayStateFlags
Imports EposDatabase.FunctionFlags.cBaseFunctionFlags.TerminalPowerDownFlags
Imports EposDatabase.FunctionFlags.cSignOnFlags

Partial Public Class cEposEngine
	Inherits cEngineBase


#Region "Member Variables"

#Region "Public Member Variables"
#End Region

#Region "Private Member Variables"
#End Region

#End Region

#Region "Enumerations"

#End Region

#Region "Public Methods"
#End Region

#Region "Private Methods"
#End Region

#Region "Properties"

#End Region

#Region "Terminal Comms"


	''' <summary>
	''' Returns ResultOK unless a check fails, access is denied or a cash declaration is missing.
	''' Cancelling a warning dialog instead clears bFound, which skips terminal selection and report
	''' building while leaving iRetCode at ResultOK with empty text. objTrans is used only for
	''' pending sales and security overrides.
	''' </summary>
	Private Function RunBatchReport(ByRef objTrans As EposDatabase.cTransaction, _
																	ByVal objBatchReportsHeadRec As EposDatabase.cBatchReportsHeadRec, _
																 ByVal bUnattended As Boolean, _
																ByVal arrTillsArray As ArrayList, _
															 ByRef objCurrentClerk As EposDatabase.cClerkRec, _
															 ByRef objReportViewer As CustomControl.ReportView, _
																ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
																 ByRef objRearDisplay As EposDatabase.cRearDisplay, _
																 ByVal objThisECR As EposDatabase.cECRRec) As KEYRETURN_STRUCT

		' Every later block tests iRetCode against ResultOK, so this starting value is what lets
		' the run proceed until a step marks an error.
		Dim ThisKeyReturn As New KEYRETURN_STRUCT

		' Initialise
		ThisKeyReturn.szText = String.Empty
		ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

		' Local copies of the header's clear flags, so the engineer warning below can turn the
		' clear off for this run only, without changing the header record.
		Dim bZClearLevel As Boolean = False
		Dim bResetAllReports As Boolean = False
		' The drawer named on the header is opened after an attended run completes.
		Dim ePrime_Drawer As EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags = EposDatabase.FunctionFlags.cBaseFunctionFlags.DrawerFlags.NONE_DRAWER


		' Get Report
		If objBatchReportsHeadRec Is Nothing = True Then
			ThisKeyReturn.szText = EposDatabase.cUsrTxt.Txt("Report Not Found")
			ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return ThisKeyReturn
		End If

		bZClearLevel = objBatchReportsHeadRec.m_bZClearLevel
		bResetAllReports = objBatchReportsHeadRec.ZResetAllReports
		ePrime_Drawer = objBatchReportsHeadRec.m_iCashDrawer

		' When EngineerZWarning returns True, the report still runs but neither the Z clear nor
		' the reset-all is applied; both flags travel into every packed record below.
		If EngineerZWarning(objCurrentClerk, objBatchReportsHeadRec, bUnattended) = True Then
			bZClearLevel = False
			bResetAllReports = False
		End If


		' Get Terminals To Run Report
		Dim arrReportTerminals As ArrayList = Nothing
		' This detail table object is read twice: once here to check for lines, and again after
		' the checks to build the report list ordered by sequence.
		Dim objBatchReportsDet As New EposDatabase.cBatchReportsDet
		Dim bFound As Boolean = False
		Dim objBatchReportsDetRec As New EposDatabase.cBatchReportsDetRec
		Dim bSales_Pending As Boolean = False

		' The first pass only learns whether any detail line exists and whether any is a
		' PENDING_SALES report; nothing else from these records is kept.
		If objBatchReportsDet.Find("ReportNo=" & CStr(objBatchReportsHeadRec.m_lReportNo), False) = True Then
			Do Until objBatchReportsDet.EOF
				bFound = True
				objBatchReportsDetRec.InitFromDatabase(objBatchReportsDet)
				If objBatchReportsDetRec.m_eReportType = EposDatabase.cReportTotals.eNumReports.PENDING_SALES Then bSales_Pending = True
				objBatchReportsDet.MoveNext()
			Loop
		End If
		objBatchReportsDet.Close()

		' Pending sales are written before any check or dialog, and only when a transaction object
		' was supplied.
		If bSales_Pending = True Then
			If objTrans Is Nothing = False Then
				WritePendingSales(objTrans, gblOptions.szAppPath, gblOptions.cThisECR, gblOptions.cThisECR.BusinessDate, True, CInt(gblOptions.cThisECR.SendSalesToTerminal), 0, objCurrentClerk, False, False, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.CLOSE_PENDING_SALE_MESSAGE_ON_REPORTS))
			End If
		End If

		' The only report that doesn't come back is AUDIT WRITER so add a dummy report...
		If objBatchReportsHeadRec.m_bZClearLevel = True AndAlso objBatchReportsHeadRec.ZResetAllReports = True Then bFound = True

		' Must be at least one report
		If bFound = False Then
			' A batch with no detail lines is allowed only when it is both a Z clear and a
			' reset-all; that case is packed later as a single dummy record.
			ThisKeyReturn.szText = EposDatabase.cUsrTxt.Txt("No Report Details")
			ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
			Return ThisKeyReturn
		End If

		' More Checks
		Dim bCheckForOpenDeposits As Boolean = False
		' DontAllowIfOpenTracks also switches on the open tracks check, and it additionally makes
		' continuing past open tracks depend on clerk permission.
		Dim bCheckForOpenTracks As Boolean = False

		If objBatchReportsHeadRec.CheckForOpenDeposits = True Then bCheckForOpenDeposits = True
		If objBatchReportsHeadRec.CheckForOpenTracks = True Then bCheckForOpenTracks = True
		If objBatchReportsHeadRec.DontAllowIfOpenTracks = True Then bCheckForOpenTracks = True

		' Check for open Deposits??
		If bCheckForOpenDeposits = True Then
			' The deposit check, like the wastage, tracks and Z prompts, is skipped in unattended
			' runs, because each of them needs someone to answer a dialog.
			If bUnattended = False Then
				Dim iCountOpenDeposits As Integer = 0
				' Without both a company code and a location code the web service is not called,
				' the count stays 0, and no warning appears.
				If EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length > 0 AndAlso EposDatabase.cGlobalOptions.GetOption.LocationCode.Length > 0 Then
					Dim PosLinkLedgerDepositRequests As cPosLinkLedgerDepositRequests = New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, _
																																									gblOptions.szAppPath, _
																																								 EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
																																								 EposDatabase.cGlobalOptions.GetOption.LocationCode, _
																																								 EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
																																								 EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
																																								 gblOptions.objLicenceInfo, _
																																								 gblOptions.szVersionString, _
																																								 gblOptions.objProxyDetails)

					' Must be setup to run Webservice
					Dim objResult As SoapApis.LedgerReference.cGetLedgerDepositListResult = PosLinkLedgerDepositRequests.GetLedgerDepositList(gblOptions.cThisECR.BusinessDate.Day, _
																																										 gblOptions.cThisECR.BusinessDate.Month, _
																																										 gblOptions.cThisECR.BusinessDate.Year, _
																																										 DateTime.Now.Hour, _
																																										 DateTime.Now.Minute, _
																																										 SoapApis.LedgerReference.enumLedgerDepositListMode.OPEN_DEPOSITS_ONLY)


					' A missing result or a non-Success error code is treated as no open deposits,
					' so a web service failure never blocks the report.
					If objResult Is Nothing Then
						If PosLinkLedgerDepositRequests.LastException.Length > 0 Then
						End If
					ElseIf objResult.m_eErrorCode = SoapApis.LedgerReference.eNumErrorStatus.Success Then
						If objResult.m_arrRecords Is Nothing = False Then
							For Each objRec As SoapApis.LedgerReference.cLedgerDepositListRec In objResult.m_arrRecords
								' A deposit counts as open when its credits minus its debits,
								' rounded to two places, is above zero. For example, credits 50.00
								' and debits 20.00 give 30.00, which counts; 20.00 against 20.00
								' gives 0, which does not.
								If Round(objRec.m_dTotalCredits - objRec.m_dTotalDebits, 2) > 0 Then
									iCountOpenDeposits += 1
								End If
							Next
						End If
					End If

					' The request object is disposed inside the company/location branch whether or
					' not the call returned records.
					PosLinkLedgerDepositRequests.Dispose()
					PosLinkLedgerDepositRequests = Nothing

				End If

				' Cancel sets ResultError, which skips every later step; Continue carries on with
				' the open deposits left in place.
				If iCountOpenDeposits > 0 Then
					If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), EposDatabase.cUsrTxt.Txt("#1 Open Deposits For Today", CStr(iCountOpenDeposits)), 30, EposDatabase.cUsrTxt.Txt("Continue"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
						ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
					End If
				End If
			End If
		End If

		' Everything from here on, including terminal selection and report building, runs only
		' while no earlier step has marked an error.
		If ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
			' Get Open Tracks
			Dim objTrack As New cTracking

			' open wastage entries

			If bUnattended = False Then

				' The wastage check runs only when the header asks for it and the run is attended.
				If objBatchReportsHeadRec.DontAllowIfOpenWastageEntrys = True Then
					Dim iOpenWastageEntriesCount As Integer = 0
					Dim WastageBookResult As cTracking.cGetWastageBookResult = objTrack.GetWastageBook(gblOptions.cThisECR)

					' The count adds up the record arrays of every till in the wastage book and
					' skips missing tills or lists. For example, tills holding 3 and 2 entries
					' give 5.
					If WastageBookResult.m_arrWastageRecords Is Nothing = False AndAlso WastageBookResult.m_arrWastageRecords.Length > 0 Then

						For Each objTillWasteage As EposComms.cTCPClient2.cWasteageTillRec In WastageBookResult.m_arrWastageRecords
							If Not objTillWasteage Is Nothing Then
								If Not objTillWasteage.m_arrRecords Is Nothing Then
									iOpenWastageEntriesCount += objTillWasteage.m_arrRecords.length
								End If
							End If
						Next
					End If

					If iOpenWastageEntriesCount > 0 Then
						' Cancel clears bFound, which stops the run quietly; Continue still
						' requires permission below.
						If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), EposDatabase.cUsrTxt.Txt("There are #1 open Wastage Book entries", CStr(iOpenWastageEntriesCount)), 30, EposDatabase.cUsrTxt.Txt("Continue"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
							bFound = False
						Else
							If objCurrentClerk IsNot Nothing Then
								' Permission comes from the security record cached for the clerk's
								' level on this terminal. The flag checked is
								' m_bAllowReportsWithOpenTracks, the same one the open tracks
								' check uses.
								Dim objClerkSecurity As EposDatabase.cClerkSecurityRec = New EposDatabase.cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(gblOptions.cThisECR))
								Dim bHasPermission As Boolean = False
								If objClerkSecurity Is Nothing = False = True Then bHasPermission = objClerkSecurity.m_bAllowReportsWithOpenTracks
								If bHasPermission = False Then
									Dim ClerkSecurityOverrideResult As cClerkSecurityOverrideResult
									' When the clerk lacks the right, ClerkSecurityOverride is
									' asked for another security record. If that record grants the
									' right, the overriding clerk number is stored on
									' objKeyEventArgs.SecurityClerkOverride.
									ClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, EposDatabase.cUsrTxt.Txt("You Are Not Allowed To Continue With Open Wastage Entries"), bUnattended, objTrans, False)
									If Not ClerkSecurityOverrideResult.m_objClerkSecurity Is Nothing Then
										bHasPermission = ClerkSecurityOverrideResult.m_objClerkSecurity.m_bAllowReportsWithOpenTracks
										If bHasPermission Then objKeyEventArgs.SecurityClerkOverride = ClerkSecurityOverrideResult.m_lClerkUsed
									End If

									' A refused override both clears bFound and sets ResultError
									' with "Access Denied"; bResetFunctionBarPage is set to False
									' in this case.
									If bHasPermission = False Then
										bFound = False
										ThisKeyReturn.bResetFunctionBarPage = False
										ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
										ThisKeyReturn.szText = EposDatabase.cUsrTxt.Txt("Access Denied")
									End If
								End If
							End If

						End If
					End If
				End If
			End If
			Dim colTracks As Collection

			' Tracks are checked only if the wastage step has not already set an error, because an
			' error there leaves iRetCode at ResultError.
			If bCheckForOpenTracks = True AndAlso bUnattended = False AndAlso ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

				' Get Open Tracks
				colTracks = objTrack.GetAllOpenTracks(gblOptions.cThisECR)
				' Builds a comma-separated list of the open track types for the warning text, for
				' example "A, B" for two tracks.
				If colTracks.Count > 0 Then
					Dim szTracks As String = String.Empty
					' Get list of open tracks
					For Each objTrack2 As EposDatabase.cTrackMasterRec In colTracks
						If szTracks.Length > 0 Then szTracks = szTracks & ", "
						szTracks = szTracks & objTrack2.TypeString
					Next
					' With DontAllowIfOpenTracks, Continue goes through the same permission and
					' override path as the wastage check; with only CheckForOpenTracks set,
					' Continue is enough.
					If objBatchReportsHeadRec.DontAllowIfOpenTracks Then
						If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), EposDatabase.cUsrTxt.Txt("#1 Open Tracks", CStr(colTracks.Count)) & vbCrLf & szTracks, 30, EposDatabase.cUsrTxt.Txt("Continue"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
							bFound = False
						Else
							If objCurrentClerk IsNot Nothing Then
								' check for override
								Dim objClerkSecurity As EposDatabase.cClerkSecurityRec = New EposDatabase.cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(gblOptions.cThisECR))
								Dim bHasPermission As Boolean = False
								Dim ClerkSecurityOverrideResult As cClerkSecurityOverrideResult = Nothing
								If objClerkSecurity Is Nothing = False = True Then bHasPermission = objClerkSecurity.m_bAllowReportsWithOpenTracks
								If bHasPermission = False Then
									ClerkSecurityOverrideResult = ClerkSecurityOverride(objCurrentClerk, EposDatabase.cUsrTxt.Txt("You Are Not Allowed To Continue With Open Tracks"), bUnattended, objTrans, False)
									If ClerkSecurityOverrideResult.m_objClerkSecurity Is Nothing = False Then
										bHasPermission = ClerkSecurityOverrideResult.m_objClerkSecurity.m_bAllowReportsWithOpenTracks
										If bHasPermission = True Then objKeyEventArgs.SecurityClerkOverride = ClerkSecurityOverrideResult.m_lClerkUsed
									End If
									If bHasPermission = False Then
										bFound = False

										ThisKeyReturn.bResetFunctionBarPage = False
										ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
										ThisKeyReturn.szText = EposDatabase.cUsrTxt.Txt("Access Denied")
									End If
								End If
							End If
						End If
					Else
						If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), EposDatabase.cUsrTxt.Txt("#1 Open Tracks", CStr(colTracks.Count)) & vbCrLf & szTracks, 30, EposDatabase.cUsrTxt.Txt("Continue"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
							bFound = False
						End If
					End If
				End If
			End If

			If bFound Then

			End If

			' still??
			If bFound Then
				' The confirmation reads the local bZClearLevel, so it is not shown when the
				' engineer warning has already turned the clear off.
				If bZClearLevel = True AndAlso bUnattended = False Then
					If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Warning"), EposDatabase.cUsrTxt.Txt("Running This Report Will Z Clear Level #1", CStr(objBatchReportsHeadRec.m_lLevelNo)), 30, EposDatabase.cUsrTxt.Txt("Continue"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
						bFound = False
					End If
				End If

			End If

			' still?
			If bFound Then

				' Terminals come from three sources in turn: the caller's list, an enquiry dialog,
				' or a lookup by the header's location when terminal selection is turned off.
				If arrTillsArray Is Nothing Then
					If objBatchReportsHeadRec.m_bNoTerminalSelection = False Then
						' More than 1 Till to run for??
						' get the Tills from from select terminals
						Dim objTheTill As CustomControl.RoundedListview.RoundedListViewItem
						objTheTill = Nothing
						' The enquiry lists terminals at the header's select location. When
						' exactly one is offered, it is used without showing the dialog.
						Dim frmKeys As New frmEnquiry(frmEnquiry.eEnquiryType.eEcrsAndALLThisOneTop, gblOptions.cThisECR, -1, objBatchReportsHeadRec.m_lSelectLocation, False, False, Nothing)
						If frmKeys.ItemsCount = 1 Then
							objTheTill = frmKeys.GetFirstItem
							If objTheTill Is Nothing = False Then
								arrReportTerminals = New ArrayList
								arrReportTerminals.Add(objTheTill)
							End If
						End If
						' If the dialog is cancelled the terminal list stays Nothing, so no report
						' is built and the run returns ResultOK.
						If objTheTill Is Nothing Then
							frmKeys.ItemMustBeSelected = True
							frmKeys.TopMost = True
							frmKeys.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
							frmKeys.ShowDialog(m_ObjBaseForm)

							If frmKeys.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
								arrReportTerminals = Nothing
							Else
								' The toggled terminals come back sorted ascending on column 1,
								' which holds the terminal number.
								arrReportTerminals = frmKeys.GetToggledItemsSorted(1, CustomControl.RoundedListview.RoundedListViewItem.eSortOrder.Ascending)
							End If
						End If
						frmKeys.Dispose()
						frmKeys = Nothing

					Else
						' No Terminal Selected
						Dim objIRCFile As EposDatabase.cIRCFile
						Dim objECR As New EposDatabase.cECRRec
						' got_to consolidate check???
						If objBatchReportsHeadRec.m_bConsolidate = True Then
							arrReportTerminals = New ArrayList
							objIRCFile = New EposDatabase.cIRCFile

							If objIRCFile.FindWithLocation(-1, objBatchReportsHeadRec.m_lSelectLocation, True, gblOptions.cThisECR) Then
								Do Until objIRCFile.EOF
									' objECR is one record reused for every row, so its values are
									' copied into a new list item on each pass.
									objECR.InitFromIRCDatabase(objIRCFile)
									Dim objTheTill As New CustomControl.RoundedListview.RoundedListViewItem
									objTheTill.SetItem(1, 1, objECR.EcrNo)
									objTheTill.SetItem(2, 1, objECR.Description)
									objTheTill.ItemData = objECR.EcrNo
									arrReportTerminals.Add(objTheTill)
									objIRCFile.MoveNext()
								Loop
							End If
							' If consolidation finds no terminals, the empty list makes the Count
							' check below skip the report, and no error text is set.
							objIRCFile.Close()

						Else

							' No consolidate, do this terminal
							arrReportTerminals = New ArrayList

							' A select location of 0 means this terminal alone.
							If objBatchReportsHeadRec.m_lSelectLocation = 0 Then
								Dim objTheTill As New CustomControl.RoundedListview.RoundedListViewItem
								objTheTill.SetItem(1, 1, gblOptions.cThisECR.EcrNo)
								objTheTill.SetItem(2, 1, gblOptions.cThisECR.Description)
								objTheTill.ItemData = gblOptions.cThisECR.EcrNo
								arrReportTerminals.Add(objTheTill)
							Else
								' get all tills in the selected site
								objIRCFile = New EposDatabase.cIRCFile
								If objIRCFile.FindWithLocation(-1, objBatchReportsHeadRec.m_lSelectLocation, True, gblOptions.cThisECR) Then
									Do Until objIRCFile.EOF
										objECR.InitFromIRCDatabase(objIRCFile)
										Dim objTheTill As New CustomControl.RoundedListview.RoundedListViewItem
										objTheTill.SetItem(1, 1, objECR.EcrNo)
										objTheTill.SetItem(2, 1, objECR.Description)
										objTheTill.ItemData = objECR.EcrNo
										arrReportTerminals.Add(objTheTill)
										objIRCFile.MoveNext()
									Loop
								End If
								objIRCFile.Close()
							End If
							' Only the non-consolidated path reports an empty terminal list as an
							' error.
							If arrReportTerminals.Count = 0 Then
								ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
								ThisKeyReturn.szText = EposDatabase.cUsrTxt.Txt("No Terminals To Get Data From")
							End If
						End If

					End If
				Else
					' Run for the provided terminals
					arrReportTerminals = arrTillsArray
				End If
			End If


			' The report is built only for a non-empty terminal list; a Nothing list, reached
			' after a cancel or an earlier error, ends the run here.
			If Not arrReportTerminals Is Nothing Then
				If arrReportTerminals.Count > 0 Then

					Dim bContinueWithReport As Boolean = True

					If bContinueWithReport AndAlso objBatchReportsHeadRec.m_bCashdec Then
						' One TCP client is reused for every terminal, connecting and
						' disconnecting each time. Terminals that cannot be found or connected are
						' left out of the cash declaration list.
						Dim TCPClient2 = New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
						Dim arrRequiredEcrCashDecClerkDecs As New ArrayList


						Dim sTerminalNames As String = String.Empty
						Dim bCashDecShown As Boolean = False
						For Each objTheTill As CustomControl.RoundedListview.RoundedListViewItem In arrReportTerminals

							Dim objTerminalEcrRec As EposDatabase.cECRRec = EposDatabase.cIRCFile.FindTerminal(objTheTill.ItemData, gblOptions.cThisECR)
							If Not objTerminalEcrRec Is Nothing Then


								If TCPClient2.Connect(objTerminalEcrRec, 16000) Then
									Dim CashDecRequiredResult As cCashDecRequiredResult = TCPClient2.CashDecRequired(objTerminalEcrRec)
									If CashDecRequiredResult.m_bCashDecRequired Then
										arrRequiredEcrCashDecClerkDecs.Add(CashDecRequiredResult)
									End If
								End If

								TCPClient2.Disconnect()
							End If

						Next

						' When the only terminal in the run is this one, the cash declaration
						' dialog is shown here whatever the terminal reported, and anything but OK
						' stops the report.
						Dim bRunForThisTillOnly As Boolean = False
						If arrReportTerminals Is Nothing = False AndAlso arrReportTerminals.Count = 1 Then
							Dim objCanvasItem As CustomControl.RoundedListview.RoundedListViewItem = CType(arrReportTerminals(0), CustomControl.RoundedListview.RoundedListViewItem)
							If Not objCanvasItem Is Nothing Then
								If objCanvasItem.IntItemData = gblOptions.cThisECR.EcrNo Then bRunForThisTillOnly = True
							End If
						End If

						If bRunForThisTillOnly = True AndAlso bCashDecShown = False Then
							Dim iResult As DialogResult = ShowCashDec_Function(True, True, True, Nothing, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
							bCashDecShown = True
							If iResult <> System.Windows.Forms.DialogResult.OK Then bContinueWithReport = False
						End If

						' still check CashDecRequired
						If bCashDecShown = False AndAlso arrRequiredEcrCashDecClerkDecs.Count = 1 Then
							Dim CashDecRequiredResult As cCashDecRequiredResult = CType(arrRequiredEcrCashDecClerkDecs.Item(0), cCashDecRequiredResult)
							If CashDecRequiredResult Is Nothing = False Then
								If CashDecRequiredResult.m_objEcrRec.EcrNo = gblOptions.cThisECR.EcrNo Then
									' Only one terminal require cashdec, and it is this one.
									Dim iResult As DialogResult = ShowCashDec_Function(True, True, True, Nothing, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
									bCashDecShown = True
									If iResult <> System.Windows.Forms.DialogResult.OK Then bContinueWithReport = False
								End If
							End If
						End If

						' In every other case, each terminal that still needs a declaration,
						' including this one when several need it, is listed in the error text,
						' and the report is not run.
						If bCashDecShown = False Then

							' Still not got a reply so check all terminals to see if cashdec is required


							For Each objResult As cCashDecRequiredResult In arrRequiredEcrCashDecClerkDecs
								If objResult.m_bCashDecRequired Then
									sTerminalNames = sTerminalNames & objResult.m_objEcrRec.FormattedDescriptionWithNo & vbCrLf
								End If
							Next
							If sTerminalNames.Length > 0 Then
								ThisKeyReturn.szText = EposDatabase.cUsrTxt.Txt("Cash Declaration Required On Terminal") & vbCrLf & sTerminalNames
								ThisKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
								bContinueWithReport = False
							End If
						End If
					End If

					If bContinueWithReport Then

						' Tell all the tills to send their data

						Dim colEnquiresAsked As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
						Dim eEnquiryType As frmEnquiry.eEnquiryType
						Dim bIncClocks As Boolean = False
						Dim objReportTotals As New EposDatabase.cReportTotals
						Dim objReport As EposDatabase.cReportTotals.cReports
						Dim szReportOffset As String = String.Empty
						Dim szReportSubOffset As String = String.Empty
						Dim szReportOffset2 As String = String.Empty
						Dim szReportList As String = String.Empty
						Dim szTerminalList As String = String.Empty
						Dim bMultiselectOffset1 As Boolean = False
						Dim bMultiSelectOffset2 As Boolean = False
						Dim bMultiSelectOffset3 As Boolean = False

						' The second pass orders the lines by ReportSeq, so the packed list, and
						' therefore the report, follows the sequence set up for the batch.
						objBatchReportsDet.OrderBy = "ReportSeq"

						If objBatchReportsDet.Find("ReportNo=" & CStr(objBatchReportsHeadRec.m_lReportNo), False) = True Then
							Do Until objBatchReportsDet.EOF

								' An offset saved as "-2" means "ask when the report runs"; "-1"
								' is the value sent when nothing is chosen.
								szReportOffset = CStr(objBatchReportsDet.LongValue("ReportOffset"))
								szReportSubOffset = CStr(objBatchReportsDet.LongValue("ReportSubOffset"))
								szReportOffset2 = CStr(objBatchReportsDet.LongValue("ReportSubOffset2"))
								bMultiselectOffset1 = objBatchReportsDet.BoolValue("MultiSelectOffset1")
								bMultiSelectOffset2 = objBatchReportsDet.BoolValue("MultiSelectOffset2")
								bMultiSelectOffset3 = objBatchReportsDet.BoolValue("MultiSelectOffset3")

								objReport = objReportTotals.GetReport(CInt(objBatchReportsDet.Fields("ReportType")))


								If objReport Is Nothing = False Then

									' bIncClocks turns True once any line is one of these report
									' types, and stays True for the whole batch.
									Select Case objReport.ReportNo
										Case EposDatabase.cReportTotals.eNumReports.SHIFTCASH_WCARDS, EposDatabase.cReportTotals.eNumReports.SHIFTCASH_WCARDS_ALL
											bIncClocks = True
										Case EposDatabase.cReportTotals.eNumReports.SHIFTCASH_WCARDS_NET_PRN, EposDatabase.cReportTotals.eNumReports.SHIFTCASH_WCARDS_NET_PRN_ALL
											bIncClocks = True
										Case EposDatabase.cReportTotals.eNumReports.BOOTSSTAFFDISCOUNT
											bIncClocks = True
										Case EposDatabase.cReportTotals.eNumReports.BOOTS_WKANALYSIS
											bIncClocks = True
									End Select

									' Requires an enquire?
									If szReportOffset = "-2" Then
										eEnquiryType = GetEnquiryType(objReport, 1)
										' Answers are cached under the enquiry type's name, so
										' each enquiry is shown at most once per run. For example,
										' two PAYMENT_TYPES lines both saved with "-2" share a
										' single dialog and a single answer, whichever offset slot
										' asked first.
										If colEnquiresAsked.Contains(eEnquiryType.ToString) Then
											szReportOffset = CStr(colEnquiresAsked(eEnquiryType.ToString))
										Else
											' An eUNKNOWN enquiry shows nothing; the offset stays
											' "-2" and is turned into "-1" just below.
											If eEnquiryType <> frmEnquiry.eEnquiryType.eUNKNOWN Then
												Dim frmKeys As New frmEnquiry(eEnquiryType, gblOptions.cThisECR, -1, -1, bMultiselectOffset1, False, Nothing)
												frmKeys.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
												frmKeys.ShowDialog(m_ObjBaseForm)
												' A multi-select enquiry gives its
												' MultiSelectOffsetString, a single select gives
												' SelectedOffset, and a cancel gives "-1". The
												' cancelled answer is cached too, so the same
												' enquiry is not asked again later.
												If frmKeys.DialogResult = System.Windows.Forms.DialogResult.OK Then
													If bMultiselectOffset1 Then
														szReportOffset = frmKeys.MultiSelectOffsetString
													Else
														szReportOffset = CStr(frmKeys.SelectedOffset)
													End If
												Else
													szReportOffset = "-1"
												End If
												colEnquiresAsked.Add(szReportOffset, eEnquiryType.ToString)
												frmKeys.Dispose()
												frmKeys = Nothing
											End If
										End If
									End If
									' Empty offsets and unanswered "-2" offsets are both sent as
									' "-1".
									If szReportOffset.Length = 0 Then szReportOffset = "-1"
									If szReportOffset = "-2" Then szReportOffset = "-1"

									' Requires an enquire?
									If szReportSubOffset = "-2" Then
										eEnquiryType = GetEnquiryType(objReport, 2)
										If colEnquiresAsked.Contains(eEnquiryType.ToString) Then
											szReportSubOffset = CStr(colEnquiresAsked(eEnquiryType.ToString))
										Else
											If eEnquiryType <> frmEnquiry.eEnquiryType.eUNKNOWN Then
												Dim frmKeys As New frmEnquiry(eEnquiryType, gblOptions.cThisECR, -1, -1, bMultiSelectOffset2, False, Nothing)
												frmKeys.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
												frmKeys.ShowDialog(m_ObjBaseForm)
												If frmKeys.DialogResult = System.Windows.Forms.DialogResult.OK Then
													If bMultiSelectOffset2 Then
														szReportSubOffset = frmKeys.MultiSelectOffsetString
													Else
														szReportSubOffset = CStr(frmKeys.SelectedOffset)
													End If
												Else
													szReportSubOffset = "-1"
												End If
												colEnquiresAsked.Add(szReportSubOffset, eEnquiryType.ToString)
												frmKeys.Dispose()
												frmKeys = Nothing
											End If
										End If
									End If
									If szReportSubOffset.Length = 0 Then szReportSubOffset = "-1"
									If szReportSubOffset = "-2" Then szReportSubOffset = "-1"

									' Requires an enquire?
									If szReportOffset2 = "-2" Then
										eEnquiryType = GetEnquiryType(objReport, 3)
										If colEnquiresAsked.Contains(eEnquiryType.ToString) Then
											szReportOffset2 = CStr(colEnquiresAsked(eEnquiryType.ToString))
										Else
											If eEnquiryType <> frmEnquiry.eEnquiryType.eUNKNOWN Then
												Dim frmKeys As New frmEnquiry(eEnquiryType, gblOptions.cThisECR, -1, -1, bMultiSelectOffset3, False, Nothing)
												frmKeys.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
												frmKeys.ShowDialog(m_ObjBaseForm)
												If frmKeys.DialogResult = System.Windows.Forms.DialogResult.OK Then
													If bMultiSelectOffset3 Then
														szReportOffset2 = frmKeys.MultiSelectOffsetString
													Else
														szReportOffset2 = CStr(frmKeys.SelectedOffset)
													End If
												Else
													szReportOffset2 = "-1"
												End If
												colEnquiresAsked.Add(szReportOffset2, eEnquiryType.ToString)
												frmKeys.Dispose()
												frmKeys = Nothing
											End If
										End If
									End If
									If szReportOffset2.Length = 0 Then szReportOffset2 = "-1"
									If szReportOffset2 = "-2" Then szReportOffset2 = "-1"

									' Each line becomes nine fields, each closed by Chr(2), and
									' the record is closed by Chr(3). For example, report 5,
									' sequence 2, no clear, level 1, type 10, with no offsets,
									' packs as 5␂2␂False␂1␂10␂-1␂-1␂-1␂False␂␃, since CStr of a
									' Boolean gives "True" or "False".
									szReportList = szReportList & CStr(objBatchReportsDet.LongValue("ReportNo")) & Chr(2)
									szReportList = szReportList & CStr(objBatchReportsDet.LongValue("ReportSeq")) & Chr(2)
									szReportList = szReportList & CStr(bZClearLevel) & Chr(2)
									szReportList = szReportList & CStr(objBatchReportsHeadRec.m_lLevelNo) & Chr(2)
									szReportList = szReportList & CStr(objBatchReportsDet.LongValue("ReportType")) & Chr(2)
									szReportList = szReportList & szReportOffset & Chr(2)
									szReportList = szReportList & szReportSubOffset & Chr(2)
									szReportList = szReportList & szReportOffset2 & Chr(2)
									szReportList = szReportList & CStr(bResetAllReports) & Chr(2)
									szReportList = szReportList & Chr(3)

								End If

								objBatchReportsDet.MoveNext()
							Loop


							' Do The Whole Report In One Go, (Reports X, A & B With Clocks Themselves...)
							BuildReport(objTrans, objBatchReportsHeadRec, szReportList, arrReportTerminals, bIncClocks, EposDatabase.cGlobalOptions.GetOption.m_eReportTimeZone, objBatchReportsHeadRec.m_bNoTerminalSelection, objCurrentClerk, objReportViewer, bUnattended, ThisKeyReturn)


						Else

							' add a dummy clear records 
							szReportList = szReportList & objBatchReportsHeadRec.m_lReportNo & Chr(2)
							' When no detail lines were found, which is only possible for a
							' clear-all batch, a single dummy record with sequence 0, report type
							' 0 and "-1" offsets carries the clear flags to BuildReport.
							szReportList = szReportList & "0" & Chr(2)
							szReportList = szReportList & CStr(bZClearLevel) & Chr(2)
							szReportList = szReportList & objBatchReportsHeadRec.m_lLevelNo & Chr(2)
							szReportList = szReportList & "0" & Chr(2)
							szReportList = szReportList & "-1" & Chr(2)
							szReportList = szReportList & "-1" & Chr(2)
							szReportList = szReportList & "-1" & Chr(2)
							szReportList = szReportList & CStr(bResetAllReports) & Chr(2)
							szReportList = szReportList & Chr(3)

							' Do The Whole Report In One Go, (Reports X, A & B With Clocks Themselves...)
							BuildReport(objTrans, objBatchReportsHeadRec, szReportList, arrReportTerminals, bIncClocks, EposDatabase.cGlobalOptions.GetOption.m_eReportTimeZone, objBatchReportsHeadRec.m_bNoTerminalSelection, objCurrentClerk, objReportViewer, bUnattended, ThisKeyReturn)

						End If
						' The detail table is closed only after the second pass, and the enquiry
						' cache is emptied.
						objBatchReportsDet.Close()
						colEnquiresAsked.Clear()


						' The drawer opens only in attended runs, and only after the report has
						' been built and printed or mailed.
						If bUnattended = False Then
							OpenDrawerFromFunction(ePrime_Drawer, objCurrentClerk, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
						End If


					End If

				End If


			End If
		End If

		' Errors from BuildReport arrive through the same ThisKeyReturn, passed ByRef.
		Return ThisKeyReturn
	End Function


#End Region


#Region "Balance Adjustment From Menu"


#End Region


#Region "Teminal Com TPDH"


	''' <summary>
	''' lType is the offset slot, 1 to 3. Most reports give the same enquiry for any slot;
	''' FOOD_ANALYSIS and EOD_2_SUM_PRN give one only for slot 1, and MEMBER_DETAILS gives a
	''' different enquiry for each slot. Reports not listed give eUNKNOWN, so no dialog is shown.
	''' </summary>
	Private Function GetEnquiryType(ByVal objReport As EposDatabase.cReportTotals.cReports, _
																	ByVal lType As Long) As frmEnquiry.eEnquiryType
		Dim eEnquiryType As frmEnquiry.eEnquiryType = frmEnquiry.eEnquiryType.eUNKNOWN
		Select Case objReport.ReportNo

			Case EposDatabase.cReportTotals.eNumReports.PAYMENT_TYPES, EposDatabase.cReportTotals.eNumReports.PAYMENT_TYPES_ALL
				eEnquiryType = frmEnquiry.eEnquiryType.eCustomerPaymentTypeEnquiry


			Case EposDatabase.cReportTotals.eNumReports.PAID_IN_OUT
				eEnquiryType = frmEnquiry.eEnquiryType.ePaid_InOut_Enquiry


			Case EposDatabase.cReportTotals.eNumReports.DEP_WITH_DRAW_ALL, EposDatabase.cReportTotals.eNumReports.DEP_WITH_DRAW
				eEnquiryType = frmEnquiry.eEnquiryType.eDeposit_WithDraw_Enquiry


			' The three TC deposit/withdraw report families share one enquiry type, so with
			' RunBatchReport's cache, a single answer covers all of them in a run.
			Case EposDatabase.cReportTotals.eNumReports.TCDEP_WD_REPORT, EposDatabase.cReportTotals.eNumReports.TCDEP_WD_REPORT_ALL
				eEnquiryType = frmEnquiry.eEnquiryType.eTCDepositWithDrawEnquiry
			Case EposDatabase.cReportTotals.eNumReports.NOTES_S_TCDEP_WD_REPORT, EposDatabase.cReportTotals.eNumReports.NOTES_S_TCDEP_WD_REPORT_ALL
				eEnquiryType = frmEnquiry.eEnquiryType.eTCDepositWithDrawEnquiry
			Case EposDatabase.cReportTotals.eNumReports.NOTES_SP1100_TCDEP_WD_REPORT, EposDatabase.cReportTotals.eNumReports.NOTES_SP1100_TCDEP_WD_REPORT_ALL
				eEnquiryType = frmEnquiry.eEnquiryType.eTCDepositWithDrawEnquiry

			Case EposDatabase.cReportTotals.eNumReports.DISCOUNTS, EposDatabase.cReportTotals.eNumReports.DISCOUNTS_ALL
				eEnquiryType = frmEnquiry.eEnquiryType.eDiscountRateEnquiry


			Case EposDatabase.cReportTotals.eNumReports.DOWNLOADRECON, EposDatabase.cReportTotals.eNumReports.DOWNLOADRECON_ALL
				eEnquiryType = frmEnquiry.eEnquiryType.eGroupEnquiry


			' For food analysis, slots 2 and 3 stay eUNKNOWN and are sent as "-1".
			Case EposDatabase.cReportTotals.eNumReports.FOOD_ANALYSIS, EposDatabase.cReportTotals.eNumReports.FOOD_ANALYSIS_ALL
				Select Case lType
					Case 1
						eEnquiryType = frmEnquiry.eEnquiryType.eMealGroupEnquiry
					Case 2
						' nowt
				End Select

			Case EposDatabase.cReportTotals.eNumReports.STAFFDISCOUNT_ONACCOUNT
				eEnquiryType = frmEnquiry.eEnquiryType.eStaffClerkEnquiry

			' Member details is the only report here with a distinct enquiry for each of the three
			' slots.
			Case EposDatabase.cReportTotals.eNumReports.MEMBER_DETAILS
				Select Case lType
					Case 1
						eEnquiryType = frmEnquiry.eEnquiryType.eMemberClubsEnquiry
					Case 2
						eEnquiryType = frmEnquiry.eEnquiryType.eMemberStatusEnquiry
					Case 3
						eEnquiryType = frmEnquiry.eEnquiryType.eMemberGroupEnquiry
				End Select
			Case EposDatabase.cReportTotals.eNumReports.EOD_2_SUM_PRN
				Select Case lType
					Case 1
						eEnquiryType = frmEnquiry.eEnquiryType.eMealGroupEnquiry
					Case 2
						' nowt
				End Select
			Case EposDatabase.cReportTotals.eNumReports.SURCHARGES, EposDatabase.cReportTotals.eNumReports.SURCHARGES_ALL
				eEnquiryType = frmEnquiry.eEnquiryType.eSurchargeEnquiry

		End Select
		Return eEnquiryType
	End Function

#End Region


#Region "Field Search"

#End Region


#Region "CRM"


#End Region

#Region "Promotions Check"


#End Region


#Region "Tray Recall"


#End Region


#Region "PALS Holder Validation"


#End Region

#Region "mPOS"


#End Region


    ''' <summary>
    ''' Runs a batch report built by RunBatchReport: szReportList holds one record per report,
    ''' each ended by Chr(3), of nine fields each ended by Chr(2) (report no, sequence, Z clear,
    ''' level, report type, offset, sub offset, offset 2, reset all). Each report goes on the view
    ''' with its line's own settings (title, hide qty, show total, show percent, hide section) at the
    ''' batch's level, through cReportTotals.BuildSingleReport for each chosen terminal, or for all
    ''' terminals when none is chosen and the batch selects none, else for this terminal. A Z clear
    ''' then zeroes that level of what was reported, and reset all that level of every report of
    ''' those terminals but the open tracks. The dummy record (report type 0) only carries the clear flags. The report
    ''' is then printed (its copies) or mailed as the batch's view asks; a failure comes back in
    ''' objKeyReturn.
    ''' </summary>
    Private Sub BuildReport(ByRef objTrans As cTransaction, ByVal objBatchReportsHeadRec As EposDatabase.cBatchReportsHeadRec, ByVal szReportList As String, ByVal arrReportTerminals As ArrayList,
                            ByVal bIncClocks As Boolean, ByVal eTimeZone As cReportTotals.cTimeBandArray.eBandIntervals, ByVal bNoTerminalSelection As Boolean,
                            ByRef objCurrentClerk As cClerkRec, ByRef objReportViewer As CustomControl.ReportView, ByVal bUnattended As Boolean, ByRef objKeyReturn As KEYRETURN_STRUCT)
        ' An empty list or a missing viewer returns at once, leaving objKeyReturn unchanged and
        ' printing nothing.
        If szReportList Is Nothing OrElse szReportList.Length = 0 OrElse objReportViewer Is Nothing Then Exit Sub
        Dim objThisEcr As cECRRec = gblOptions.cThisECR
        ' The viewer is cleared first, so the output holds only this batch's reports.
        objReportViewer.ClearReport()

        ' The terminals to report on; Nothing in the list stands for all terminals.
        Dim arrTerminals As New List(Of cECRRec)
        Dim bAllTerminals As Boolean = False
        ' Listed terminals that FindTerminal cannot resolve are dropped. If none resolve, no
        ' report is built, but the print or mail step below still runs.
        If arrReportTerminals IsNot Nothing AndAlso arrReportTerminals.Count > 0 Then
            For Each objTheTill As CustomControl.RoundedListview.RoundedListViewItem In arrReportTerminals
                Dim objEcr As cECRRec = cIRCFile.FindTerminal(objTheTill.ItemData, objThisEcr)
                If objEcr IsNot Nothing Then arrTerminals.Add(objEcr)
            Next
        ElseIf bNoTerminalSelection Then
            ' A Nothing entry makes each report build once with bAllTerminals set, and any clear
            ' for it uses terminal number 0.
            bAllTerminals = True
            arrTerminals.Add(Nothing)
        Else
            arrTerminals.Add(objThisEcr)
        End If

        Dim objTotals As New cReportTotals
        ' The closing Chr(3) leaves an empty last piece, which is skipped. Splitting a record on
        ' Chr(2) gives ten pieces for nine fields, the last one empty, so the length check passes
        ' for every packed record.
        For Each szRecord As String In szReportList.Split(Chr(3))
            If szRecord.Length = 0 Then Continue For
            Dim arrFields() As String = szRecord.Split(Chr(2))
            If arrFields.Length < 9 Then Continue For
            Dim bZClear As Boolean = cUtilities.StringToBool(arrFields(2))
            ' A level of 0 or below becomes 1.
            Dim iLevel As Integer = Math.Max(cUtilities.StringToInt(arrFields(3)), 1)
            Dim eReportType As cReportTotals.eNumReports = CType(cUtilities.StringToInt(arrFields(4)), cReportTotals.eNumReports)
            Dim bResetAll As Boolean = cUtilities.StringToBool(arrFields(8))
            ' The line as the report setup saved it; its offsets are the ones chosen for this run.
            Dim objDetRec As New cBatchReportsDetRec
            Dim objDet As New cBatchReportsDet
            ' The saved line is read again by ReportNo and ReportSeq for its display settings. If
            ' no row matches, the new record keeps its defaults, and only the type and offsets
            ' below are filled in.
            If objDet.Open("SELECT * FROM BatchReportsDet WHERE ReportNo = @p0 AND ReportSeq = @p1", True, cUtilities.StringToLong(arrFields(0)), cUtilities.StringToLong(arrFields(1))) AndAlso Not objDet.EOF Then
                objDetRec.InitFromDatabase(objDet)
            End If
            objDet.Close()
            ' The run's chosen offsets replace the saved ones, so a "-2" saved in setup never
            ' reaches BuildSingleReport.
            objDetRec.m_eReportType = eReportType
            objDetRec.m_lReportOffset = cUtilities.StringToLong(arrFields(5))
            objDetRec.m_lReportSubOffset = cUtilities.StringToLong(arrFields(6))
            objDetRec.m_lReportSubOffset2 = cUtilities.StringToLong(arrFields(7))

            ' Each line is built once per terminal, in line order and then terminal order. For
            ' example, 2 lines on 3 terminals give 6 builds on the same viewer.
            For Each objReportEcr As cECRRec In arrTerminals
                Dim iTerminal As Integer = 0
                If objReportEcr IsNot Nothing Then iTerminal = objReportEcr.EcrNo
                ' Report type 0, the dummy record, builds nothing and is not cleared itself; it
                ' can only drive the reset-all.
                If CInt(eReportType) > 0 Then
                    objTotals.BuildSingleReport(gblOptions.szAppPath, objCurrentClerk, objThisEcr, objDetRec, objThisEcr.BusinessDate, objReportViewer, eTimeZone, objReportEcr, bAllTerminals, iLevel)
                    ' Each report is zeroed right after it is built for that terminal, at the same
                    ' level and offsets, so a later line in the same batch for the same totals
                    ' reads the cleared figures.
                    If bZClear Then objTotals.ZeroSales(iTerminal, eReportType, objDetRec.m_lReportOffset, objDetRec.m_lReportSubOffset, objDetRec.m_lReportSubOffset2, iLevel)
                End If
                ' Reset-all zeroes every report type except TrackReport with all offsets at -1,
                ' for each terminal. It repeats for every packed record, since each record carries
                ' the same flags.
                If bZClear AndAlso bResetAll Then
                    ' The open tracks are no period's totals: they stay.
                    For Each eType As cReportTotals.eNumReports In [Enum].GetValues(GetType(cReportTotals.eNumReports))
                        If eType <> cReportTotals.eNumReports.TrackReport Then objTotals.ZeroSales(iTerminal, eType, -1, -1, -1, iLevel)
                    Next
                End If
            Next
        Next

        ' View types other than these leave objResult as constructed, and nothing is printed or
        ' mailed.
        Dim objResult As New KEYRETURN_STRUCT
        Select Case objBatchReportsHeadRec.m_eViewType
            Case cBatchReportsHead.eNumViewTypes.ePrint, cBatchReportsHead.eNumViewTypes.PRINT_ONLY, cBatchReportsHead.eNumViewTypes.POS_VIEW
                objResult = PrintReport(False, objBatchReportsHeadRec.PrintReportCopies, objReportViewer, objCurrentClerk)
            Case cBatchReportsHead.eNumViewTypes.eEMailed
                objResult = EmailReport(objBatchReportsHeadRec.EMailReportTo, objCurrentClerk, objReportViewer, False)
        End Select
        ' Only an error is copied back; a successful print or mail leaves objKeyReturn as
        ' RunBatchReport had it.
        If objResult.iRetCode = EngineEnums.eNumRetCode.ResultError Then
            objKeyReturn.iRetCode = objResult.iRetCode
            objKeyReturn.szText = objResult.szText
        End If
        ' The log line records the terminal count after unresolved terminals were dropped,
        ' together with the output step's text.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGeneral, "BuildReport Batch: " & objBatchReportsHeadRec.m_lReportNo & " Terminals: " & CStr(arrTerminals.Count) & " Unattended: " & CStr(bUnattended) &
                 " View: " & objBatchReportsHeadRec.m_eViewType.ToString & " " & objResult.szText)
    End Sub
End Class
