' Handles a set of function keys for the till engine. Each handler returns a KEYRETURN_STRUCT
' whose text, journal text and return code tell the caller whether the key worked and what message
' to show. Most handlers open a modal dialog owned by m_ObjBaseForm and dispose it afterwards, so
' they block until the operator closes it. Some state is shared between them. m_objReportViewer is
' filled by the print-program form and then refilled by ProgramReport in program mode. The table
' wait time is stored through cControl and read back by FormattedTableWaitTime for the table plan
' key. The track-info handlers target the selected table in table plan mode and the current
' transaction otherwise.
Imports EposDatabase
Imports EposDatabase.cGlobalOptions
Imports System.Web
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Function Code"

    ''' <summary>
    ''' Lets the operator choose program reports from frmPrintProgram, which writes into the shared
    ''' report viewer passed to it. The viewer is prepared first so the form starts from an empty
    ''' report in the configured report font.
    ''' </summary>
    Private Function PrintProgram_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec) As KEYRETURN_STRUCT
        Dim Result As New KEYRETURN_STRUCT
        Result.szText = String.Empty
        Result.szJournalText = String.Empty

        ' The font is replaced only when its name differs from the configured one, so a new font
        ' is not built on every call; the replacement is always 8 point regular.
        If m_objReportViewer.Font.Name <> cGlobalOptions.GetOption.m_ReportFontName Then
            m_objReportViewer.Font = CustomControl.cFonts.GetFont(cGlobalOptions.GetOption.m_ReportFontName, 8.0F, Drawing.FontStyle.Regular)
        End If
        m_objReportViewer.ClearReport()

        'also load up print reports from this form
        Dim objForm As New frmPrintProgram(m_objReportViewer)
        objForm.ShowDialog(m_ObjBaseForm)
        ' Printing happens only when the form was confirmed and wrote at least one line.
        ' Confirming with nothing written leaves Result at its defaults with empty text, while
        ' cancelling marks the key as failed but keeps the function bar page.
        If (objForm.DialogResult = Windows.Forms.DialogResult.OK) Then
            If (m_objReportViewer.Lines > 0) Then
                Result = PrintReport(False, 1, m_objReportViewer, objCurrentClerk)
            End If
        Else
            Result.bResetFunctionBarPage = False
            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        objForm.Dispose()

        ' The viewer is shared with the program-mode screen. After printing it is refilled with
        ' the terminal details in program mode, and emptied otherwise so the printed report does
        ' not linger.
        If CurrentMode = EngineEnums.eMode.eProgramMode Then
            ProgramReport()
        Else
            m_objReportViewer.ClearReport()
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Asks for a food waiting time in minutes, stores it as the eTableWaitTime next number and
    ''' sends it out as a UDP job. It then refreshes the wait time shown on the table plan key.
    ''' </summary>
    Private Function TableFoodWaitingTime_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim Result As New KEYRETURN_STRUCT

        Result.szText = String.Empty
        Result.szJournalText = String.Empty

        Dim objForm As New frmEntry(cUsrTxt.Txt("Food Waiting Time (mins)"), cMagCardConfig.eNumCardTypes.NotSet, 3, False, False, String.Empty)
        Dim lValue As Long = 0

        objForm.ShowDialog(m_ObjBaseForm)
        If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
            lValue = CLng(objForm.ReturnValue)
        Else
            ' -1 marks a cancelled entry so the save and send below are skipped. Any entered value
            ' from 0 up is saved, and a saved 0 then reads back as no wait time.
            lValue = -1
            Result.bResetFunctionBarPage = False
            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        objForm.Dispose()
        objForm = Nothing
        If lValue > -1 Then
            'save as the next no
            Dim objControl As New cControl
            objControl.UpDateNextNo(cControl.ControlTypes.eTableWaitTime, lValue)
            ' The saved value is also sent as the job's text payload, with logging to file
            ' governed by the STBykdsLoggingToFile flag.
            RunUDPJob(gblOptions.szAppPath, EposComms.cUDPSender.eIRCJobTypes.eTableWaitTime, CStr(lValue), gblOptions.cThisECR, (cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.STBykdsLoggingToFile)), True, True, cLog.eLogType.eNone)
        End If

        ' The key text is re-read through FormattedTableWaitTime rather than taken from lValue, so
        ' a cancelled entry still shows the time stored earlier; a stored 90, for example, shows
        ' Current Wait Time: 1:30.
        If m_objTablePlanKey.Visible Then
            If FormattedTableWaitTime.Length > 0 Then
                m_objTablePlanKey.RightText = cUsrTxt.Txt("Current Wait Time") & ": " & FormattedTableWaitTime
            Else
                m_objTablePlanKey.RightText = String.Empty
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Lists every clerk whose security level on this terminal does not ignore terminal
    ''' restrictions and who is locked to a terminal, a location or a payment terminal. The list is
    ''' read-only, with one column per kind of lock.
    ''' </summary>
    Private Function ViewTerminalRestrictions_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        'view all clerks and restrictions on them
        Dim Result As New KEYRETURN_STRUCT

        Result.szText = String.Empty
        Result.szJournalText = String.Empty
        Result.iRetCode = EngineEnums.eNumRetCode.ResultOK

        ' Cache is a SortedList, so clerks are visited in key order and the list keeps that order.
        Dim Cache As System.Collections.SortedList = New cClerk().SortedCache
        Dim objClerk As cClerkRec
        Dim bFound As Boolean = False
        Dim objSecurity As New cClerkSecurity
        Dim objSecRec As cClerkSecurityRec
        Dim objListItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim objList As New ArrayList
        Dim objIRCFile As New cIRCFile
        Dim objLocations As New cLocations
        Dim objEcr As cECRRec
        Dim objLocation As cLocationsRec

        If Cache IsNot Nothing Then
            If Cache.Count > 0 Then
                'loop through and see if any mgr rights
                For Each de As DictionaryEntry In Cache
                    objClerk = CType(de.Value, cClerkRec)
                    If objClerk IsNot Nothing Then
                        'check for mgr
                        objSecRec = objSecurity.FindCache(objClerk.SecurityLevel(gblOptions.cThisECR))
                        If objSecRec IsNot Nothing Then
                            If Not objSecRec.m_bIgnoreTerminalRestriction Then
                                'any clerk which will have a restriction
                                bFound = False
                                objListItem = New CustomControl.RoundedListview.RoundedListViewItem
                                objListItem.SetItem(1, 1, objClerk.ClerkNumberAndName)
                                If objClerk.OnlyAllowedOnEcr > 0 Then
                                    'restricted to one ecr only
                                    bFound = True
                                    ' When the terminal or location number is not in its cache,
                                    ' the bare number is shown with a label instead, such as
                                    ' Terminal 7, so the lock is still visible.
                                    objEcr = objIRCFile.FindCache(objClerk.OnlyAllowedOnEcr)
                                    If objEcr IsNot Nothing Then
                                        objListItem.SetItem(2, 1, objEcr.FormattedDescriptionWithNo)
                                    Else
                                        objListItem.SetItem(2, 1, cUsrTxt.Txt("Terminal") & " " & CStr(objClerk.OnlyAllowedOnEcr))
                                    End If
                                End If
                                If objClerk.OnlyAllowedOnPosLocation > 0 Then
                                    'restricted to a location
                                    bFound = True
                                    objLocation = objLocations.FindCache(CLng(objClerk.OnlyAllowedOnPosLocation))
                                    If objLocation IsNot Nothing Then
                                        objListItem.SetItem(3, 1, objLocation.m_szDescription)
                                    Else
                                        objListItem.SetItem(3, 1, cUsrTxt.Txt("Location") & " " & CStr(objClerk.OnlyAllowedOnPosLocation))
                                    End If
                                End If
                                If objClerk.PaymentOnlyOnECR > 0 Then
                                    'restricted to payment on one ecr only
                                    bFound = True
                                    objEcr = objIRCFile.FindCache(objClerk.PaymentOnlyOnECR)
                                    If objEcr IsNot Nothing Then
                                        objListItem.SetItem(4, 1, objEcr.FormattedDescriptionWithNo)
                                    Else
                                        objListItem.SetItem(4, 1, cUsrTxt.Txt("Terminal") & " " & CStr(objClerk.PaymentOnlyOnECR))
                                    End If
                                End If
                                If bFound Then
                                    objList.Add(objListItem)
                                End If
                            End If
                        End If
                    End If
                Next
                ' An empty list reports an error message instead of opening an empty form, whether
                ' no clerk had a lock or every clerk ignores restrictions.
                If objList.Count > 0 Then
                    Dim objSelectionForm As New frmListSelection

                    objSelectionForm.Title = cUsrTxt.Txt("This Terminal Restriction")
                    objSelectionForm.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Clerk"))
                    objSelectionForm.AddCol(2, "Terminal LockedXX", cUsrTxt.Txt("Terminal Locked"))
                    objSelectionForm.AddCol(3, "Location LockedXX", cUsrTxt.Txt("Location Locked"))
                    objSelectionForm.AddCol(4, "Payment LockedXX", cUsrTxt.Txt("Payment Locked"))
                    objSelectionForm.ShowHeaders = True
                    ' Without an OK button the form only displays the list; nothing is selected or
                    ' returned from it.
                    objSelectionForm.WantOKButton = False
                    For Each objListItem In objList
                        objSelectionForm.AddItem(objListItem)
                    Next

                    objSelectionForm.ShowDialog(m_ObjBaseForm)
                    objSelectionForm.Dispose()
                    objSelectionForm = Nothing
                Else
                    Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Result.szText = cUsrTxt.Txt("No Restrictions For This Terminal")
                End If
            Else
                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.szText = cUsrTxt.Txt("No Clerks")
            End If
        Else
            Result.iRetCode = EngineEnums.eNumRetCode.ResultError
            Result.szText = cUsrTxt.Txt("No Clerks")
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Moves the transaction's current seat backwards, forwards or to a fixed seat, depending on
    ''' the function flags. It then redraws the journal so it reflects the newly current seat.
    ''' </summary>
    Private Function NextSeat_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen) As KEYRETURN_STRUCT
        'Next Seat
        Dim Result As New KEYRETURN_STRUCT

        Result.szText = String.Empty
        Result.szJournalText = String.Empty
        Result.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim objNextSeatFlag As New EposDatabase.FunctionFlags.cNextSeat(objRec)
        Dim lNo As Integer

        'Getflag2 seat to allow for moving down the list rather than up
        If objNextSeatFlag.GetFlag(EposDatabase.FunctionFlags.cNextSeat.Flags.eSeatNoReverseSeatMovement) Then
            'we are moving down the list, so get the current seatno - 1
            lNo = objTrans.CurrentSeatNo
            ' Reverse movement from seat 3 targets seat 2, which is used only if it exists;
            ' otherwise the current seat stays 3. From seat 1 the target is 0, which is always
            ' accepted.
            If lNo > 0 Then
                lNo -= 1
                If lNo > 0 Then
                    If objTrans.SeatExists(lNo) Then
                        objTrans.CurrentSeatNo = lNo
                    End If
                Else
                    objTrans.CurrentSeatNo = 0
                End If
            Else
                'we're on zero or not set, go to the highest
                lNo = objTrans.NextFreeSeatNo - 1
                ' From seat 0 the target wraps to the highest seat, one below NextFreeSeatNo. For
                ' example, NextFreeSeatNo 5 targets seat 4, and when it is 1 or less the seat
                ' becomes 0.
                If lNo > 0 Then
                    If objTrans.SeatExists(lNo) Then
                        objTrans.CurrentSeatNo = lNo
                    End If
                Else
                    objTrans.CurrentSeatNo = 0
                End If
            End If
            objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.eNone, objRearForm)
        Else
            ' A fixed seat number on the function record takes priority over stepping and is set
            ' without checking that the seat exists.
            If objNextSeatFlag.m_lSeatNo > 0 Then
                objTrans.CurrentSeatNo = CInt(objNextSeatFlag.m_lSeatNo)
            Else
                ' Forward movement from seat 2 targets seat 3. If seat 3 does not exist, the loop
                ' flag still makes 3 current; without that flag the seat goes back to 0.
                lNo = objTrans.CurrentSeatNo
                lNo += 1
                If objTrans.SeatExists(lNo) Then
                    objTrans.CurrentSeatNo = lNo
                Else
                    If objNextSeatFlag.GetFlag(EposDatabase.FunctionFlags.cNextSeat.Flags.eSeatNoLoopSeatMovement) Then
                        objTrans.CurrentSeatNo = lNo
                    Else
                        'Flags = 0 or other if at the end of the list then do not recall anymore seats.
                        objTrans.CurrentSeatNo = 0
                    End If
                End If
            End If
            If Result.iRetCode = 0 Then
                objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.eNone, objRearForm)
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Prepares the transaction's active condiment state from the main PLU of the item just sold,
    ''' then opens the condiment lists for that item.
    ''' </summary>
    Private Sub SetCondimentMode(ByVal objJournal As CustomControl.CustomJournal, ByVal eCurrentMode As EngineEnums.eMode, ByRef objTrans As cTransaction, ByVal objTransItem As cTransItem, ByRef objCurrentClerk As cClerkRec, objThisEcr As cECRRec)
        'Set maxprice flag from plu or not
        Dim objPlu As cPlu = New cPlu()
        ' The PLU record is looked up by the main PLU's offset. If it is not in the cache,
        ' SetPriceFromCondiments keeps whatever value it already had.
        Dim objRec As cPluRec = objPlu.FindCache(objTransItem.MainPlu.Offset)
        If objRec IsNot Nothing Then
            objTrans.ActiveCondiment.SetPriceFromCondiments = objRec.PluPriceIsMaxCondimentPrice
        End If
        'in condiment mode Ready to next condiment
        objTrans.ActiveCondiment.MainPluKey = objTransItem.MainPlu.Key
        ' Recording the keyboard, page and key the main item came from ties later condiment
        ' entries to that item, and LastJournalKey points at it in the journal.
        objTrans.ActiveCondiment.SoldFrom_GroupsKeyboard = objTransItem.MainPlu.SoldFrom_GroupsKeyboard
        objTrans.ActiveCondiment.SoldFrom_KeyboardNo = objTransItem.MainPlu.SoldFrom_KeyboardNo
        objTrans.ActiveCondiment.SoldFrom_KeyboardPageNo = objTransItem.MainPlu.SoldFrom_KeyboardPageNo
        objTrans.ActiveCondiment.LastJournalKey = objTransItem.MainPlu.Key
        'set first list
        objTransItem.MainPlu.NewCondiments.SetListPosFromKeyboard(objTransItem.SoldFrom_KeyboardNo)

        'current mode is called before plu entry takes palce, need to exit plu entry BEFORE shoing any cond. forms
        If eCurrentMode = EngineEnums.eMode.ePaymentScreen Then
            ExitCurrentMode(objTrans)
        End If
        ShowCondimentLists(objJournal, objTrans, True, False, True, objCurrentClerk, objThisEcr)
    End Sub

    ''' <summary>
    ''' Shows every tracked order for the selected table or the current transaction in frmTableInfo.
    ''' When none are found it returns an error naming the track.
    ''' </summary>
    Private Function TrackInfo_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim Result As New KEYRETURN_STRUCT

        Result.szText = String.Empty
        Result.szJournalText = String.Empty
        Result.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim objCol As Microsoft.VisualBasic.Collection = Nothing
        Dim lTrackingOffset As Long = 0
        Dim eType As cTransaction.eTrackType
        Dim objTable As CustomControl.TablePlanDetRec
        Dim bSuccess As Boolean = False

        ' MoveFromTable is cleared before anything else, so it is reset even when the function
        ' ends in an error.
        MoveFromTable = Nothing
        If TablePlanMode Then
            lTrackingOffset = 0
            objTable = m_objTablePlan.SelectedTable
            If objTable IsNot Nothing Then
                lTrackingOffset = objTable.m_lTableNo
                eType = cTransaction.eTrackType.eTable
            Else
                Result.bResetFunctionBarPage = False
                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.szText = cUsrTxt.Txt("No Table Selected")
            End If
        Else
            If objTrans IsNot Nothing Then
                eType = objTrans.TrackType
                lTrackingOffset = objTrans.Offset

            Else
                Result.bResetFunctionBarPage = False
                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.szText = cUsrTxt.NoTransaction
            End If
        End If
        ' Both error paths leave lTrackingOffset at 0, so this test also skips the lookup after
        ' them. A transaction whose TrackType is eNone is likewise skipped, with Result still OK.
        If lTrackingOffset > 0 AndAlso eType <> cTransaction.eTrackType.eNone Then
            'get all orders for that tracking no
            Dim objTracking As New cTracking
            objCol = objTracking.GetTrackForInfo(objCurrentClerk, lTrackingOffset, eType, gblOptions.cThisECR, objTrans, bUnattended, gblOptions.szAppPath)
            ' The tracking connection is closed straight after the fetch; the dialog only receives
            ' the returned collection.
            objTracking.Disconnect()
            If objCol IsNot Nothing AndAlso objCol.Count > 0 Then
                Dim objForm As frmTableInfo
                objForm = New frmTableInfo(lTrackingOffset, objJournal, objCol, eType)
                objForm.ShowDialog(m_ObjBaseForm)
                objForm.Dispose()
                bSuccess = True
            End If
            ' A Nothing collection and an empty one both end here, so the operator sees the track
            ' description from GetTrackType followed by Not Available.
            If Not bSuccess Then
                Result.bResetFunctionBarPage = False
                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.szText = GetTrackType(eType, lTrackingOffset) & " " & cUsrTxt.Txt("Not Available")
            End If
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Looks up the cKVDocument orders for the selected table or the current transaction and shows
    ''' them in frmKVTicketInfo, choosing the target the same way as TrackInfo_Function.
    ''' </summary>
    Private Function KVTicketInfo_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim Result As New KEYRETURN_STRUCT

        Result.szText = String.Empty
        Result.szJournalText = String.Empty
        Result.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim lTrackingOffset As Long = 0
        MoveFromTable = Nothing
        Dim eType As cTransaction.eTrackType

        If TablePlanMode Then
            lTrackingOffset = 0
            Dim objTable As CustomControl.TablePlanDetRec = m_objTablePlan.SelectedTable
            If objTable IsNot Nothing Then
                lTrackingOffset = objTable.m_lTableNo
                eType = cTransaction.eTrackType.eTable
            Else
                Result.bResetFunctionBarPage = False
                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.szText = cUsrTxt.Txt("No Table Selected")
            End If
        Else
            If objTrans IsNot Nothing Then
                eType = objTrans.TrackType
                lTrackingOffset = objTrans.Offset
            Else
                Result.bResetFunctionBarPage = False
                Result.iRetCode = EngineEnums.eNumRetCode.ResultError
                Result.szText = cUsrTxt.NoTransaction
            End If
        End If
        ' The form opens with whatever GetKVOrders returns, with no count check here, and Result
        ' stays OK either way.
        If lTrackingOffset > 0 AndAlso eType <> cTransaction.eTrackType.eNone Then
            'get all KV orders for that tracking no
            Dim lKVDocid As Long = cKVDocument.GetDOCID(gblOptions.cThisECR)
            Dim objDoc As New cKVDocument(lKVDocid, gblOptions.cThisECR.BusinessDate, gblOptions.szVersionString, gblOptions.cThisECR.BusinessDate)
            ' The track type is passed as its integer value, together with order status eNone and
            ' the terminal's business date taken from gblOptions.
            Dim objResult As cKVDocument.cGetKVOrdersResult = objDoc.GetKVOrders(CInt(eType), lTrackingOffset, cKVDocument.cKVDocHeadRec.eOrderStatus.eNone, True, gblOptions.szAppPath, gblOptions.cThisECR, 0)

            Dim objForm = New frmKVTicketInfo(lTrackingOffset, eType, objResult)
            objForm.ShowDialog(m_ObjBaseForm)
            objForm.Dispose()
        End If

        Return Result
    End Function


