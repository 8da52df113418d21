' Implements the end-of-day and end-of-session function keys of the engine, plus two helpers for
' pre-sales detail items. EndOfDay_Function works through a chain of stages. It checks
' business-date timing, asks the operator to confirm, and runs DoEOSEOSFlagChecks for clocked-on
' clerks and open tracks. It then builds a terminal list from the IRC file, checks each terminal
' over TCP for outstanding cash declarations, and runs the end-of-day on this machine through
' DoEndOfDayProc and on other machines through a UDP job, before an optional batch report. Each
' stage runs only while the KEYRETURN_STRUCT return code is still ResultOK, so the first failing
' stage skips every later one. EndOfSession_Function delegates to DoEndOfSession_Function and, on
' success, restarts the next-business-date check and the EOD delay.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposComms
Imports CustomControl
Imports SoapApis
Imports PosLink.frmPopupBase

Partial Public Class cEposEngine
	Inherits cEngineBase

#Region "EndOfDay_Function()"
    ''' <summary>
    ''' Returns ResultOK only when every stage passes; bResetFunctionBarPage is cleared only when
    ''' the flag checks fail or no terminals are found. The clerk, key event, rear display and ECR
    ''' arguments are only passed through to ShowCashDec_Function, DoEndOfDayProc, RunBatchReport
    ''' and OpenDrawerFromFunction.
    ''' </summary>
    Private Function EndOfDay_Function(ByRef objTrans As cTransaction, objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, objThisECR As cECRRec) As KEYRETURN_STRUCT

        Dim udtReturn As KEYRETURN_STRUCT
        udtReturn = New KEYRETURN_STRUCT

        Dim objTracking As New cTracking
        ' The function record's flags supply the hours tolerance, the batch report number and the
        ' warning/check switches used throughout this method.
        Dim objFlag As New FunctionFlags.cStockNetEOD(objRec)

        Dim objColECRListItems As ArrayList = Nothing
        Dim objItem As RoundedListview.RoundedListViewItem
        Dim objCashDecItem As cTCPClient2.cCashDecRequiredResult
        Dim objTerminalECR As cECRRec


        ' This local copy is cleared once a cash declaration has been shown here, which is what
        ' stops the later "Cash Declaration Required On" refusal from firing.
        Dim bCheckCashDec As Boolean = objFlag.GetFlag(FunctionFlags.cStockNetEOD.Flags.eCheckTermCashDec)

        ' Used as the base for the minimum 13-hour gap checked below.
        Dim dCurrentBusinessDate As System.DateTime = mainModule.gblOptions.cThisECR.CurrentBusinessDateTime()

        ' Starting at ResultOK is required because every following gate tests for ResultOK before
        ' it runs.
        udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        udtReturn.szText = String.Empty

        'There is a minus hours tolarence stipulated
        If objFlag.m_iHoursTolarence > 0 Then

            ' The tolerance is negated so AddHours moves the earliest allowed time back; a
            ' tolerance of 2 with NextBusinessDate at 06:00 allows the end of day from 04:00.
            Dim lHoursTolarence As Integer = objFlag.m_iHoursTolarence * -1

            Dim dNextBusinessDate As System.DateTime = mainModule.gblOptions.cThisECR.NextBusinessDate.AddHours(lHoursTolarence)
            'It is not yet time for the end of the day
            If Now < dNextBusinessDate Then
                ' Setting ResultError here makes every later stage skip, so the function only
                ' shows this message and returns.
                SafeShowMsgBox("Error", cUsrTxt.Txt("Cannot Run End Of Day Until #1", cUtilities.FormatDateTime(dNextBusinessDate)), 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, eButtonSelected.eButton1)
                udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If


        End If


        'There is not enough time between end of day and tomorrows start
        If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            ' This gate applies whatever the tolerance setting is; if CurrentBusinessDateTime
            ' gives 08:00, the end of day is refused until 21:00 that day.
            Dim dHour13 As System.DateTime = dCurrentBusinessDate.AddHours(13)
            If Now < dHour13 Then
                SafeShowMsgBox("Error", cUsrTxt.Txt("Cannot Run End Of Day Until After #1", cUtilities.FormatDateTime(dHour13)), 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, eButtonSelected.eButton1)
                udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        End If

        ' From here on the operator is involved; a Cancel on the confirmation below ends with
        ' ResultError and an empty text.
        If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

            'Step one get the current business date

            Dim dBusinessDate As System.DateTime = cUtilities.MakeDate(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year)

            'Ask the operator if they really want to run the E.O.D

            If SafeShowMsgBox(cUsrTxt.Txt("End Of Day"), cUsrTxt.Txt("Run The End Of Day For #1", cUtilities.FormatDateString(dBusinessDate, False, "/")), 20, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then

                'ok. This function flag is made up of three waring flags and 
                ' test final result
                udtReturn = DoEOSEOSFlagChecks(objFlag.GetFlag(FunctionFlags.cStockNetEOD.Flags.eWarnIfClerksClockedOn), objFlag.GetFlag(FunctionFlags.cStockNetEOD.Flags.eDontAllowIfOpenTracks), objFlag.GetFlag(FunctionFlags.cStockNetEOD.Flags.eWarnIfOpenTracks), objTracking)

                ' A failure from the flag checks skips terminal collection entirely and leaves the
                ' function bar page as it is.
                If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then


                    'We have all the flag checking done, now on the process.

                    'First, are we collecting in the other terminals
                    Dim objIRCFile As New cIRCFile
                    ' Each record returned becomes one list item keyed by its ECR number; this
                    ' list drives both terminal loops below and is handed to RunBatchReport.
                    If objIRCFile.FindWithLocation(-1, 0, True, gblOptions.cThisECR) Then
                        While Not objIRCFile.EOF

                            ' The list is only created when at least one terminal is found. If it
                            ' is still Nothing at the check below, the function returns the error
                            ' No Terminals Found without resetting the function bar page.
                            If objColECRListItems Is Nothing Then objColECRListItems = New ArrayList

                            'Check if this terminal has been added at all
                            Dim objEcrRec As New cECRRec
                            ' Loads the ECR details from the IRC file's current record, so it must
                            ' run before MoveNext.
                            objEcrRec.InitFromIRCDatabase(objIRCFile)

                            objItem = New RoundedListview.RoundedListViewItem

                            ' Column 1 shows the ECR number and column 2 the description; ItemData
                            ' keeps the ECR number so each loop can look the terminal up again
                            ' through FindTerminal.
                            objItem.SetItem(1, 1, objEcrRec.EcrNo)
                            objItem.SetItem(2, 1, objEcrRec.Description)
                            objItem.ItemData = objEcrRec.EcrNo
                            objColECRListItems.Add(objItem)

                            ' Without this step the While loop would never reach EOF.
                            objIRCFile.MoveNext()

                        End While
                    End If
                    ' The file is closed whether or not any record was found.
                    objIRCFile.Close()

                    ' A list that is still Nothing means no terminal record was found, which leads
                    ' to the "No Terminals Found" result.
                    If objColECRListItems IsNot Nothing Then

                        ' One TCP client is reused for every terminal and is disconnected after
                        ' each one.
                        Dim objClient As New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)

                        Dim objColCashDecRequired As New ArrayList
                        Dim bCashDecRun As Boolean = False

                        ' First pass: every listed terminal must be reachable before any end of
                        ' day runs; an eAbort from any of them stops the whole run.
                        For Each objItem In objColECRListItems
                            ' A terminal that FindTerminal cannot resolve is skipped and leaves
                            ' the return code unchanged.
                            objTerminalECR = cIRCFile.FindTerminal(objItem.ItemData, gblOptions.cThisECR)

                            If objTerminalECR IsNot Nothing Then
                                If ConnectToTerminal(objClient, objTerminalECR, False) = EngineEnums.eNumConnectResult.eAbort Then
                                    udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                Else
                                    ' Any connect result other than eAbort counts as reachable, so
                                    ' the return code is set back to ResultOK for each such
                                    ' terminal.
                                    udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                    If bCheckCashDec = True Then
                                        ' Only terminals reporting an outstanding cash declaration
                                        ' are kept, so the collection holds just those that need
                                        ' one.
                                        objCashDecItem = objClient.CashDecRequired(objTerminalECR)
                                        If objCashDecItem.m_bCashDecRequired Then
                                            objColCashDecRequired.Add(objCashDecItem)
                                        End If
                                    End If

                                End If

                                ' Disconnect runs for every resolved terminal, including the one
                                ' that aborted, before the loop exits.
                                objClient.Disconnect()
                                If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError Then Exit For
                            End If

                        Next

                        If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ' b is True only when the list holds exactly one terminal and that
                            ' terminal is this ECR.
                            Dim b As Boolean = False
                            If objColECRListItems IsNot Nothing AndAlso objColECRListItems.Count = 1 Then
                                objItem = objColECRListItems.Item(0)
                                If objItem IsNot Nothing AndAlso objItem.IntItemData = gblOptions.cThisECR.EcrNo Then
                                    b = True
                                End If
                            End If

                            ' With this machine as the only terminal, the cash declaration is
                            ' shown directly, whether or not CashDecRequired reported one.
                            ' Clearing bCheckCashDec skips the two blocks below, and bCashDecRun
                            ' later clears the batch report's cash declaration flag.
                            If b = True AndAlso bCheckCashDec = True Then
                                Dim res As DialogResult = ShowCashDec_Function(True, True, True, Nothing, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)

                                bCheckCashDec = False
                                bCashDecRun = True

                                If res <> DialogResult.OK Then
                                    udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                End If

                            End If

                            ' Second case: several terminals exist but exactly one needs a cash
                            ' declaration and it is this ECR, so it can be completed here instead
                            ' of refusing the end of day.
                            If bCheckCashDec = True AndAlso objColCashDecRequired.Count = 1 Then
                                objCashDecItem = objColCashDecRequired.Item(0)
                                If objCashDecItem IsNot Nothing AndAlso objCashDecItem.m_objEcrRec.EcrNo = gblOptions.cThisECR.EcrNo Then
                                    Dim res As DialogResult = ShowCashDec_Function(True, True, True, Nothing, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)

                                    bCheckCashDec = False
                                    bCashDecRun = True
                                    If res <> DialogResult.OK Then
                                        udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    End If
                                End If
                            End If

                            ' Any remaining required declarations belong to other terminals, which
                            ' cannot be done here; for example, if terminals 2 and 3 both need
                            ' one, both are listed and the end of day is refused.
                            If bCheckCashDec = True Then
                                Dim szCashDecs As String = String.Empty
                                For Each objCashDecItem In objColCashDecRequired
                                    ' Each line uses the terminal's formatted description with its
                                    ' number, one terminal per line.
                                    If objCashDecItem.m_bCashDecRequired Then szCashDecs &= objCashDecItem.m_objEcrRec.FormattedDescriptionWithNo & vbCrLf
                                Next

                                If szCashDecs.Length > 0 Then
                                    SafeShowMsgBox(cUsrTxt.Txt("Cash Declaration Required On"), szCashDecs, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, eButtonSelected.eButton1)
                                    udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                End If
                            End If
                        End If

                        ' Second pass: runs the end of day on each distinct machine, here through
                        ' DoEndOfDayProc and elsewhere through a UDP job.
                        If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            'Now we need to run the other terminals 


                            Dim objUDPSender2 As cUDPSender
                            ' Until one terminal succeeds, the first failure aborts the whole run;
                            ' once any has succeeded, later failures are only added to szFailure
                            ' and the loop carries on.
                            Dim lSucceeded As Integer = 0

                            Dim szFailure As String = String.Empty

                            ' Keyed by IP address so that several ECRs sharing one machine get
                            ' only one end-of-day run.
                            Dim hshIPAddresses As New Hashtable
                            ' Set once the end of day has run for this ECR, so later list entries
                            ' pointing back at this machine are skipped.
                            Dim bDone As Boolean = False

                            For Each objItem In objColECRListItems
                                objTerminalECR = cIRCFile.FindTerminal(objItem.ItemData, gblOptions.cThisECR)

                                'We only need to run this once on a shared machine
                                If objTerminalECR IsNot Nothing AndAlso Not hshIPAddresses.ContainsKey(objTerminalECR.IPAddress) Then
                                    ' The address is recorded even if the entry is dropped just
                                    ' below, so later duplicates are skipped as well.
                                    hshIPAddresses.Add(objTerminalECR.IPAddress, objTerminalECR.IPAddress)
                                    ' After the run here, a loopback address or another entry
                                    ' matching this ECR would run the end of day on this machine a
                                    ' second time, so such entries are dropped.
                                    If bDone = True Then
                                        'If the ip address for the export is correct.
                                        If objTerminalECR IsNot Nothing AndAlso objTerminalECR.IPAddress = "127.0.0.1" Then
                                            objTerminalECR = Nothing
                                        End If

                                        'The export needs to be the running ecr number
                                        If objTerminalECR IsNot Nothing AndAlso objTerminalECR.EcrMatch(gblOptions.cThisECR) Then
                                            objTerminalECR = Nothing
                                        End If
                                    End If
                                Else
                                    ' Unresolved terminals and repeat IP addresses fall through
                                    ' here and are not run.
                                    objTerminalECR = Nothing
                                End If
                                ' An entry matching this ECR is run in process. Any other is sent
                                ' an eRunEOD UDP job whose payload is the business date's day,
                                ' month and year joined by line feeds.
                                If objTerminalECR IsNot Nothing Then
                                    'If the ecr number is this ecr number then print report and run export
                                    If objTerminalECR.EcrMatch(gblOptions.cThisECR) Then
                                        ' bDone is set before the run, so later entries for this
                                        ' machine are skipped even if the run fails.
                                        bDone = True


                                        Dim lLabel As Label = Nothing
                                        ' Runs the end of day for dBusinessDate on this machine;
                                        ' only its iRetCode is used here.
                                        If DoEndOfDayProc(lLabel, objTrans, False, dBusinessDate, _
                                                                    True, objCurrentClerk, objKeyEventArgs, bUnattended, False, _
                                                                    objRearDisplay, GetCurrentSession, objThisECR).iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                            lSucceeded += 1
                                        Else
                                            ' If this ECR is first in the list and fails, the
                                            ' whole run stops. If it comes after a remote success,
                                            ' the failure is only appended and the loop continues.
                                            If lSucceeded = 0 Then
                                                'none succeeded so return the error and abort
                                                szFailure = cUsrTxt.Txt("Cannot Run EOD Error On #1", objTerminalECR.FormattedDescriptionWithNo)
                                                udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                Exit For
                                                'Else one other than this one did succeed.
                                            Else
                                                'This one did not succeed. 
                                                If szFailure.Length > 0 Then szFailure &= vbCrLf
                                                szFailure &= cUsrTxt.Txt("Failed To Run EOD On #1", objTerminalECR.FormattedDescriptionWithNo)
                                            End If
                                        End If
                                    Else
                                        'The run other terminals are done via a udp command.

                                        objUDPSender2 = New cUDPSender(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.eRunEOD, CStr(dBusinessDate.Day) & vbLf & CStr(dBusinessDate.Month) & vbLf & CStr(dBusinessDate.Year), gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.FlagPosWideValue), 11000, 12000)

                                        'Run the udp job on the terminal.
                                        If objUDPSender2.RunJob(objTerminalECR) Then
                                            ' The reply needs at least two fields: field 0 equal
                                            ' to "1" means success, and field 1 carries the remote
                                            ' error text. A reply that is Nothing or shorter is
                                            ' neither counted as a success nor reported.
                                            If objUDPSender2.JobResponse IsNot Nothing AndAlso objUDPSender2.JobResponse.DataArray.Length >= 2 Then


                                                'On the subsequent terminals we only need a successful return and a fail abort
                                                If objUDPSender2.JobResponse.DataArray()(0) = "1" Then
                                                    ' Any success switches later failures from aborting
                                                    ' the run to only being listed.
                                                    lSucceeded += 1
                                                Else
                                                    If lSucceeded = 0 Then
                                                        'none succeeded so return the error and abort
                                                        szFailure = cUsrTxt.Txt("Cannot Run EOD Error On #1 Error #2", objTerminalECR.FormattedDescriptionWithNo, objUDPSender2.JobResponse.DataArray()(1))
                                                        ' This abort message includes the remote error text
                                                        ' from field 1 of the reply.
                                                        udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                        ' The socket is closed here because Exit For
                                                        ' bypasses the CloseSocket call after this block.
                                                        objUDPSender2.CloseSocket()
                                                        Exit For
                                                        'Else one other than this one did succeed.
                                                    Else
                                                        'This one did not succeed. 
                                                        If szFailure.Length > 0 Then szFailure &= vbCrLf
                                                        szFailure &= cUsrTxt.Txt("Failed To Run EOD On #1", objTerminalECR.FormattedDescriptionWithNo)
                                                    End If
                                                End If
                                            End If
                                        Else
                                            'If the first one does not run successfully then we need to abort everything now.
                                            If lSucceeded = 0 Then
                                                'none succeeded so return the error and abort
                                                szFailure = cUsrTxt.Txt("Cannot Run EOD Error On #1", objTerminalECR.FormattedDescriptionWithNo)
                                                ' The job itself could not be run on that terminal;
                                                ' the same abort-or-append rule applies.
                                                udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                ' Closed before Exit For for the same reason as
                                                ' above.
                                                objUDPSender2.CloseSocket()
                                                Exit For
                                                'Else one other than this one did succeed.
                                            Else
                                                'This one did not succeed. 
                                                If szFailure.Length > 0 Then szFailure &= vbCrLf
                                                szFailure &= cUsrTxt.Txt("Failed To Run EOD On #1", objTerminalECR.FormattedDescriptionWithNo)
                                            End If
                                        End If
                                        ' Each sender is created per terminal, so its socket is
                                        ' closed at the end of every iteration.
                                        objUDPSender2.CloseSocket()
                                    End If
                                End If
                            Next


                            ' Partial failures still reach the batch report; only an abort before
                            ' any success skips it.
                            If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                ' A report number of zero or less means no batch report is
                                ' configured for this function.
                                If objFlag.m_lBatchReportNo > 0 Then
                                    'Prepare the batch report head
                                    Dim objBatchReportHead As New cBatchReportsHead
                                    Dim objReport As cBatchReportsHeadRec = Nothing
                                    ' Only the first row matching the report number is read.
                                    If objBatchReportHead.Open("Select * From " & objBatchReportHead.TableName & " Where ReportNo=" & objFlag.m_lBatchReportNo, False) AndAlso _
                                        objBatchReportHead.EOF = False Then
                                        objReport = New cBatchReportsHeadRec
                                        objReport.InitFromDatabase(objBatchReportHead)
                                        ' A cash declaration was already shown in this run, so the
                                        ' report's own cash declaration flag is cleared to avoid
                                        ' asking for it again.
                                        If bCashDecRun = True Then
                                            objReport.m_bCashdec = False
                                        End If
                                    End If
                                    ' The table is closed whether or not a matching row was found.
                                    objBatchReportHead.Close()

                                    ' With no matching report row, no report runs and no drawer
                                    ' opens.
                                    If objReport IsNot Nothing Then
                                        'Engineer a Z-Warning. 
                                        EngineerZWarning(objCurrentClerk, objReport, False)
                                        ' The collected terminal list is passed so the report
                                        ' covers the same terminals that were processed.
                                        RunBatchReport(objTrans, objReport, True, objColECRListItems, objCurrentClerk, m_objReportViewer, objKeyEventArgs, objRearDisplay, objThisECR)

                                        'Open a cash drawer if we need to
                                        OpenDrawerFromFunction(CType(objReport.m_iCashDrawer, FunctionFlags.cBaseFunctionFlags.DrawerFlags), objCurrentClerk, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)


                                    End If
                                End If
                            End If

                            ' With no failures, the completion message is shown. Otherwise the
                            ' collected failures are shown, including the single abort message
                            ' when the run stopped early.
                            If szFailure.Length = 0 Then szFailure = cUsrTxt.Txt("EOD Complete For #1", cUtilities.FormatDateString(dBusinessDate, False, "/"))
                            SafeShowMsgBox(cUsrTxt.Txt("End Of Day"), szFailure, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)


                        End If
                    Else
                        ' Error is returned through szText rather than a message box, and the
                        ' function bar page is left as it is.
                        udtReturn.bResetFunctionBarPage = False
                        udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        udtReturn.szText = cUsrTxt.Txt("No Terminals Found")
                    End If
                Else
                    ' A flag check failed or was cancelled; its message was already shown by
                    ' DoEOSEOSFlagChecks.
                    udtReturn.bResetFunctionBarPage = False
                    udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            Else
                ' The operator cancelled the confirmation.
                udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                udtReturn.szText = String.Empty
            End If
        End If


        ' objTracking is created on every call, so it is disconnected on every path, including the
        ' timing failures that never used it.
        objTracking.Disconnect()


        'Return this back. 
        EndOfDay_Function = udtReturn
    End Function
