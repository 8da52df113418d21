' Background work for the point-of-sale engine: it posts queued sales files into the report-totals
' and cash-off-table databases, forwards saved receipts to the master terminal, resends failed
' track files, and starts the named worker threads that run the other polling and sending jobs.
' Every file job reads a folder under gblOptions.szAppPath and deletes or moves each file only
' after it has been handled, so an unhandled file stays on disk for the next pass. The jobs return
' at once when InactiveTimerEnabled is false, and the file loops stop early when
' m_bPostSales1ThreadRunning is cleared. Each thread starter does nothing unless Running is true,
' and it reports a failed start in a popup instead of throwing.
Option Strict Off
Option Explicit On

Imports System.IO
Imports EposDatabase
Imports EposComms
Imports EposWebComms
Imports System.Threading
Imports BioMetrics
Imports System.Windows.Forms
Imports System.Net.Mail
Imports EposDatabase.cReportTotals

Partial Public Class cEposEngine
	Inherits cEngineBase

	''' <summary>
	''' Drains the ReportTotals folder one file at a time and chooses the work by extension. TXT
	''' lines update report totals or cash-off tables and are copied to a stock-net file. JNL files
	''' are appended to the journal. CMD files are moved to SalesDataToSend. Other extensions, and
	''' files that DateFromFileName marks as non-sales, are deleted.
	''' </summary>
	Private Sub RecordSalesData()
		Dim strPath As String = gblOptions.szAppPath & "ReportTotals"
		Dim strFileName As String
		Dim alFiles As ArrayList
		Dim srTextStream As StreamReader = Nothing
		Dim strLine As String
		Dim strSplit() As String
		Dim enumType As cReportTotals.eNumReports
		Dim objReportRecord As New cReportTotals.cReportTotalsDatabaseRec
		Dim objCashOffRecord As New cCashOffTablesRec
		Dim iRetry As Integer
		Dim objReportTotalsDatabase As New cReportTotals
		Dim objCashOffTablesDatabase As New cCashOffTables
		Dim bGoToNextFile As Boolean = True
		Dim objStockNetWriter As cSalesFileWriter = Nothing
		Dim bWriteItem As Boolean = False
		Dim objResults As cReportTotals.cReturnedTotalsResult = Nothing

		If Not InactiveTimerEnabled Then
			Exit Sub
		End If

		' Files come back unsorted (eSortOrder.NONE), so the code below does not rely on the files
		' being in any order.
		alFiles = cUtilities.GetFiles(strPath, "*.*", clsCompareFileInfo.eSortOrder.NONE)
		If alFiles Is Nothing OrElse alFiles.Count = 0 Then Exit Sub

		cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_BACKGROUND_TASK, "In RecordSalesData = " & alFiles.Count)

		Dim strSalesFileEcrNo As String = String.Empty

		If Not gblOptions.cThisECR Is Nothing Then
			strSalesFileEcrNo = gblOptions.cThisECR.EcrNo
		End If

		Dim strSerialNo As String = String.Empty

		If Not gblOptions.objLicenceInfo Is Nothing Then
			strSerialNo = gblOptions.objLicenceInfo.PcSerialNo
		End If

		' Nothing in this method changes this flag, so the stock-net command and stock-net file
		' steps below run for every record.
		Dim bIsMasterDB As Boolean = True

		For Each strFileName In alFiles
			If Not strFileName Is Nothing Then
				' The stop flag is checked both before and after each file, so a shutdown request
				' takes effect between files and never in the middle of one.
				If Not m_bPostSales1ThreadRunning Then Exit For

				Dim DtFileResult As cDateFromFileResult
				' The business date, terminal number and session number taken from the file name
				' are passed on to every output written for this file.
				DtFileResult = DateFromFileName(strFileName)
				If Not DtFileResult.m_bNonSalesFile Then
					Select Case System.IO.Path.GetExtension(strFileName).ToUpper
						' Files with this extension are yielded past with Sleep(0). They are
						' neither read nor deleted, so they stay in the folder.
						Case ".{D}"
							Thread.Sleep(0)
						Case ".TXT"
							srTextStream = cUtilities.OpenFileStreamReader(strFileName)
							' If the file cannot be opened, the whole pass stops. This file and
							' every later one are left for the next call.
							If srTextStream Is Nothing Then
								Exit For
							End If
							Try
							Do
								Try
									' A read error is treated like end of file. The loop ends and
									' the file is then deleted.
									strLine = srTextStream.ReadLine
								Catch ex As Exception
									strLine = Nothing
								End Try
								If strLine Is Nothing Then
									Exit Do
								Else
									' Fields are separated by Chr(31). The first field is the
									' report type, and the whole array is passed to the record's
									' InitFromReportTotalsString.
									strSplit = strLine.Split(Chr(31))
									Try
										' A first field that is not numeric throws and becomes 0.
										' For example, a blank line gives the string "", which
										' fails the conversion, so the line is skipped.
										enumType = CType(strSplit(0), cReportTotals.eNumReports)
									Catch ex As Exception
										enumType = 0
									End Try
									If enumType <> 0 Then
										If enumType = cPosLinkDBEvent.RPT_CASH_OFF_TABLE Then
											' One cash-off record object is reused for every line.
											' Each call to InitFromReportTotalsString fills it
											' again from the current fields.
											objCashOffRecord.InitFromReportTotalsString(strSplit)
											' This is an upsert keyed on TransGUID. Single quotes
											' are doubled so the GUID stays a valid SQL literal;
											' for example, a'b becomes a''b. A new row gets its
											' TransGUID only when it is added, while all other
											' fields are written in both the add and edit cases.
											If objCashOffTablesDatabase.Open("Select * From CashOffTables Where TransGUID='" & Replace(objCashOffRecord.TransGUID, "'", "''") & "'", False) Then
												If objCashOffTablesDatabase.EOF Then
													objCashOffTablesDatabase.AddNew()
													objCashOffTablesDatabase.SetFields("TransGUID", objCashOffRecord.TransGUID)
												Else
													objCashOffTablesDatabase.Edit()
												End If
												objCashOffTablesDatabase.SetFields("TableNo", objCashOffRecord.TableNo)
												objCashOffTablesDatabase.SetFields("Covers", objCashOffRecord.Covers)
												objCashOffTablesDatabase.SetFields("TimeOn", objCashOffRecord.TimeOn)
												objCashOffTablesDatabase.SetFields("TimeOff", objCashOffRecord.TimeOff)
												objCashOffTablesDatabase.SetFields("TotalSale", objCashOffRecord.TotalSale)
												objCashOffTablesDatabase.SetFields("TotalMinutes", objCashOffRecord.TotalMins)
												objCashOffTablesDatabase.SetFields("OpenedClerkID", objCashOffRecord.ClerkCreated)
												objCashOffTablesDatabase.SetFields("FinalClerkID", objCashOffRecord.ClerkCashedOff)
												objCashOffTablesDatabase.SetFields("Ecr", objCashOffRecord.EcrCashedOff)
												objCashOffTablesDatabase.SetFields("BillNo", objCashOffRecord.BillNo)
												objCashOffTablesDatabase.SetFields("ItemCount", objCashOffRecord.ItemCount)
												objCashOffTablesDatabase.SetFields("TrackDesc", objCashOffRecord.TrackDesc)
												objCashOffTablesDatabase.Update()
											End If
											' Close runs even when Open failed, so the table
											' object is left closed before the next line.
											objCashOffTablesDatabase.Close()

											If bIsMasterDB Then
												' The stock-net command is built from the file's
												' date, terminal and session, with the record's
												' BackOfficeReplyString as its payload.
												CreateStockNetCommand(DtFileResult.m_dtBusDate, gblOptions.szAppPath, DtFileResult.m_iTerminalNo, cReportTotals.eNumStockNetCommands.CASHOFFTABLERECORD, objCashOffRecord.BackOfficeReplyString, DtFileResult.m_iSessionNo)
											End If
										Else
											objReportRecord.InitFromReportTotalsString(strSplit)
											' Up to four attempts; the loop stops at the first
											' result with an empty error string. After four
											' failures the error is logged and the line goes to a
											' new file of this one's date, terminal and session, for
											' a later pass to post; it goes to the stock file then.
											For iRetry = 1 To 4
												objResults = objReportTotalsDatabase.UpdateQtyVal(objReportRecord.ReportType, objReportRecord.TerminalNo, objReportRecord.ReportOffset, objReportRecord.SubReportOffset, objReportRecord.SubReportOffset2, objReportRecord.Quantity, objReportRecord.Value, objReportRecord.StockQuantity, objReportRecord.Weight)
												' When all four attempts fail, objResults holds the
												' error from the last attempt, which is logged
												' below.
												If objResults.m_szError.Length = 0 Then Exit For
											Next iRetry
											If objResults.m_szError.Length > 0 Then
												cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_BACKGROUND_TASK, "RecordSalesData UpdateQtyVal Failed: " & objResults.m_szError)
												objReportTotalsDatabase.WriteSalesData(gblOptions.szAppPath, New ArrayList From {objReportRecord}, DtFileResult.m_dtBusDate, DtFileResult.m_iTerminalNo, DtFileResult.m_iSessionNo)
												' The failed line goes to a new file and stock-net
												' output is skipped for it. This keeps the stock
												' file from reflecting totals that were not posted.
												Continue Do
											End If

											' The writer is opened only when the first line of
											' this file posts successfully. A file whose lines all
											' fail, or that holds only cash-off records, creates
											' no stock-net file.
											If bIsMasterDB AndAlso objStockNetWriter Is Nothing Then
												objStockNetWriter = New cSalesFileWriter(cSalesFileWriter.eNumType.STOCKNET, gblOptions.szAppPath, DtFileResult.m_dtBusDate, DtFileResult.m_iTerminalNo, DtFileResult.m_iSessionNo, "txt")
												objStockNetWriter.OpenFile()
											End If

											bWriteItem = True

											' For VAT-totals records at offset 2, the stock file
											' gets a copy of the record whose quantity, value,
											' stock quantity and weight come from what
											' UpdateQtyVal returned, rather than from the incoming
											' line.
											If objReportRecord.ReportType = cPosLinkDBEvent.RPT_VAT_TOTALS AndAlso objReportRecord.ReportOffset = 2 Then
												bWriteItem = False

												' The copy takes its report keys from the incoming
												' record but not its TerminalNo, so only the fields
												' set here are carried into StockNetFileString.
												If Not objStockNetWriter Is Nothing AndAlso Not objResults Is Nothing Then
													Dim objTempReportRec As New cReportTotals.cReportTotalsDatabaseRec
													objTempReportRec.ReportType = objReportRecord.ReportType
													objTempReportRec.ReportOffset = objReportRecord.ReportOffset
													objTempReportRec.SubReportOffset = objReportRecord.SubReportOffset
													objTempReportRec.SubReportOffset2 = objReportRecord.SubReportOffset2
													objTempReportRec.Quantity = objResults.m_dQty1
													objTempReportRec.Value = objResults.m_dValue1
													objTempReportRec.StockQuantity = objResults.m_dStockQty1
													objTempReportRec.Weight = objResults.m_dWeight1
													objStockNetWriter.WriteLine(objTempReportRec.StockNetFileString)
												End If
											End If

											If bWriteItem Then
												If Not objStockNetWriter Is Nothing Then
													objStockNetWriter.WriteLine(objReportRecord.StockNetFileString)
												End If
											End If
										End If
									End If
								End If
							Loop
							Finally
							' The reader and the writer are closed even when the loop throws. This
							' gives one stock-net file per TXT file, and the next file starts with
							' a fresh writer.
							cUtilities.CloseStreamReader(srTextStream)

							If Not objStockNetWriter Is Nothing Then
								objStockNetWriter.CloseFile()
								objStockNetWriter = Nothing
							End If
							End Try
							' Deletion happens only when the Try block finished normally. Lines
							' that failed to post are already safe in the new file written by
							' WriteSalesData.
							cUtilities.DeleteFile(strFileName)
						Case ".JNL"
							Dim bOK As Boolean
							' An empty journal file is counted as done without calling
							' AppendJournal.
							If cUtilities.Filesize(strFileName) = 0 Then
								bOK = True
							Else
								If Not DtFileResult.m_bNonSalesFile Then
									bOK = cJournalFile.AppendJournal(gblOptions.szAppPath, DtFileResult.m_dtBusDate, strFileName, gblOptions.cThisECR, bIsMasterDB, DtFileResult.m_iTerminalNo, DtFileResult.m_iSessionNo)
								Else
									bOK = True
								End If
								' If the append fails, the pass stops with this file still in
								' place, so it is retried on the next call and no journal data is
								' lost.
								If Not bOK Then
									Exit For
								End If
								cUtilities.DeleteFile(strFileName)
							End If

						Case ".CMD"
							Dim strDest As String = gblOptions.szAppPath & "SalesDataToSend\" & System.IO.Path.GetFileName(strFileName)
							' A failed move stops the pass and leaves the command file where it
							' is, to be moved on a later call.
							If cUtilities.MoveFileEx(strFileName, strDest) Then
							Else
								Exit For
							End If

						Case Else
							cUtilities.DeleteFile(strFileName)
							Exit Select
					End Select
				Else
					cUtilities.DeleteFile(strFileName)
				End If
			End If
			If Not m_bPostSales1ThreadRunning Then Exit For
		Next

		cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_BACKGROUND_TASK, "Out RecordSalesData")

	End Sub


	''' <summary>
	''' All the thread starters below follow the same pattern: they create the thread from its
	''' procedure, give it the caller's priority and a fixed name, and start it. The field keeps the
	''' last thread created.
	''' </summary>
	Public Sub StartHeartBeatThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_CheckUpdatesThread = New Thread(AddressOf CheckUpdatesThreadProc)
		m_CheckUpdatesThread.Priority = objThreadPriority
		m_CheckUpdatesThread.Name = "StartHeartBeatThread"
		Try
			m_CheckUpdatesThread.Start()
		Catch ex As Exception
			' The popup arguments are the same for every starter. Only the message text changes.
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start Check Updates Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub

	Public Sub StartCurrencyUpdateThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objCurrencyUpdatesThread = New Thread(AddressOf CurrencyUpdateThreadProc)
		m_objCurrencyUpdatesThread.Priority = objThreadPriority
		m_objCurrencyUpdatesThread.Name = "StartCurrencyUpdateThread"
		Try
			m_objCurrencyUpdatesThread.Start()
		Catch ex As Exception
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start Currency Updates Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub

	Public Sub StartPollWebOrdersThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objStartPollWebOrdersThread = New Thread(AddressOf PollWebOrdersProc)
		m_objStartPollWebOrdersThread.Priority = objThreadPriority
		m_objStartPollWebOrdersThread.Name = "StartPollWebOrdersThread"
		Try
			m_objStartPollWebOrdersThread.Start()
		Catch ex As Exception
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start PollWebOrdersThread Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub

	Public Sub StartKioskOrdersKPSendThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objKioskOrdersKPSendThread = New Thread(AddressOf SendKioskOrdersToKPProc)
		m_objKioskOrdersKPSendThread.Priority = objThreadPriority
		m_objKioskOrdersKPSendThread.Name = "StartKioskOrdersKPSendThread"
		Try
			m_objKioskOrdersKPSendThread.Start()
		Catch ex As Exception
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start KioskOrdersKPSendThread Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub


	Public Sub StartPollZapperThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objStartPollZapperThread = New Thread(AddressOf PollZapperProc)
		m_objStartPollZapperThread.Priority = objThreadPriority
		m_objStartPollZapperThread.Name = "PollZapperThread"
		Try
			m_objStartPollZapperThread.Start()
		Catch ex As Exception
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start PollZapperThread Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try

	End Sub

	Public Sub StartPollCheckinsThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objStartPollCheckinsThread = New Thread(AddressOf PollCheckinsProc)
		m_objStartPollCheckinsThread.Priority = objThreadPriority
		m_objStartPollCheckinsThread.Name = "PollCheckinsThread"
		Try
			m_objStartPollCheckinsThread.Start()
		Catch ex As Exception
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start PollCheckins Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try

	End Sub

	''' <summary>
	''' This does not stop a thread directly. It calls AbortConnections on the web order service and
	''' does nothing when no service has been created.
	''' </summary>
	Public Sub StopPollWebOrdersThread()
		If Me.m_objWebOrderService Is Nothing Then Exit Sub

		m_objWebOrderService.AbortConnections()

	End Sub


	''' <summary>
	''' Unlike most starters, this one writes a log entry before starting the thread. If the start
	''' fails, it logs the exception at NOTIFY level and also shows the popup.
	''' </summary>
	Public Sub StartPostingThread1(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objPostSalesThread1 = New Thread(AddressOf PostSalesData1)
		m_objPostSalesThread1.Priority = objThreadPriority
		m_objPostSalesThread1.Name = "StartPostingThread1"

		cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_BACKGROUND_TASK, "PostSalesData1 Start")

		Try
			m_objPostSalesThread1.Start()
		Catch ex As Exception
			cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_BACKGROUND_TASK, "PostSalesData1 Thread Start Ex: " & ex.Message, EposDatabase.cLog.SeverityLevel.NOTIFY)
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start PostSales Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub

	Public Sub StartLiveStoreSendThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objLiveStoreSendThread = New Thread(AddressOf SendLiveStoreFiles)
		m_objLiveStoreSendThread.Priority = objThreadPriority
		m_objLiveStoreSendThread.Name = "LiveStoreSendThread"

		Try
			m_objLiveStoreSendThread.Start()
		Catch ex As Exception
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start LiveStoreSend Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub

	''' <summary>
	''' Each sender that exists is started on the folder cSalesFileWriter uses for its type, with
	''' its own extensions and log type. Senders that have not been created are skipped, and no
	''' Running check applies to them individually beyond the one above.
	''' </summary>
	Public Sub StartFileSendThreads(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		If Not Me.m_objThankQFileSender Is Nothing Then
			Me.m_objThankQFileSender.StartThread(gblOptions.szAppPath, cSalesFileWriter.GetFolder(cSalesFileWriter.eNumType.THANKQ), "txt", LOGTYPE_THANKQ_FILE_SEND, objThreadPriority, "Submit", 0)
		End If
		If Not Me.m_objPlaytechNeonFileSender Is Nothing Then
			Me.m_objPlaytechNeonFileSender.StartThread(gblOptions.szAppPath, cSalesFileWriter.GetFolder(cSalesFileWriter.eNumType.PLAYTECH_NEON), "txt", LOGTYPE_PLAYTECH_NEON_FILE_SENDER, objThreadPriority, "Submit", 0)
		End If
		If Not Me.m_objAtreemoFileSender Is Nothing Then
			Dim alExtensions As New ArrayList
			alExtensions.Add("v1")
			alExtensions.Add("v2")
			alExtensions.Add("txt")
			' The Atreemo sender reads the PLAYTECH_VOUCHER folder, picks up three extensions, and
			' passes "Failed" rather than "Submit".
			Me.m_objAtreemoFileSender.StartThread(gblOptions.szAppPath, cSalesFileWriter.GetFolder(cSalesFileWriter.eNumType.PLAYTECH_VOUCHER), alExtensions, LOGTYPE_ATREEMO_FILE_SENDER, objThreadPriority, "Failed", 0)
		End If
		If Not Me.m_objEagleEyeSender Is Nothing Then
			Dim alExtensions As New ArrayList
			alExtensions.Add("set")
			alExtensions.Add("stamp")
			' The Eagle Eye sender handles the set and stamp extensions and is the only sender
			' given 2 as its last argument.
			Me.m_objEagleEyeSender.StartThread(gblOptions.szAppPath, cSalesFileWriter.GetFolder(cSalesFileWriter.eNumType.EAGLEEYE), alExtensions, LOGTYPE_EAGLE_EYE_FILE_SETNDER, objThreadPriority, "Failed", 2)
		End If
	End Sub


	Public Sub StartSendFailedVouchersThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objSendFailedVouchersThread = New Thread(AddressOf SendFailedWebVouchersProc)
		m_objSendFailedVouchersThread.Priority = objThreadPriority
		m_objSendFailedVouchersThread.Name = "SendFailedWebVouchersProc"

		cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_PRINT_MESSAGE, "StartSendFailedVouchersThread Start")

		Try
			m_objSendFailedVouchersThread.Start()
		Catch ex As Exception
			cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_PRINT_MESSAGE, "StartSendFailedVouchersThread Thread Start Ex: " & ex.Message, EposDatabase.cLog.SeverityLevel.NOTIFY)
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start StartSendFailedVouchersThread Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub


	Public Sub StartSendFailedHttpRequests(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objSendFailedHttpRequestsThread = New Thread(AddressOf SendFailedHttpRequestsProc)
		m_objSendFailedHttpRequestsThread.Priority = objThreadPriority
		m_objSendFailedHttpRequestsThread.Name = "StartSendFailedHttpRequests"

		cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_PRINT_MESSAGE, "StartSendFailedHttpRequests Start")

		Try
			m_objSendFailedHttpRequestsThread.Start()
		Catch ex As Exception
			cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_PRINT_MESSAGE, "StartSendFailedHttpRequests Thread Start Ex: " & ex.Message, EposDatabase.cLog.SeverityLevel.NOTIFY)
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start StartSendFailedHttpRequests Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub


	Public Sub StartPostingThread2(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		m_objPostSalesThread2 = New Thread(AddressOf PostSalesData2)
		m_objPostSalesThread2.Priority = objThreadPriority
		m_objPostSalesThread2.Name = "StartPostingThread2"

		cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_PRINT_MESSAGE, "PostSalesData2 Start")

		Try
			m_objPostSalesThread2.Start()
		Catch ex As Exception
			cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_PRINT_MESSAGE, "PostSalesData2 Thread Start Ex: " & ex.Message, EposDatabase.cLog.SeverityLevel.NOTIFY)
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start PostSales Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub


	Public Sub StartFailedTracksThread(ByVal objThreadPriority As ThreadPriority)
		If Not Running Then Exit Sub

		' The flag must be set before Start. If it were set afterwards, the new thread could read
		' False and leave its loop at once.
		m_bFailedTrackDataThreadRunning = True
		m_FailedTracksThread = New Thread(AddressOf SendFailedTrackData)
		m_FailedTracksThread.Priority = objThreadPriority
		m_FailedTracksThread.Name = "StartFailedTracksThread"
		Try
			m_FailedTracksThread.Start()
		Catch ex As Exception
			SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start FailedTracks Thread") & vbNewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
		End Try
	End Sub

	''' <summary>
	''' Resends failed track files while the flag is set, only while InactiveTimerEnabled. In local
	''' mode it waits 5 seconds between passes, otherwise 10.
	''' </summary>
	Private Sub SendFailedTrackData()
		Dim objTracking As New cTracking
		' The loop does one pass, then waits. After the flag is cleared, the current pass and any
		' wait in progress finish before the loop ends.
		While m_bFailedTrackDataThreadRunning
			If InactiveTimerEnabled Then
				objTracking.SendAnyFailedTrackFiles(gblOptions.cThisECR, True, gblOptions.szAppPath)
			End If
			' The flag is checked again here so that a stop request made during the send skips the
			' wait.
			If m_bFailedTrackDataThreadRunning Then
				If gblOptions.bSystemInLocalMode Then
					WaitSeconds(5)
				Else
					WaitSeconds(10)
				End If
			End If
		End While
		' Disconnect runs only after the loop ends, so the cTracking object is reused across
		' passes for the life of the thread.
		objTracking.Disconnect()
	End Sub

	''' <summary>
	''' Sends each saved receipt file in SendReceiptToMaster to the master terminal over a single
	''' TCP client. A file is deleted only after the master accepts it, and the first file that is
	''' not sent stops the pass.
	''' </summary>
	Private Sub SendReceiptsToMaster()
		Dim strPath As String = gblOptions.szAppPath & "SendReceiptToMaster"
		Dim strFileName As String
		Dim alFiles As ArrayList

		If Not InactiveTimerEnabled Then
			Exit Sub
		End If

		If gblOptions.cThisECR Is Nothing Then
			Exit Sub
		End If

		' The master must be known, have a positive terminal number and have an IP address before
		' any connection is tried.
		If cTracking.MasterTerminal Is Nothing OrElse cTracking.MasterTerminal.EcrNo <= 0 OrElse cTracking.MasterTerminal.IPAddress.Length = 0 Then
			Exit Sub
		End If

		alFiles = cUtilities.GetFiles(strPath, "*.*", clsCompareFileInfo.eSortOrder.NONE)
		' The number of files waiting is published in gblOptions.iSendReceiptToMasterCount before
		' the pass and refreshed after it.
		gblOptions.iSendReceiptToMasterCount = alFiles.Count
		If gblOptions.iSendReceiptToMasterCount > 0 Then
			cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_BACKGROUND_TASK, "In SendReceiptToMaster Files = " & gblOptions.iSendReceiptToMasterCount)
			' One client serves the whole pass. It connects on first use and connects again if a
			' later check finds it disconnected.
			Dim objClient As New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
			Dim bGoodToDelete As Boolean = False
			Dim strError As String = String.Empty
			For Each strFileName In alFiles
				bGoodToDelete = False
				If Not strFileName Is Nothing Then
					Select Case System.IO.Path.GetExtension(strFileName).ToUpper
						' This extension leaves bGoodToDelete false, so the pass stops when it
						' reaches such a file.
						Case ".{D}"
						Case Else
							If cUtilities.Filesize(strFileName) = 0 Then
								bGoodToDelete = True
							Else
								Dim objPrintDocument As New cPrintDocument
								' A file that does not load as a print document is not sent.
								' bGoodToDelete stays false and the pass stops.
								If objPrintDocument.Load(strFileName) Then
									Dim stream As FileStream = cUtilities.OpenFileStream(strFileName)
									If Not stream Is Nothing Then
										If Not objClient.Connected Then
											' If the connection fails, Connected stays false and
											' the file is not sent.
											objClient.Connect(cTracking.MasterTerminal, False, 16000)
										End If
										If objClient.Connected Then
											' The receipt content is streamed together with the
											' transaction details from the loaded document. Only
											' the m_bSent flag of the result decides whether the
											' file may be deleted.
											bGoodToDelete = objClient.SaveReceipt(stream, objPrintDocument.ClerkIDPrinted, objPrintDocument.BusinessDate, objPrintDocument.TransactionNo, objPrintDocument.TransactionPos, objPrintDocument.TransactionType, objPrintDocument.TransactionOffset, objPrintDocument.SaleTotal, objPrintDocument.TrackName, objPrintDocument.TransactionGUID, objPrintDocument.MainMedia, objPrintDocument.DiscountTotal).m_bSent
										End If
									End If
									' The stream is closed before the delete below, so the file is
									' no longer held open when it is removed.
									cUtilities.CloseFileStream(stream)
								End If
							End If
					End Select
					' The pass stops at the first failure. This file and all later ones stay in
					' the folder for the next call.
					If Not bGoodToDelete Then Exit For
					cUtilities.DeleteFile(strFileName)

					' Two flags can end the pass between files: the engine's m_bRunning and the
					' posting-thread flag checked below.
					If Not m_bRunning Then Exit For
				End If
				If Not m_bPostSales1ThreadRunning Then Exit For
			Next
			' The client is disconnected once, at the end of the pass, whatever the number of
			' files sent.
			objClient.Disconnect()
			cEpos.Log(gblOptions.szAppPath, cEpos.LOGTYPE_BACKGROUND_TASK, "Out SendReceiptToMaster")
			alFiles = cUtilities.GetFiles(strPath, "*.*", clsCompareFileInfo.eSortOrder.NONE)
			gblOptions.iSendReceiptToMasterCount = alFiles.Count
		End If
	End Sub

End Class