#End Region


    ''' <summary>
    ''' Fills the report viewer, on its own thread, with the terminal's details shown in program
    ''' mode: version, terminal, address, business date, licence, company, location and master.
    ''' </summary>
    Private Sub ProgramReport()
        ' If either the viewer or this terminal's record is missing there is nothing to show, so
        ' the viewer is left as it is.
        If m_objReportViewer Is Nothing OrElse gblOptions.cThisECR Is Nothing Then Exit Sub

        ' When called from another thread, the method runs itself again on the viewer's thread
        ' through Invoke and then returns. Any exception from that call goes to DoAssert instead
        ' of propagating.
        If m_objReportViewer.InvokeRequired Then
            Try
                m_objReportViewer.Invoke(New DelegateProgramReport(AddressOf ProgramReport))
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Exit Sub
        End If

        Dim szMaster As String = cUsrTxt.Txt("Local Mode")
        ' Master shows the master terminal's number when it is above 0, and Local Mode otherwise.
        If cTracking.MasterTerminal.EcrNo > 0 Then szMaster = CStr(cTracking.MasterTerminal.EcrNo)

        m_objReportViewer.ClearReport()
        ' Each inner array is one label and value pair, added in this order as a two-column line.
        For Each arrLine As String() In New String()() {
                New String() {cUsrTxt.Txt("Version"), gblOptions.szVersionString},
                New String() {cUsrTxt.Txt("Terminal"), gblOptions.cThisECR.EcrNo & " " & gblOptions.cThisECR.Description},
                New String() {cUsrTxt.Txt("IP Address"), gblOptions.cThisECR.IPAddress},
                New String() {cUsrTxt.Txt("Business Date"), gblOptions.cThisECR.BusinessDate.ToShortDateString},
                New String() {cUsrTxt.Txt("Licence"), CStr(gblOptions.objLicenceInfo.m_lLicenceNo)},
                New String() {cUsrTxt.Txt("Company"), cGlobalOptions.GetOption.CompanyCode & " " & CompanyDescription},
                New String() {cUsrTxt.Txt("Location"), cGlobalOptions.GetOption.LocationCode & " " & LocationDescription},
                New String() {cUsrTxt.Txt("Master"), szMaster}}
            m_objReportViewer.AddLine(arrLine, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)
        Next
    End Sub

    ''' <summary>
    ''' The table wait time last entered or received, as hours and minutes; empty when none is set.
    ''' </summary>
    Private ReadOnly Property FormattedTableWaitTime() As String
        Get
            ' The value is read fresh on every access from the same eTableWaitTime next number
            ' that TableFoodWaitingTime_Function writes.
            Dim lMinutes As Long = New cControl().GetNextNo(cControl.ControlTypes.eTableWaitTime)
            ' A stored 0 or a negative value means no wait time is set, so the result is empty and
            ' the table plan key text is cleared.
            If lMinutes < 1 Then Return String.Empty
            ' Under an hour the result is shown as minutes, so 45 gives 45 Mins. Otherwise integer
            ' division and Mod give hours and zero-padded minutes, so 135 gives 2:15 and 60 gives
            ' 1:00.
            If lMinutes < 60 Then Return lMinutes & " " & cUsrTxt.Txt("Mins")
            Return (lMinutes \ 60) & ":" & (lMinutes Mod 60).ToString("00")
        End Get
    End Property
End Class
