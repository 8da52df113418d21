' Runs the till's end-of-day close for one business date and moves the terminal on to the next
' day. DoEndOfDayProc marks the terminal's stored business day as the next date. Only if that
' update succeeds does it post and record the day's sales, run end-of-day on each attached
' interface, print reports and clear daily data. It then sets the new date and session, and runs
' the backup and housekeeping steps. The journal reset always runs afterwards, and a PC restart is
' made only after the menu export and backup have finished. The file also holds helpers for bonus
' loyalty offers, the screen saver timeout, the current clerk ID and the track master cleanup.
Option Strict Off
Option Explicit On

Imports ZXing.Aztec
Imports System.data.SqlClient
Imports System.Net.Mail
Imports System.ServiceProcess
Imports EposDatabase
Imports EposDatabase.cDatabaseKeys
Imports EposDatabase.cReportTotals
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cPopupCheckBox
Imports CustomControl.cLabelRelay
Imports SoapApis.EPOSSoap

Imports PosLink.mainModule
Imports PosLink.cEposApisEngine
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cDatabaseKeys.GetValue
Imports CustomControl.CustomJournal
Imports SoapApis.BookingDiary

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Returns ResultOK, or ResultError with a message when the terminal config row cannot be found
    ''' or updated. Catch-up runs (bIsCatchupProc) record the missed day but skip the steps that
    ''' reset counters or touch devices. Boot runs and button runs also skip some interface calls
    ''' and all of the maintenance steps.
    ''' </summary>
    Private Function DoEndOfDayProc(ByRef objLabel As Label, ByRef objTrans As cTransaction, ByVal bFromBoot As Boolean,
                                    ByVal dtCurrentBusDate As Date, ByVal bFromEODButton As Boolean,
                                    ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean,
                                    ByVal bIsCatchupProc As Boolean, ByRef objRearDisplay As cRearDisplay, ByVal iSessionNo As Integer,
                                    ByRef objThisECR As cECRRec) As KEYRETURN_STRUCT

        Dim objResult As KEYRETURN_STRUCT

        objResult = New KEYRETURN_STRUCT
        objResult.iRetCode = eNumRetCode.ResultOK
        objResult.szText = String.Empty

        ' When ManualEOD.txt exists in the app folder, only a press of the EOD button can close
        ' the day. Automatic and boot calls return OK here with no change to the date.
        If bFromEODButton = False AndAlso cUtilities.FileExists(gblOptions.szAppPath & "ManualEOD.txt") Then
            'can skip EOD
            Return objResult

        End If

        Dim bRestartPC As Boolean = False
        ' Updates the last-active time first, so the inactivity logic does not count the time
        ' spent inside the close.
        SetLastActiveDateTime()

        UpdateControlText(objLabel, cUsrTxt.Txt("Performing EOD For:") & " " & cUtilities.FormatDateString(dtCurrentBusDate, False, "/"))

        ' Open transactions are completed before anything is totalled, so that their sales fall in
        ' the day being closed. A crash here is logged and the close goes on.
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AutoCompleteOpenTransGlobal) = True Then
            Try
                CompleteOpenTransactions(dtCurrentBusDate, objThisECR, gblOptions.szAppPath)
            Catch Ex As Exception
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Crash In CompleteOpenTransactions EX: " & Ex.Message, cLog.SeverityLevel.MsgBox)
            End Try

        End If


        Dim szBackupDesc As String = String.Empty

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "In DoEndOfDayProc For Date: " & cUtilities.FormatDateString(dtCurrentBusDate, False, "/") & " IsCatchupProc: " & bIsCatchupProc & " FromBoot: " & bFromBoot & " FromEODButton: " & bFromEODButton)
        ' The close always moves forward exactly one day. Steps that clean up or set up for the
        ' new day use dtNewBusDate, and steps that report on the day being closed use
        ' dtCurrentBusDate.
        Dim dtNewBusDate As Date = dtCurrentBusDate.AddDays(1)

        Dim bUpdateResult As Boolean = False

        'This flags up to The PC that the poslink app is running again
        'So does not need to restart
        Dim objTerminalConfig As New cTerminalConfig

        ' Storing BusinessDay as the next date is what commits the close. If the row is not found
        ' or Update fails, bUpdateResult stays False and the whole close is skipped in favour of
        ' the error branch.
        If objTerminalConfig.Find("", False) = True Then
            objTerminalConfig.Edit()
            objTerminalConfig.SetFields("LastEndOfDay", DateTime.Now)
            objTerminalConfig.SetFields("BusinessDay", dtNewBusDate)
            bUpdateResult = objTerminalConfig.Update()

        End If

        objTerminalConfig.Close()
        objTerminalConfig = Nothing

        Dim objBackup As cMakeBackup = Nothing

        If bUpdateResult = True Then
            Dim szDayToReport As String = String.Empty
            ' szDayToReport names the closed day in the user's language and is used only as the
            ' description of the daily backup.
            Select Case dtCurrentBusDate.DayOfWeek

                Case DayOfWeek.Monday
                    szDayToReport = cUsrTxt.Txt("Monday")

                Case DayOfWeek.Tuesday
                    szDayToReport = cUsrTxt.Txt("Tuesday")

                Case DayOfWeek.Wednesday
                    szDayToReport = cUsrTxt.Txt("Wednesday")

                Case DayOfWeek.Thursday
                    szDayToReport = cUsrTxt.Txt("Thursday")

                Case DayOfWeek.Friday
                    szDayToReport = cUsrTxt.Txt("Friday")

                Case DayOfWeek.Saturday
                    szDayToReport = cUsrTxt.Txt("Saturday")

                Case DayOfWeek.Sunday
                    szDayToReport = cUsrTxt.Txt("Sunday")


            End Select

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Record Sales Data Start For: " & cUtilities.FormatDateString(dtCurrentBusDate, False, "/"))
            Dim objSalesHistory As New cSalesHistory

            ' The sales files still waiting in ReportTotals are posted before the totals are read. The posting thread
            ' (RecordSalesData) posts only while no key is being handled, so it is let run, and woken, for the wait.
            Dim bInactiveTimerEnabled As Boolean = InactiveTimerEnabled
            InactiveTimerEnabled = True
            m_bBreakWait1 = True
            ' The pending-sales wait runs with the inactive timer forced on, and the timer's
            ' earlier state is put back straight after.
            WaitForPendingSalesWrite(10 * 2)
            InactiveTimerEnabled = bInactiveTimerEnabled

            Dim objTotals As New cReportTotals
            ' Both totals are read before RecordSales runs and are kept for LogEOD later. The EOD
            ' log therefore records the PLU and media totals as they stood when the day was
            ' closed.
            Dim decTotalPLU As Decimal = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Plu, -1, -1, -1, 4)
            Dim decTotalMedia As Decimal = objTotals.GetSalesTotal(-1, cReportTotals.eNumReports.Cash, -1, -1, -1, 4)

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Record Sales Data Total PLU: " & decTotalPLU & " MEDIA: " & decTotalMedia & " For: " &
                     cUtilities.FormatDateString(dtCurrentBusDate, True, "/"))

            Dim objResultSales As cSalesHistory.cRecordSalesResult = objSalesHistory.RecordSales(dtCurrentBusDate, gblOptions.szAppPath, cLog.eLogType.Interfaces,
                                                                                                 gblOptions.objLicenceInfo.m_lLicenceNo, GetOption.CompanyCode, GetOption.LocationCode,
                                                                                                 objThisECR.EcrNo,
                                                                                                 gblOptions.szVersionString)

            ' A sales recording error does not stop the close. The message box closes itself after
            ' 60 seconds, even on unattended runs.
            If objResultSales.m_bError = True Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Record Sales Data Error: " & objResultSales.m_szError)
                SafeShowMsgBox("Reset Sales Error", objResultSales.m_szError, 60, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

            End If

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Record Sales Data End For: " & cUtilities.FormatDateString(dtCurrentBusDate, False, "/"))

            ' The disk space check and the EFT info step run only on a live close. The EFT step is
            ' also skipped on small devices.
            If bIsCatchupProc = False Then

                CheckFreeDiskSpace(10)

                If m_eDeviceMode <> enumDeviceMode.eSmallDevice Then
                    EFTInfo_Function(Nothing, Nothing, Nothing, objKeyEventArgs, objCurrentClerk, bFromBoot)
                End If
            End If

            ' Fiscal end-of-day runs whenever a fiscal engine exists. Its error box appears only
            ' on attended runs and closes itself after 30 seconds.
            If Nothing IsNot m_objFiscalEngine Then

                Dim objResultFiscal As cRetailForceRequests.cGetEodResult = m_objFiscalEngine.EndOfDay(gblOptions.szAppPath, dtCurrentBusDate, objCurrentClerk)
                If bUnattended = False AndAlso objResultFiscal.m_bError = True Then
                    SafeShowMsgBox("Fiscal Eod Error", objResultFiscal.m_szError, 30, "OK", "", "", "", frmPopupBase.eButtonSelected.eButton1)

                End If



            End If


            ' The return value is a count of removed track rows, and it is 0 on terminals that are
            ' not the tracking master. It is logged only when something was removed.
            Dim lResult As Long = CleanUpTrackMaster()

            If lResult > 0 Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Tracks, "Tracks Cleaned at EOD: " & lResult, cLog.SeverityLevel.MsgBoxAndLog)
            End If

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Send Tracks Start")
            SendOpenTracksToStockNetAtEOD(dtCurrentBusDate, objThisECR)

            ' This report definition is built now but used later by BuildSingleReport to print the
            ' Open Tracks report into the journal. The -1 offsets are passed through as given.
            Dim objReportDetRec As New cBatchReportsDetRec
            objReportDetRec.m_szReportDesc = cUsrTxt.Txt("Open Tracks")
            objReportDetRec.m_lReportOffset = -1
            objReportDetRec.m_lReportSubOffset = -1
            objReportDetRec.m_lReportSubOffset2 = -1
            objReportDetRec.m_eReportType = cReportTotals.eNumReports.TrackReport
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Send Tracks End")

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Bill Lodge EOD Start")

            ' The chip and pin form is created in setup mode only to run its end-of-day for the
            ' closed date, and it is disposed straight after.
            Dim objChipPin As New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eChipPinSetup, cOciusReport.eOciusReports.ePrintNone, Nothing, Nothing, False, objThisECR.EcrNo, Nothing, "", Nothing, False, Nothing, objThisECR, False, False, dtNewBusDate, GetOption.LocationCode, Nothing, Me)
            objChipPin.EndOfDay(dtCurrentBusDate)
            objChipPin.Dispose()

            If m_objILinkServer IsNot Nothing Then
                m_objILinkServer.EndOfDay(dtCurrentBusDate)
            End If

            If m_objDrinksExchange IsNot Nothing Then
                m_objDrinksExchange.EndOfDay(dtCurrentBusDate)
            End If

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Bill Lodge EOD End")

            Try

                Dim objReportView As New ReportView
                objReportView.Width = gblOptions.ScreenRect.Width

                ' The inner Try keeps a failure in the Open Tracks report from stopping the batch
                ' report. The outer Try catches failures from the batch report and the view.
                Try
                    If objTotals.BuildSingleReport(gblOptions.szAppPath, objCurrentClerk, objThisECR, objReportDetRec, dtCurrentBusDate, objReportView, GetOption.m_eReportTimeZone, objThisECR, False) = True Then
                        cPrinting.SaveReportToJournal(objReportView, Nothing, objThisECR)

                    End If

                Catch ex As Exception
                    DoAssert(ex)
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Tracks, "BuildSingleReport Exception: " & ex.Message, cLog.SeverityLevel.MsgBox)

                End Try

                ' The batch report runs only when a batch report number above zero is configured,
                ' and it reuses the same report view.
                If GetOption.m_lBatchReportToRunAtEOD > 0 Then
                    SafeRunEODBatchReport(objReportView, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR)

                End If

                objReportView.Dispose()
                objReportView = Nothing

            Catch ex As Exception
                DoAssert(ex)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Tracks, "SafeRunEODBatchReport Exception: " & ex.Message, cLog.SeverityLevel.MsgBox)

            End Try


            ' On a run that is not from boot, these interfaces get end-of-day for the closed date.
            ' The XML senders get a second call with the new date further down on live runs, so on
            ' a normal close each sender is called once for each of the two dates.
            If bFromBoot = False Then
                If m_objResInterface IsNot Nothing Then
                    m_objResInterface.EndOfDay(dtCurrentBusDate)
                End If

                If m_objXMLSender_1 IsNot Nothing Then
                    m_objXMLSender_1.EndOfDay(dtCurrentBusDate)
                End If

                If m_objXMLSender_2 IsNot Nothing Then
                    m_objXMLSender_2.EndOfDay(dtCurrentBusDate)
                End If

            End If

            ' Both kiosk interfaces receive the new business date, not the closed one.
            If m_objAcrelecKiosk IsNot Nothing Then
                m_objAcrelecKiosk.EndOfDay(gblOptions.szAppPath, dtNewBusDate)
            End If

            If m_objOciusFileMonitor IsNot Nothing Then
                m_objOciusFileMonitor.CleanUpFiles()

            End If

            If m_objGenericKiosk IsNot Nothing Then
                m_objGenericKiosk.EndOfDay(gblOptions.szAppPath, dtNewBusDate)

            End If

            Dim objMenu As New cInstoreOrders
            objMenu.EndOfDay(gblOptions.szAppPath, dtCurrentBusDate)

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "LogEOD Start")
            ' Writes the EOD log using the totals captured before sales were recorded, together
            ' with the session number that was passed in.
            LogEOD(dtCurrentBusDate, objCurrentClerk, decTotalPLU, decTotalMedia, iSessionNo)
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "LogEOD End")


            ' From here on the terminal works in the new day. The ECR's business date is moved on
            ' and the session counter starts again at 1, creating the session object if it does
            ' not exist yet.
            objThisECR.BusinessDate = dtNewBusDate

            If m_objSession IsNot Nothing Then
                m_objSession.SetSessionNo(1)
            Else
                m_objSession = New cSession(gblOptions.szAppPath)
                m_objSession.SetSessionNo(1)
            End If

            ' iSessionNo is passed by value, so this refresh affects only the SendSales call below
            ' and not the caller.
            iSessionNo = GetCurrentSession

            UpdateBusinessDate()

            'Reset the daily Gross Turnover
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PLU_SENDGT1ASGT2) = True Then
                objTotals.ResetGT2(0)
            Else
                objTotals.SendSales(dtNewBusDate, gblOptions.szAppPath, cReportTotals.eNumReports.Sales, 2, 0, 0, objThisECR.EcrNo, iSessionNo)
            End If

            Dim objTracking As New cTracking()

            ' The cash sales rows for the closed day are summed into decInvoicedTotal. This total
            ' is used only for the Kitchen Brains summary.
            Dim liSalesList As List(Of cSalesHistory.GetSalesResult) = objTracking.GetSalesTotals(gblOptions.szAppPath, objThisECR, cReportTotals.eNumReports.Cash, -1, -1, -1, -1, dtCurrentBusDate)
            objTracking.Disconnect()

            Dim decInvoicedTotal As Double = 0

            For Each objRec As cSalesHistory.GetSalesResult In liSalesList
                decInvoicedTotal += objRec.m_dTotalValue
            Next

            Dim objKB As New cInterfaces()
            Dim objKBInterface As cInterfaces.cKitchenBrainsInterface

            objKBInterface = objKB.GetInterFace(cInterfaces.eInterfaceType.KitchenBrains)

            ' The Kitchen Brains summary is sent only when a URL is configured. An empty URL skips
            ' it.
            If Not objKBInterface.URL.Length = 0 Then
                Dim objSaleSummary As New cKitchenBrainsRequests.SaleSummaryRec
                objSaleSummary.DateAndTime = dtCurrentBusDate
                objSaleSummary.Currency = BaseCurrency
                objSaleSummary.SiteName = GetOption.LocationCode
                objSaleSummary.ChainName = GetOption.CompanyCode
                objSaleSummary.SalesTotal = decInvoicedTotal

                Dim objSendEvent As New cKitchenBrainsRequests.SendEvent(gblOptions.szAppPath, objKBInterface.URL, objKBInterface.TimeOut, True)
                objSendEvent.StartEndOfDay(objSaleSummary)

            End If


            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "ReceiptHistory Start")

            Dim oReceiptHis As New EposDatabase.cReceiptHistory
            ' Receipt history is trimmed against the new business date with a 365-day window. The
            ' slower check for invalid records is skipped on low spec machines.
            oReceiptHis.RemoveHistoryDays(dtNewBusDate, gblOptions.szAppPath, 365)

            If gblOptions.bLowSpecMachine = False Then
                oReceiptHis.DeleteInvalidRecords(gblOptions.szAppPath, Nothing)
            End If

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "ReceiptHistory End")

            Dim objTblBooking As New EposDatabase.cTableBookings()
            objTblBooking.Purge(dtNewBusDate)

            ' Everything in this block resets daily counters or state that belongs to the live
            ' day. It is skipped on catch-up runs so that a replayed past day does not clear the
            ' current day's numbers.
            If bIsCatchupProc = False Then

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "ResetNumbers")
                ' The transaction ID counter starts again at 1 for the new day. The other daily
                ' numbers are reset a few steps below.
                Call New EposDatabase.cControl().UpDateNextNo(EposDatabase.cControl.ControlTypes.eTransactionId, 1)

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "ClearCompleteWebOrders")
                ClearCompleteWebOrders(dtNewBusDate)

                Dim objControl As New EposDatabase.cControl()
                objControl.ResetDailyNextNos()

                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EODSwitchesOffClockInBookingStation) = True Then
                    ClearStockCountDowns(True)
                End If

                If m_obj5LoyaltyRandomCodes IsNot Nothing Then
                    m_obj5LoyaltyRandomCodes.Reset()
                End If

                objTracking.ResetRandomCodes(gblOptions.szAppPath, "5Loyalty", objThisECR, True)
                objTracking.ResyncBackupTracks(gblOptions.szAppPath)
                objTracking.Disconnect()

                ' With EODsRemoveAccessKey set, clerks who have any of the four restriction
                ' columns above zero are found, and all four of those columns are then set to
                ' zero. For example, a clerk with only CashDrawer=2 ends up with all four at 0.
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EODsRemoveAccessKey) = True Then
                    Dim objClerks As New EposDatabase.cClerk()
                    Dim liClerk As New ArrayList

                    ' IDs are collected while the recordset is read. The updates are made only
                    ' after Close, so the rows are not changed while the open recordset is still
                    ' reading them.
                    If objClerks.Open("Select * From Clerks", False) Then

                        Do Until objClerks.EOF = True

                            Dim bInsert As Boolean = False

                            If objClerks.LongValue("OnlyAllowedOnEcr") > 0 Then
                                bInsert = True
                            End If

                            If objClerks.LongValue("OnlyAllowedOnPosLocation") > 0 Then
                                bInsert = True
                            End If

                            If objClerks.LongValue("CashDrawer") > 0 Then
                                bInsert = True
                            End If

                            If objClerks.LongValue("PaymentOnlyOnECR") > 0 Then
                                bInsert = True
                            End If

                            If bInsert = True Then
                                liClerk.Add(objClerks.LongValue("ID"))
                            End If

                            objClerks.MoveNext()
                        Loop



                    End If
                    objClerks.Close()

                    For Each Id As Long In liClerk
                        objClerks.Execute("UPDATE Clerks SET OnlyAllowedOnEcr=0,OnlyAllowedOnPosLocation=0,CashDrawer=0,PaymentOnlyOnECR=0 WHERE ID=" & Id, True)
                    Next


                End If

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "DeleteRedirector")

                ' Printer redirectors for both the receipt and the kitchen printer types are
                ' removed at the close.
                cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.eReceipt)
                cKPKVOptions.DeleteRedirector(gblOptions.szAppPath, cKPKVOptions.ePrinterRecType.eKitchen)

                ClearTransactionsHistory()

            End If

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "SendSales")

            ' The KV monitor reset and the backup are skipped on small devices. The backup is also
            ' skipped when bNoBackup is set.
            If gblOptions.eDeviceMode <> enumDeviceMode.eSmallDevice Then

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "ResetKVMonitors")
                ResetKVMonitors(dtCurrentBusDate)

                If gblOptions.bNoBackup = False Then

                    ' objBackup is kept outside the If so that a restart later can wait for this
                    ' backup to finish.
                    objBackup = New cMakeBackup(gblOptions.szAppPath, True)
                    objBackup.Start(cUsrTxt.Txt("Daily Backup For") & " " & szDayToReport, True, True, String.Empty)
                End If

            End If

            ' On a live close only, the .NET Core APIs are set up again with no label or splash
            ' screen. The licence file is checked, and stored offline card transactions are sent
            ' for each EFT device that asks for them at EOD.
            If bIsCatchupProc = False Then

                Dim objLabelRelay As Label = Nothing
                Dim objNewSplashScreen As EposSplashScreen = Nothing
                InitNETCoreApis(objLabelRelay, objNewSplashScreen)

                If m_eDeviceMode <> enumDeviceMode.eSmallDevice Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "CheckLicenceFile")
                    CheckLicenceFile(True)

                    Dim objBankCards As New cEFTDevices()
                    Dim liBankCards As ArrayList = objBankCards.GetAllDevices()

                    If liBankCards IsNot Nothing Then
                        For Each objDevice As cEFTDeviceRec In liBankCards

                            If objDevice Is Nothing = False AndAlso objDevice.SendOffLineTransactionsAtBootEOD = True Then
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces,
                                         "SendOffLineTransactionsAtBootEOD")

                                SendOffLineTransactions(True, Nothing, False, objDevice, objCurrentClerk, objKeyEventArgs, True)

                            End If
                        Next
                    End If
                End If

                ' The kiosk menu export and the advanced PLU stock end-of-day run only on the
                ' master terminal, and the export only when the kiosk is open.
                If objThisECR.IsMaster = True Then
                    If m_objAcrelecKiosk IsNot Nothing AndAlso m_objAcrelecKiosk.IsOpen Then
                        m_objAcrelecKiosk.ExportMenu(True, dtNewBusDate)
                    End If

                    If m_objAdvancedPLUStock IsNot Nothing Then
                        m_objAdvancedPLUStock.EndOfDay(dtCurrentBusDate)
                    End If
                End If

                If m_objSteltronic IsNot Nothing Then
                    m_objSteltronic.EndOfDay(dtNewBusDate)
                End If

                If m_objXMLSender_1 IsNot Nothing Then
                    m_objXMLSender_1.EndOfDay(dtNewBusDate)
                End If

                If m_objXMLSender_2 IsNot Nothing Then
                    m_objXMLSender_2.EndOfDay(dtNewBusDate)
                End If

            End If

            ' Maintenance runs only on a scheduled close: not from boot, not from the EOD button
            ' and not on a small device. Each step has its own flag.
            If bFromBoot = False AndAlso gblOptions.eDeviceMode <> enumDeviceMode.eSmallDevice AndAlso bFromEODButton = False Then

                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.CheckForWindowsUpdatesAtEOD) = True Then
                    CheckWindowsUpdateAtEOD(bFromBoot, objCurrentClerk)
                End If

                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.RunChkDskAtEOD) = True Then
                    RunChkDskAtEOD(Nothing, objTrans, bFromBoot, Nothing, objCurrentClerk)
                End If

                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AutoRebootAfterEOD) = True Then
                    bRestartPC = True
                End If

                ' Biometrics are restarted only when no reboot is planned, because a reboot would
                ' restart them anyway.
                If bRestartPC = False AndAlso cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ReStartBioMetricsAtEOD) = True Then
                    RestartBioMetrics(False, Nothing)
                End If

            End If

            MemoryManagement.FlushAllMemory()
        Else
            UpdateControlText(objLabel, cUsrTxt.Txt("Failed To Update EOD"))
            objResult.iRetCode = eNumRetCode.ResultError
            objResult.szText = cUsrTxt.Txt("Failed To Update EOD")
        End If

        ' The journal reset runs on both the success and the error path, using the closed date and
        ' the current session.
        cJournalFile.ResetJournal(gblOptions.szAppPath, Nothing, Nothing, dtCurrentBusDate, "Backup", GetCurrentSession, cLog.eLogType.Interfaces)

        If objResult.iRetCode = eNumRetCode.ResultError Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Out DoEndOfDayProc For Date: " & cUtilities.FormatDateString(dtCurrentBusDate, False, "/") & " ERROR: " & objResult.szText)

        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "Out DoEndOfDayProc For Date: " & cUtilities.FormatDateString(dtCurrentBusDate, False, "/"))

        End If

        ' bRestartPC can only be True on the success path when AutoRebootAfterEOD is set. Before
        ' restarting, the code waits for the kiosk menu export and the backup, so that neither is
        ' cut off.
        If bRestartPC = True Then

            If m_objAcrelecKiosk IsNot Nothing Then
                m_objAcrelecKiosk.WaitForExportMenu()

            End If

            If objBackup IsNot Nothing Then
                objBackup.WaitForBackupComplete()
            End If

            Dim lClerkID As Long = 0

            If gblOptions.objCurrentClerk IsNot Nothing Then
                lClerkID = gblOptions.objCurrentClerk.ClerkID
            End If

            ' The PC is restarted only when no clerk is signed in. A missing clerk object counts
            ' as ID 0.
            If lClerkID < 1 Then
                RestartPC_Function(Nothing, objTrans, Nothing, False, objKeyEventArgs, Nothing, objCurrentClerk, bUnattended, Nothing, Nothing, Nothing, objThisECR)

            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Clears the per-transaction history. Every file in Receipts\Current is deleted and the
    ''' transaction history store is emptied. It is called only from the live-day block of the
    ''' close.
    ''' </summary>
    Private Sub ClearTransactionsHistory()

        cUtilities.DeleteFilesFromFolder(gblOptions.szAppPath & "Receipts\Current", "*.*", 0)

        Dim otransHis As New EposDatabase.cTransHistory
        otransHis.ClearAll(gblOptions.szAppPath)

    End Sub

    ''' <summary>
    ''' Builds the bonus loyalty rewards for a transaction's last loyalty card. It returns Nothing
    ''' when there is no transaction, no card, an empty card number, a scheme other than TPS or
    ''' SB360, or no offers.
    ''' </summary>
    Private Function CalculateBonusOffers(ByVal dtBusDate As Date, ByVal szLocation As String, ByVal dTransSpend As Double, ByRef objTrans As cTransaction, ByVal dtTransDate As Date) As SoapApis.Loyalty.LoyaltyBonusRewardRec()
        Dim liBonuRewards() As SoapApis.Loyalty.LoyaltyBonusRewardRec = Nothing

        If objTrans IsNot Nothing Then

            Dim objLastLoyalty As cTransactionItems.cLoyaltyInfo = objTrans.GetLastLoyaltyCard

            If objLastLoyalty IsNot Nothing Then

                Dim lSchemeNo As Long = objLastLoyalty.m_lSchemeNo
                Dim dPointValue As Double = objLastLoyalty.m_dPointValue

                If objLastLoyalty.CardNo.Length > 0 Then
                    Dim bHandled As Boolean = False

                    ' Only the TPS and SB360 scheme types are handled. Any other scheme leaves
                    ' bHandled False and returns Nothing.
                    Select Case objLastLoyalty.m_eLoyaltySchemeType

                        Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.TPS
                            bHandled = True

                        Case cTransactionItems.cLoyaltyInfo.eNumSchemeType.SB360
                            bHandled = True


                    End Select

                    If bHandled = True Then

                        Dim objOffers As cLoyaltyBonusOffer.cLoyaltyBonusRewardRec() = (New cLoyaltyBonusOffer).CalcBonusOffers(objTrans, lSchemeNo, dPointValue, dTransSpend, dtBusDate)

                        If objOffers Is Nothing = False Then

                            ' Each offer that is not Nothing is copied field by field into a SOAP
                            ' reward record, and the array grows by one slot for each offer. For
                            ' example, offers {A, Nothing, B} give a two-element array holding A
                            ' then B.
                            For Each objRewardRec As cLoyaltyBonusOffer.cLoyaltyBonusRewardRec In objOffers

                                If objRewardRec Is Nothing = False Then

                                    Dim iArraySize As Integer

                                    If liBonuRewards Is Nothing Then
                                        iArraySize = 0
                                    Else
                                        iArraySize = liBonuRewards.Length
                                    End If

                                    ' ReDim Preserve to index iArraySize adds exactly one slot. A
                                    ' Nothing array becomes length 1, and a length-2 array becomes
                                    ' length 3.
                                    ReDim Preserve liBonuRewards(iArraySize)

                                    liBonuRewards(iArraySize) = New SoapApis.Loyalty.LoyaltyBonusRewardRec()
                                    liBonuRewards(iArraySize).m_lBonusOffset = objRewardRec.m_lBonusOffset
                                    liBonuRewards(iArraySize).m_szDescription = objRewardRec.m_szDescription
                                    liBonuRewards(iArraySize).m_lBonusPoints = objRewardRec.m_lBonusPoints
                                    liBonuRewards(iArraySize).m_dCashValue = objRewardRec.m_dCashValue
                                    liBonuRewards(iArraySize).m_dBaseCashValue = objRewardRec.m_dBaseCashValue
                                    liBonuRewards(iArraySize).m_eType = objRewardRec.m_eType
                                    liBonuRewards(iArraySize).m_lBasketCount = objRewardRec.m_lBasketCount
                                    liBonuRewards(iArraySize).m_lTransItemQty = objRewardRec.m_lTransItemQty
                                    liBonuRewards(iArraySize).m_dRewardFactor = objRewardRec.m_dRewardFactor
                                    liBonuRewards(iArraySize).m_eFilterType = objRewardRec.m_eFilterType

                                End If


                            Next

                        End If
                    End If
                End If
            End If
        End If

        Return liBonuRewards
    End Function


    ''' <summary>
    ''' The global screen saver timeout applies unless this ECR has its own value above zero. For
    ''' example, a global 300 with ECR 0 gives 300, and with ECR 120 gives 120.
    ''' </summary>
    Public ReadOnly Property ScreenSaverTimeout() As Integer
        Get

            Dim iTimeout As Integer = CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eScreenSaver), cGlobalSettings.cScreenSaverSettings).ScreenSaverTimeout

            If gblOptions.cThisECR Is Nothing = False AndAlso gblOptions.cThisECR.ScreenSaverTimeout > 0 Then
                iTimeout = gblOptions.cThisECR.ScreenSaverTimeout
            End If

            Return iTimeout

        End Get
    End Property

    ''' <summary>
    ''' Returns -1 when no clerk is signed in, otherwise the signed-in clerk's ID.
    ''' </summary>
    Public ReadOnly Property CurrentClerkID() As Long
        Get

            Dim lClerkID As Long = -1

            If gblOptions.objCurrentClerk Is Nothing = False Then
                lClerkID = gblOptions.objCurrentClerk.ClerkID
            End If

            Return lClerkID

        End Get
    End Property


    ''' <summary>
    ''' On the tracking master, rebuilds the master tracks from their files, which drops rows whose
    ''' track file has gone, and returns how many rows were dropped.
    ''' </summary>
    Private Function CleanUpTrackMaster() As Long
        ' Terminals that are not the master, or that have no ECR record yet, report nothing
        ' removed.
        If gblOptions.cThisECR Is Nothing OrElse gblOptions.cThisECR.IsMaster = False Then Return 0

        ' Only non-local tracks that are not backups are counted, to compare with the count
        ' InitMasterTracks returns after the rebuild.
        Dim lBefore As Long = New cTrackingMaster().GetRecordCount("LocalTrack = 0 And IsBackup = 0")
        Dim lAfter As Long = InitMasterTracks(False)
        ' Math.Max keeps the result from going negative when the rebuild adds rows. For example,
        ' 50 before and 47 after gives 3, while 40 before and 45 after gives 0.
        Return Math.Max(0, lBefore - lAfter)
    End Function
End Class
