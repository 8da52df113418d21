' Runs the End Of Session function for one or more tills from this POSLINK terminal. It first runs
' the checks enabled in the function record: unposted wastage book entries, clerks still clocked
' on, and open tracks. It then builds the list of terminals to close and connects to each through
' the TCP client to check whether a cash declaration is needed. Next it records the end of session
' on each terminal and writes a command file for the terminals that succeeded. A single abort flag
' carries any failed check or user cancel forward, so every later stage is skipped and the result
' carries ResultError.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports EposComms
Imports PosLink.EngineEnums
Imports PosLink.cMimCommand


Partial Public Class cEposEngine
   Inherits cEngineBase

#Region "Private Vars"

#End Region


   ''' <summary>
   ''' Returns a default KEYRETURN_STRUCT on success, and one with iRetCode set to ResultError on
   ''' every abort path (with szText only on some). The clerk, key args and rear display are not
   ''' reassigned here; they are only passed on to the cash declaration, journal, batch report and
   ''' drawer calls.
   ''' </summary>
   Private Function DoEndOfSession_Function(ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearDisplay As cRearDisplay, ByVal objThisECR As cECRRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
      Dim KeyDown As New KEYRETURN_STRUCT
      ' One cTracking instance serves both the wastage book lookup and the open-track lookups
      ' below.
      Dim objWastageBook As cTracking = New cTracking

      ' Without a location code none of the location-filtered terminal lookups can run, so the
      ' whole function is refused with an explanatory message.
      If cGlobalOptions.GetOption.LocationCode.Length > 0 Then
         Dim CurDetails As New FunctionFlags.cStockNetEOS(objRec)

         Dim bAbort As Boolean = False
         Dim arrShowEcrs As ArrayList = Nothing
         Dim arrEcrsAvailable As ArrayList = New ArrayList
         Dim szLocationCode As String = cGlobalOptions.GetOption.LocationCode
         Dim itemEcr As CustomControl.RoundedListview.RoundedListViewItem
         Dim objECR As cECRRec
         Dim iEcrNo As Integer

         ' bCashDec is cleared once a local cash declaration has been shown, so the later checks
         ' run at most one cash declaration prompt. bCashDecPrompt remembers that it was shown, so
         ' the batch report will not ask again.
         Dim bCashDec As Boolean = CurDetails.GetFlag(FunctionFlags.cStockNetEOS.Flags.eCashDec)
         Dim bCashDecPrompt As Boolean = False

         ' When set, every available terminal at the location is contacted and told about the end
         ' of session, not just the selected ones. Only the selected ones are actually closed.
         Dim bSingleCommandFileAllECRs As Boolean = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eONE_POSLINK_COMMAND_FILE)


         ' Counts the inner records across every till's wastage result. A null outer array or null
         ' inner arrays count as zero, so only real unposted entries trigger the prompt.
         If CurDetails.GetFlag(FunctionFlags.cStockNetEOS.Flags.eWastage) Then
            ' Display any un posted wastage book entries
            Dim iWastageRecCount As Integer = 0
            Dim objWastageResult As cTracking.cGetWastageBookResult = objWastageBook.GetWastageBook(mainModule.gblOptions.cThisECR)
            If objWastageResult.m_arrWastageRecords IsNot Nothing AndAlso objWastageResult.m_arrWastageRecords.Length > 0 Then
               For Each objWasteRecs As EposComms.cTCPClient2.cWasteageTillRec In objWastageResult.m_arrWastageRecords
                  If objWasteRecs IsNot Nothing AndAlso objWasteRecs.m_arrRecords IsNot Nothing Then
                     iWastageRecCount += objWasteRecs.m_arrRecords.Length
                  End If
               Next
            End If
            ' Default button is Cancel; choosing Cancel aborts, while OK lets the end of session
            ' continue despite the unposted wastage.
            If iWastageRecCount > 0 AndAlso SafeShowMsgBox(cUsrTxt.Txt("Warning"), cUsrTxt.Txt("You Have Wastage Book Entries Not Yet Posted"), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
               bAbort = True
            End If
         End If

         ' Only runs if the wastage check did not abort. A null or empty collection of clocked-on
         ' records skips the prompt.
         If Not bAbort AndAlso CurDetails.GetFlag(FunctionFlags.cStockNetEOS.Flags.eTACheck) Then
            Dim colTARecords As Collection = cClockingOnOff.GetTARecords(EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClkOn)
            If colTARecords IsNot Nothing AndAlso colTARecords.Count > 0 Then
               If SafeShowMsgBox(cUsrTxt.Txt("Warning"), cUsrTxt.Txt("#1 Clerks Are Still Clocked On", CStr(colTARecords.Count)), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                  bAbort = True
               End If
            End If
         End If

         If Not bAbort Then

            Dim colTracks As Collection = Nothing

            ' The prevent flag is a hard stop: any open track lists their types, shows an OK-only
            ' message and aborts with no option to continue.
            If CurDetails.GetFlag(FunctionFlags.cStockNetEOS.Flags.ePreventWhenOpenTables) Then
               If colTracks Is Nothing Then
                  ' colTracks is fetched lazily and shared with the warn check below, so the open
                  ' tracks are queried at most once even when both flags are set.
                  colTracks = objWastageBook.GetAllOpenTracks(mainModule.gblOptions.cThisECR)
               End If
               If colTracks.Count > 0 Then
                  Dim objTrack As cTrackMasterRec
                  Dim szTracks As String = String.Empty
                  For Each objTrack In colTracks
                     If szTracks.Length > 0 Then szTracks &= ", "
                     szTracks &= objTrack.TypeString
                  Next
                  SafeShowMsgBox(cUsrTxt.Txt("Warning"), colTracks.Count & " " & cUsrTxt.Txt("Open Tracks") & vbNewLine & szTracks & vbNewLine & cUsrTxt.Txt("End Of Session Cannot Continue"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                  bAbort = True
               End If
            End If

            ' The warn flag only asks: if any tracks are open the user may Continue, and Cancel
            ' (the default) aborts.
            If Not bAbort AndAlso CurDetails.GetFlag(FunctionFlags.cStockNetEOS.Flags.eWarnWhenOpenTables) Then
               If colTracks Is Nothing Then
                  colTracks = objWastageBook.GetAllOpenTracks(mainModule.gblOptions.cThisECR)
               End If
               If colTracks.Count > 0 Then
                  Dim objTrack As cTrackMasterRec
                  Dim szTracks As String = String.Empty
                  For Each objTrack In colTracks
                     If szTracks.Length > 0 Then szTracks &= ", "
                     szTracks &= objTrack.TypeString
                  Next
                  If SafeShowMsgBox(cUsrTxt.Txt("Warning"), cUsrTxt.Txt("#1 Open Tracks", CStr(colTracks.Count)) & vbNewLine & szTracks, 30, cUsrTxt.Txt("Continue"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                     bAbort = True
                  End If
               End If
            End If


         End If

         ' arrEcrsAvailable holds every on-line terminal at this terminal's location. It drives
         ' the single-command-file loop and the single-terminal confirmation, independently of
         ' which terminals the user selects.
         If Not bAbort Then
            ' Get the ECRs that are ON-Line, That we can run EOS on
            Dim objIRCDetails As New cIRCFile
            If objIRCDetails.FindWithLocation(-1, -1, True, mainModule.gblOptions.cThisECR) Then
               Do While Not objIRCDetails.EOF
                  Dim objECRRec As New cECRRec
                  objECRRec.InitFromIRCDatabase(objIRCDetails)
                  If objECRRec.OnLine Then
                     arrEcrsAvailable.Add(objECRRec)
                  End If
                  objIRCDetails.MoveNext()
               Loop
            End If
            ' Closed here because the selection cases below reuse the same cIRCFile object for a
            ' fresh query and for the FindCache lookups later.
            objIRCDetails.Close()

            ' Each case fills arrShowEcrs with list items whose ItemData is the terminal number. A
            ' cancelled prompt, or a selection value not matched here, leaves it Nothing, which
            ' ends the function with ResultError.
            Select Case CurDetails.m_eTerminalSelection
               ' Re-queries the same location filter as above and selects every on-line terminal
               ' without prompting.
               Case FunctionFlags.cStockNetEOS.eTerminalSelection.eAutoSelectAllECRs
                  arrShowEcrs = New ArrayList
                  ' just add all ON-Line tills
                  If objIRCDetails.FindWithLocation(-1, -1, True, mainModule.gblOptions.cThisECR) Then
                     Do While Not objIRCDetails.EOF
                        Dim objECRRec As New cECRRec
                        objECRRec.InitFromIRCDatabase(objIRCDetails)
                        If objECRRec.OnLine Then
                           itemEcr = New CustomControl.RoundedListview.RoundedListViewItem
                           itemEcr.SetItem(1, 1, objECRRec.EcrNo)
                           itemEcr.SetItem(2, 1, objECRRec.Description)
                           itemEcr.ItemData = objECRRec.EcrNo
                           arrShowEcrs.Add(itemEcr)
                        End If
                        objIRCDetails.MoveNext()
                     Loop
                  End If
                  objIRCDetails.Close()
               ' Unlike the case above, this query is not limited by location: every on-line
               ' terminal returned by Find is selected.
               Case FunctionFlags.cStockNetEOS.eTerminalSelection.eAllECRsAndPOSLINKThisOneTop
                  arrShowEcrs = New ArrayList
                  If objIRCDetails.Find(-1, True) Then
                     Do While Not objIRCDetails.EOF
                        Dim objECRRec As New cECRRec
                        objECRRec.InitFromIRCDatabase(objIRCDetails)
                        If objECRRec.OnLine Then
                           itemEcr = New CustomControl.RoundedListview.RoundedListViewItem
                           itemEcr.SetItem(1, 1, objECRRec.EcrNo)
                           itemEcr.SetItem(2, 1, objECRRec.Description)
                           itemEcr.ItemData = objECRRec.EcrNo
                           arrShowEcrs.Add(itemEcr)
                        End If
                        objIRCDetails.MoveNext()
                     Loop
                  End If
                  objIRCDetails.Close()
               ' With exactly one available terminal the user just confirms it, and only OK
               ' (button 1) selects it. With zero or several the enquiry list is shown, and an
               ' item must be chosen or the dialog cancelled.
               Case FunctionFlags.cStockNetEOS.eTerminalSelection.eNoneSameLocation
                  If arrEcrsAvailable.Count = 1 Then
                     objECR = CType(arrEcrsAvailable.Item(0), cECRRec)
                     ' The default and timeout button is Cancel; anything other than OK leaves
                     ' arrShowEcrs as Nothing.
                     If SafeShowMsgBox("End Of Session", "End Of Session For " & objECR.FormattedDescriptionWithNo, 30, "OK", "Cancel", "", "", frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                        arrShowEcrs = New ArrayList
                        itemEcr = New CustomControl.RoundedListview.RoundedListViewItem
                        itemEcr.SetItem(1, 1, objECR.EcrNo)
                        itemEcr.SetItem(2, 1, objECR.Description)
                        itemEcr.ItemData = objECR.EcrNo
                        arrShowEcrs.Add(itemEcr)
                     End If
                  Else
                     Dim objTillEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.eEcrsAndALLThisOneTop, mainModule.gblOptions.cThisECR, -1, -1, False, False, Nothing)
                     objTillEnquiry.ItemMustBeSelected = True
                     objTillEnquiry.TopMost = True
                     objTillEnquiry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                     objTillEnquiry.ShowDialog(m_ObjBaseForm)
                     If objTillEnquiry.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        arrShowEcrs = Nothing
                     Else
                        ' GetToggledItems supplies the chosen terminals in the same list-item form
                        ' as the other cases, so the code below treats both the same way.
                        arrShowEcrs = objTillEnquiry.GetToggledItems
                     End If
                     objTillEnquiry.Dispose()
                     objTillEnquiry = Nothing
                  End If
               ' The case value is a bitwise combination of the two enum members, and Select Case
               ' takes the first matching case. It always shows the terminal enquiry, passing 0
               ' where the case above passes -1.
               Case FunctionFlags.cStockNetEOS.eTerminalSelection.eChooseInput Or FunctionFlags.cStockNetEOS.eTerminalSelection.eNoneSameLocation
                  Dim objTillEnquiry As New frmEnquiry(frmEnquiry.eEnquiryType.eEcrsAndALLThisOneTop, mainModule.gblOptions.cThisECR, -1, 0, False, False, Nothing)
                  objTillEnquiry.ItemMustBeSelected = True
                  objTillEnquiry.TopMost = True
                  objTillEnquiry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                  objTillEnquiry.ShowDialog(m_ObjBaseForm)
                  If objTillEnquiry.DialogResult = Windows.Forms.DialogResult.Cancel Then
                     arrShowEcrs = Nothing
                  Else
                     arrShowEcrs = objTillEnquiry.GetToggledItems
                  End If
                  objTillEnquiry.Dispose()
                  objTillEnquiry = Nothing
               ' Selects only this terminal, with no database lookup or prompt.
               Case FunctionFlags.cStockNetEOS.eTerminalSelection.eUseThisECR_POSLINK
                  arrShowEcrs = New ArrayList
                  itemEcr = New CustomControl.RoundedListview.RoundedListViewItem
                  itemEcr.SetItem(1, 1, mainModule.gblOptions.cThisECR.EcrNo)
                  itemEcr.SetItem(2, 1, mainModule.gblOptions.cThisECR.Description)
                  itemEcr.ItemData = mainModule.gblOptions.cThisECR.EcrNo
                  arrShowEcrs.Add(itemEcr)
            End Select

            ' A single TCP client is reused for every terminal; each connect is paired with a
            ' Disconnect before the next terminal is tried.
            If arrShowEcrs IsNot Nothing Then
               Dim objClient As New EposComms.cTCPClient2(mainModule.gblOptions.szAppPath, mainModule.gblOptions.cThisECR)

               Dim objCashDecResult As EposComms.cTCPClient2.cCashDecRequiredResult
               Dim szEcrs As String = String.Empty
               Dim arrCashDecResults As New ArrayList
               Dim iConnectResult As eNumConnectResult
               Dim arrConnectedEcrs As New ArrayList
               Dim bSelected As Boolean = False

               ' In single-command-file mode every available terminal must be reachable. In the
               ' other mode only selected terminals are contacted, and an eErrorButContinue result
               ' just skips that terminal.
               If bSingleCommandFileAllECRs Then
                  For Each objECR In arrEcrsAvailable
                     ' Any result other than eAbort lets the terminal be treated as connected in
                     ' this mode, and eAbort stops the whole loop after disconnecting.
                     iConnectResult = ConnectToTerminal(objClient, objECR, False)
                     If iConnectResult = eNumConnectResult.eAbort Then
                        bAbort = True
                     Else
                        bAbort = False
                     End If
                     If bAbort Then
                        objClient.Disconnect()
                        Exit For
                     End If
                     ' Check the EOS command as the "send" command is blocked
                     ' by the EOS command still on the file
                     If bSingleCommandFileAllECRs Then
                        ' Every reachable terminal is added here whether selected or not. The cash
                        ' declaration check is made only for selected ones, found by scanning
                        ' arrShowEcrs for a matching terminal number.
                        arrConnectedEcrs.Add(objECR)
                        szEcrs &= CStr(iEcrNo) & ","
                        bSelected = False
                        For Each itemEcr In arrShowEcrs
                           iEcrNo = CInt(itemEcr.ItemData)
                           If iEcrNo = objECR.EcrNo Then
                              bSelected = True
                           End If
                        Next
                        If bSelected Then
                           If bCashDec Then
                              objCashDecResult = objClient.CashDecRequired(objECR)
                              If objCashDecResult.m_bCashDecRequired Then
                                 arrCashDecResults.Add(objCashDecResult)
                              End If
                           End If
                        End If
                     Else
                        bSelected = False
                        For Each itemEcr In arrShowEcrs
                           iEcrNo = CInt(itemEcr.ItemData)
                           If iEcrNo = objECR.EcrNo Then
                              bSelected = True
                           End If
                        Next
                        If bSelected Then
                           arrConnectedEcrs.Add(objECR)
                           szEcrs &= CStr(iEcrNo) & ","
                           If bCashDec Then
                              objCashDecResult = objClient.CashDecRequired(objECR)
                              If objCashDecResult.m_bCashDecRequired Then
                                 arrCashDecResults.Add(objCashDecResult)
                              End If
                           End If
                        End If
                     End If
                     objClient.Disconnect()
                  Next
               Else

                  ' Selected terminal numbers are resolved through the cIRCFile cache; a number
                  ' with no cached record is skipped silently rather than aborting.
                  For Each itemEcr In arrShowEcrs
                     iEcrNo = CInt(itemEcr.ItemData)
                     objECR = objIRCDetails.FindCache(iEcrNo)
                     If objECR IsNot Nothing Then
                        iConnectResult = ConnectToTerminal(objClient, objECR, True)
                        If iConnectResult = eNumConnectResult.eAbort Then
                           bAbort = True
                        ElseIf iConnectResult = eNumConnectResult.eErrorButContinue Then
                           bAbort = False
                        Else
                           bAbort = False
                           arrConnectedEcrs.Add(objECR)
                           szEcrs &= CStr(iEcrNo) & ","
                           If bCashDec Then
                              objCashDecResult = objClient.CashDecRequired(objECR)
                              If objCashDecResult.m_bCashDecRequired Then
                                 arrCashDecResults.Add(objCashDecResult)
                              End If
                           End If
                        End If
                        ' Disconnect happens before the abort test so an aborted connection is
                        ' still released.
                        objClient.Disconnect()
                        If bAbort Then
                           Exit For
                        End If
                     End If
                  Next

               End If

               If Not bAbort Then
                  If Not bAbort Then
                     Dim bDoLocal As Boolean = False
                     ' Local shortcut: if the only connected terminal is this one, the cash
                     ' declaration form is shown right here instead of asking the terminal.
                     ' Cancelling it, or any result other than OK, aborts the end of session.
                     If arrConnectedEcrs IsNot Nothing AndAlso arrConnectedEcrs.Count = 1 Then
                        objECR = CType(arrConnectedEcrs(0), cECRRec)
                        If objECR IsNot Nothing AndAlso objECR.EcrMatch(mainModule.gblOptions.cThisECR) Then
                           bDoLocal = True
                        End If
                     End If
                     If bDoLocal Then
                        If bCashDec Then
                           Dim cashDecResult As DialogResult = ShowCashDec_Function(True, True, True, Nothing, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
                           bCashDec = False
                           bCashDecPrompt = True
                           If cashDecResult <> Windows.Forms.DialogResult.OK Then
                              bAbort = True
                           End If
                        End If
                     End If
                     ' Second local case: several terminals are connected but exactly one needs a
                     ' cash declaration and it is this terminal. For example, terminals 1 and 2
                     ' are connected, this is terminal 1 and only it reports a declaration is
                     ' required, so the form opens here.
                     If bCashDec AndAlso arrCashDecResults.Count = 1 Then
                        objCashDecResult = CType(arrCashDecResults(0), cTCPClient2.cCashDecRequiredResult)
                        If objCashDecResult IsNot Nothing AndAlso objCashDecResult.m_objEcrRec.EcrNo = mainModule.gblOptions.cThisECR.EcrNo Then
                           Dim cashDecResult As DialogResult = ShowCashDec_Function(True, True, True, Nothing, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
                           bCashDec = False
                           bCashDecPrompt = True
                           If cashDecResult <> Windows.Forms.DialogResult.OK Then
                              bAbort = True
                           End If
                        End If
                     End If
                     ' Reached only if no local declaration was shown. Any remaining terminal that
                     ' needs a declaration is listed, and the end of session aborts so those
                     ' declarations can be done on their own tills first.
                     If bCashDec Then
                        ' need to check if we need to display cashDec for any ECRS
                        Dim szCashDecReq As String = String.Empty
                        For Each objCashDecResult In arrCashDecResults
                           If objCashDecResult.m_bCashDecRequired Then
                              szCashDecReq &= objCashDecResult.m_objEcrRec.FormattedDescriptionWithNo & vbNewLine
                           End If
                        Next
                        If szCashDecReq.Length > 0 Then
                           SafeShowMsgBox(cUsrTxt.Txt("Cash Declaration Required On"), szCashDecReq, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                           bAbort = True
                        End If
                     End If
                  End If

                  If Not bAbort Then
                     ' Time to run the end of session
                     Dim szBusDate_SeqNo As String = System.Guid.NewGuid.ToString
                     Dim iSessionNo As Integer = GetCurrentSession
                     ' The session being closed is the current one, and terminals are moved to the
                     ' next number; for example session 4 is recorded as ended with new session 5.
                     Dim iNewSession As Integer = iSessionNo + 1
                     Dim arrEndOfSuccess As New ArrayList

                     ' Each connected terminal is contacted a second time for the actual end of
                     ' session, because the earlier connections were closed after the cash
                     ' declaration check.
                     If arrConnectedEcrs.Count > 0 Then
                        For Each objECR In arrConnectedEcrs

                           If objECR IsNot Nothing Then
                              Dim iConnectRes As eNumConnectResult = ConnectToTerminal(objClient, objECR, False)

                              If iConnectRes = eNumConnectResult.eResultOK Then
                                 bSelected = False
                                 For Each itemEcr In arrShowEcrs
                                    iEcrNo = CInt(itemEcr.ItemData)
                                    If iEcrNo = objECR.EcrNo Then
                                       bSelected = True
                                    End If
                                 Next
                                 ' bSelected tells the terminal whether it is being closed or only
                                 ' informed (single-command-file mode). Only a selected terminal
                                 ' that records successfully counts towards arrEndOfSuccess.
                                 If objClient.RecordEndOfSession(mainModule.gblOptions.cThisECR.BusinessDate, szBusDate_SeqNo, szLocationCode, iSessionNo, objECR.EcrNo, iNewSession, bSelected, bSingleCommandFileAllECRs) Then
                                    If bSelected Then
                                       arrEndOfSuccess.Add(objECR)
                                    End If
                                 Else
                                    ' A failed record is only logged; the loop continues with the
                                    ' other terminals, and that terminal is just absent from the
                                    ' success list.
                                    cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eErrors, "Failed To Record EOD On " + objECR.FormattedDescriptionWithIP)
                                 End If
                              ElseIf iConnectRes = eNumConnectResult.eAbort Then
                                 bAbort = True
                                 cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eErrors, "Failed To Connect To " + objECR.FormattedDescriptionWithIP)
                                 KeyDown.bResetFunctionBarPage = False
                                 KeyDown.iRetCode = eNumRetCode.ResultError
                                 KeyDown.szText = cUsrTxt.Txt("Failed To Connect To") & " " & objECR.FormattedDescriptionWithNo
                              Else
                                 cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eErrors, "Failed To Connect To " + objECR.FormattedDescriptionWithIP)
                                 bAbort = True
                                 KeyDown.bResetFunctionBarPage = False
                                 KeyDown.iRetCode = eNumRetCode.ResultError
                                 KeyDown.szText = cUsrTxt.Txt("Failed To Connect To") & " " & objECR.FormattedDescriptionWithNo
                              End If
                              objClient.Disconnect()
                           End If
                           If bAbort Then
                              Exit For
                           End If
                        Next
                     Else
                        ' Happens when nothing was reachable or nothing was selected, for example
                        ' when every selected terminal returned a recoverable connect error
                        ' earlier.
                        cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eErrors, "NO On-line Tills")
                        bAbort = True
                        KeyDown.bResetFunctionBarPage = False
                        KeyDown.iRetCode = eNumRetCode.ResultError
                        KeyDown.szText = cUsrTxt.Txt("No Terminals On-line")
                     End If

                     If Not bAbort Then
                        ' The command file is only written when at least one selected terminal
                        ' closed. If none did, the function reports that no terminal ran end of
                        ' session.
                        If arrEndOfSuccess.Count > 0 Then
                           ' we have at least one till successful in going "end of session"
                           ' time to create the command file for it
                           Dim objEndOfSessionFile As New cPosLinkCommandFile(mainModule.gblOptions.szAppPath, mainModule.gblOptions.cThisECR.EcrNo, mainModule.gblOptions.cThisECR.BusinessDate, cPosLinkCommandFile.eNumPosLinkCommands.eEndOfSessionSend, mainModule.gblOptions.cThisECR, iSessionNo)
                           ' The file is created under this terminal's number and business date
                           ' and lists only the successful terminals. It uses the same GUID and
                           ' session numbers that were sent to each terminal.
                           If objEndOfSessionFile.RecordEOS(2, szBusDate_SeqNo, szLocationCode, iSessionNo, iNewSession, mainModule.gblOptions.cThisECR.EcrNo, mainModule.gblOptions.cThisECR.BusinessDate, arrEndOfSuccess, True, bSingleCommandFileAllECRs) Then
                              ' bingo
                              bAbort = False
                           Else
                              bAbort = True
                              KeyDown.bResetFunctionBarPage = False
                              KeyDown.iRetCode = eNumRetCode.ResultError
                              KeyDown.szText = cUsrTxt.Txt("Failed To Create Command File")
                           End If
                           ' Closed on both success and failure of RecordEOS.
                           objEndOfSessionFile.Close()
                        Else
                           KeyDown.bResetFunctionBarPage = False
                           KeyDown.iRetCode = eNumRetCode.ResultError
                           KeyDown.szText = cUsrTxt.Txt("Failed To Run End Of Session On Any Terminal")
                           bAbort = True
                        End If

                        If Not bAbort Then
                           ' Display the results of the EOD
                           Dim szTmp As String
                           ' Session numbers of zero or below are left out of the completion
                           ' message.
                           If iSessionNo > 0 Then
                              szTmp = cUsrTxt.Txt("End Of Session Completed For Session") & " " & iSessionNo
                           Else
                              szTmp = cUsrTxt.Txt("End Of Session Completed")
                           End If

                           ' arrShowEcrs is cleared and refilled with only the terminals that
                           ' actually closed. The batch report below then runs for exactly those
                           ' terminals, not for everything originally selected.
                           arrShowEcrs.Clear()

                           ' The session object and business date are refreshed before
                           ' journalling, so this terminal's state reflects the new session
                           ' straight away.
                           If m_objSession IsNot Nothing Then
                              m_objSession.ReInit()
                           End If

                           UpdateBusinessDate()

                           If arrEndOfSuccess.Count > 0 Then
                              For Each objECR In arrEndOfSuccess
                                 szTmp &= vbNewLine & objECR.FormattedDescriptionWithNo
                                 itemEcr = New CustomControl.RoundedListview.RoundedListViewItem
                                 itemEcr.SetItem(1, 1, objECR.EcrNo)
                                 itemEcr.SetItem(2, 1, objECR.Description)
                                 itemEcr.ItemData = objECR.EcrNo
                                 arrShowEcrs.Add(itemEcr)

                                 ' One journal entry per closed terminal, tagged with the old
                                 ' session number that was just ended.
                                 cJournalFile.AddJournalEntry(mainModule.gblOptions.szAppPath, "EOS For Terminal: " & CStr(objECR.EcrNo), cTransaction.eManualJournalTypes.eJnlEndOfSession, mainModule.gblOptions.cThisECR, objCurrentClerk, objTrans, False, 0, 0, m_objPosError, iSessionNo, 0)
                              Next
                           End If

                           ' Print the batch report enabled (if not already done so)
                           If CurDetails.m_lBatchReportNo > 0 AndAlso arrShowEcrs.Count > 0 Then
                              ' Runs only when the function record names a batch report number
                              ' above zero and at least one terminal closed. The report header is
                              ' loaded by that number, and a missing row leaves objBatchReportsRec
                              ' as Nothing.
                              Dim objBatchReportsHead As New cBatchReportsHead
                              Dim objBatchReportsRec As cBatchReportsHeadRec = Nothing
                              If objBatchReportsHead.Open("Select * From " & objBatchReportsHead.TableName & " Where ReportNo=" & CurDetails.m_lBatchReportNo, False) Then
                                 If Not objBatchReportsHead.EOF Then
                                    objBatchReportsRec = New cBatchReportsHeadRec
                                    objBatchReportsRec.InitFromDatabase(objBatchReportsHead)
                                    ' Stops the batch report from asking for a cash declaration a
                                    ' second time when one was already shown during this end of
                                    ' session.
                                    If bCashDecPrompt Then
                                       objBatchReportsRec.m_bCashdec = False ' since we asked for the CD once 'EoS' is already present
                                    End If
                                 End If
                              End If
                              objBatchReportsHead.Close()
                              If objBatchReportsRec IsNot Nothing Then
                                 ' The warning check, the report run and the drawer opening all
                                 ' use the same loaded report record, in that order.
                                 EngineerZWarning(objCurrentClerk, objBatchReportsRec, False)
                                 RunBatchReport(objTrans, objBatchReportsRec, True, arrShowEcrs, objCurrentClerk, m_objReportViewer, objKeyEventArgs, objRearDisplay, objThisECR)
                                 OpenDrawerFromFunction(CType(objBatchReportsRec.m_iCashDrawer, FunctionFlags.cBaseFunctionFlags.DrawerFlags), objCurrentClerk, objCurrentClerk, objRearDisplay, objThisECR, bUnattended)
                              Else
                                 ' A missing report is reported with the completion text as its
                                 ' body, and the end of session itself still counts as completed.
                                 SafeShowMsgBox(cUsrTxt.Txt("Failed To Load Batch Report #1", CStr(CurDetails.m_lBatchReportNo)), szTmp, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                              End If
                           End If


                           ' The summary lists the completed session and each closed terminal, one
                           ' per line.
                           SafeShowMsgBox(cUsrTxt.Txt("End Of Session"), szTmp, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                        End If
                     End If

                  Else
                     ' Aborts from the cash declaration stage or from the terminal connections
                     ' during the check stage end here, with no text of their own set.
                     KeyDown.bResetFunctionBarPage = False
                     KeyDown.iRetCode = eNumRetCode.ResultError
                  End If

               Else
                  ' Reached when no terminals were chosen or the selection was cancelled.
                  KeyDown.bResetFunctionBarPage = False
                  KeyDown.iRetCode = eNumRetCode.ResultError
               End If
            Else
               ' Reached when a wastage, clocked-on clerk or open-track check aborted.
               KeyDown.bResetFunctionBarPage = False
               KeyDown.iRetCode = eNumRetCode.ResultError

            End If
         Else
            ' Reached when the wastage warning was cancelled or the clocked-on warning was
            ' cancelled.
            KeyDown.bResetFunctionBarPage = False
            KeyDown.iRetCode = eNumRetCode.ResultError
         End If
      Else
         ' Only this failure sets both the error code and a message, since no other step has run
         ' yet.
         KeyDown.bResetFunctionBarPage = False
         KeyDown.iRetCode = eNumRetCode.ResultError
         KeyDown.szText = cUsrTxt.Txt("No Location Code Configured")
      End If

      ' On success every field of KeyDown keeps its default value, so callers can tell success
      ' from failure by iRetCode.
      Return KeyDown

   End Function


End Class