#End Region

    ''' <summary>
    ''' Runs up to three checks in order, each only while the result is still ResultOK: a clocked-on
    ''' clerk warning, a hard stop on open tracks, and an open track warning. The two track checks
    ''' share one query. If both track flags are set and tracks exist, the hard stop fires and the
    ''' warning is never shown.
    ''' </summary>
    Private Function DoEOSEOSFlagChecks(bWarnIfClerksClockedOn As Boolean, bDontAllowIfOpenTracks As Boolean, bWarnIfopenTracks As Boolean, objTracking As cTracking) As KEYRETURN_STRUCT

        Dim udtReturn As KEYRETURN_STRUCT
        udtReturn = New KEYRETURN_STRUCT

        udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        udtReturn.szText = String.Empty


        'Ok so we CAN run. Lets check if they want is a clocked one in there.
        If bWarnIfClerksClockedOn Then
            ' A Nothing or empty collection means no clerk is clocked on, and no prompt is shown.
            Dim objClerks As Microsoft.VisualBasic.Collection = cClockingOnOff.GetTARecords(cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn)
            If objClerks IsNot Nothing AndAlso objClerks.Count > 0 Then
                ' Cancel is the default button; only a Cancel result fails the check, and any
                ' other result lets the end of day continue.
                If SafeShowMsgBox(cUsrTxt.Txt("Warning"), cUsrTxt.Txt("#1 Clerks Are Still Clocked On", objClerks.Count), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, eButtonSelected.eButton2) = eButtonSelected.eButton2 Then
                    udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            End If
        End If

        ' Filled on first use so the two open-track checks query the tracking data at most once.
        Dim objOpenTracks As Microsoft.VisualBasic.Collection = Nothing

        'Next.
        If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If bDontAllowIfOpenTracks Then
                ' This check ends with a message only and gives no option to continue.
                If objOpenTracks Is Nothing Then objOpenTracks = objTracking.GetAllOpenTracks(gblOptions.cThisECR)
                If objOpenTracks.Count > 0 Then
                    SafeShowMsgBox(cUsrTxt.Txt("Warning"), CStr(objOpenTracks.Count) & " " & cUsrTxt.Txt("Open Tracks") & " " & cUsrTxt.Txt("End Of Session Cannot Continue"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, eButtonSelected.eButton1)
                    udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            End If
        End If

        If udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            If bWarnIfopenTracks Then
                If objOpenTracks Is Nothing Then objOpenTracks = objTracking.GetAllOpenTracks(gblOptions.cThisECR)
                If objOpenTracks.Count > 0 Then
                    ' Unlike the hard stop, the operator may choose Continue here; a Cancel result
                    ' fails the check.
                    If SafeShowMsgBox(cUsrTxt.Txt("Warning"), cUsrTxt.Txt("#1 Open Tracks", objOpenTracks.Count), 30, cUsrTxt.Txt("Continue"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, eButtonSelected.eButton2) = eButtonSelected.eButton2 Then
                        udtReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                End If
            End If
        End If

        'Ok. There are now three options. bWarnIfClerksClockedOn, bDontAllowIfOpenTracks and bWarnIfopenTracks.
        'Every combination of these can then make quite a mess.


        DoEOSEOSFlagChecks = udtReturn
    End Function

#Region "EndOfSession"
    ''' <summary>
    ''' The return value is whatever DoEndOfSession_Function returns.
    ''' </summary>
    Private Function EndOfSession_Function(ByRef objTrans As cTransaction, objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearDisplay As cRearDisplay, objThisECR As cECRRec, bUnattended As Boolean) As KEYRETURN_STRUCT
        EndOfSession_Function = DoEndOfSession_Function(objTrans, objRec, objCurrentClerk, objKeyEventArgs, objRearDisplay, objThisECR, bUnattended)

        'Reset the next date check
        If EndOfSession_Function.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            ' Only on success is the next business date check restarted from now and the EOD delay
            ' cleared.
            m_objNextBusDateCheck = Now
            m_objEODDelayRec.ResetDelay()
        End If
    End Function
#End Region

#Region "DoEndOfDayProc()"
    ''' <summary>
    ''' Resolves a display name by item type. On a cache miss it falls back to a label with the
    ''' offset, so an uncached PLU at offset 42 gives "PLU 42". Types not handled here return an
    ''' empty string.
    ''' </summary>
    Private Function GetItemDescription(lOffset As Long, eType As EposDataImport.enumPreSalesItemType) As String

        Dim szDescription As String = String.Empty
        Select Case eType

            Case EposDataImport.enumPreSalesItemType.ePlu
                Dim objPLU As New cPlu
                ' The offset is used as the cache lookup key.
                Dim objPLUItem As cPluRec = objPLU.FindCache(lOffset)
                If objPLUItem IsNot Nothing Then
                    szDescription = objPLUItem.Description
                Else
                    szDescription = "PLU " & CStr(lOffset)
                End If
                ' Each lookup opens and closes its own table object.
                objPLU.Close()

            Case EposDataImport.enumPreSalesItemType.eMedia

                Dim objMedia As New cMedia
                Dim objMediaItem As cMediaRec = objMedia.FindCache(lOffset)
                If objMediaItem IsNot Nothing Then
                    szDescription = objMediaItem.Description
                Else
                    szDescription = "Media " & CStr(lOffset)
                End If
                objMedia.Close()

            Case EposDataImport.enumPreSalesItemType.eFunction
                ' No lookup is done for functions; the label is built from the offset alone.
                szDescription = "Function " & CStr(lOffset)
            ' Tax codes are looked up in the media table and use the same "Media" fallback label
            ' as eMedia.
            Case EposDataImport.enumPreSalesItemType.eTaxCode
                Dim objMedia As New cMedia
                Dim objMediaItem As cMediaRec = objMedia.FindCache(lOffset)
                If objMediaItem IsNot Nothing Then
                    szDescription = objMediaItem.Description
                Else
                    szDescription = "Media " & CStr(lOffset)
                End If
                objMedia.Close()
        End Select
        Return szDescription
    End Function

    ''' <summary>
    ''' Adds quantity and values into an array entry keyed by m_lID, creating the entry when the ID
    ''' is new. The array is ByRef because ReDim Preserve replaces it and the caller must see the
    ''' larger array. The search is linear, so each call costs one pass over the array.
    ''' </summary>
    Private Sub AddPostItem(ByRef arrPostItems() As EposDataImport.cPreSalesDetail, objItemData As EposDataImport.cPreSalesDetail, iQty As Integer, dTotalValUsed As Decimal, dValue As Decimal)
        Dim lPost As Integer = -1
        'Attempt to find this post
        If arrPostItems IsNot Nothing Then
            For l As Integer = 0 To arrPostItems.Length - 1
                ' Every existing entry must be non-Nothing, since its m_lID is read without a
                ' check.
                If arrPostItems(l).m_lID = objItemData.m_lID Then
                    lPost = l
                    Exit For
                End If
            Next
        End If

        'Add this mother bugger in
        If lPost = -1 Then
            If arrPostItems IsNot Nothing Then
                ' The new slot's index equals the old length; for example, three entries put the
                ' new one at index 3.
                lPost = arrPostItems.Length
            Else
                lPost = 0
            End If
            ' Grows the array by exactly one element and keeps existing entries; a Nothing array
            ' becomes a one-element array.
            ReDim Preserve arrPostItems(lPost)
            arrPostItems(lPost) = New EposDataImport.cPreSalesDetail
            arrPostItems(lPost).m_lID = objItemData.m_lID
            arrPostItems(lPost).m_lOffset = objItemData.m_lOffset
            arrPostItems(lPost).m_lUpgradeOffset = objItemData.m_lUpgradeOffset
            arrPostItems(lPost).m_eItemType = objItemData.m_eItemType
            ' A new entry starts from the source item's m_dTotalValueUsed, and dTotalValUsed is
            ' then added on top of it below.
            arrPostItems(lPost).m_dTotalValueUsed = objItemData.m_dTotalValueUsed
        End If

        ' dValue goes into both the upgrade value and the total value, so the two increase by the
        ' same amount on every call.
        arrPostItems(lPost).m_dUpgradeValue += dValue
        arrPostItems(lPost).m_dTotalValue += dValue
        arrPostItems(lPost).m_iQty += iQty
        arrPostItems(lPost).m_dTotalValueUsed += dTotalValUsed

    End Sub


#End Region



End Class
