' Opens a table or tab number as the till's current track, in three stages. First it refuses when
' the current transaction is in refund, wastage, paid-out, paid-in, deposit-taken or
' ledger-settlement mode. It then takes the number from the argument or a keypad prompt and checks
' it against the configured maximum and the table plan. Then, holding an engine-wide lock, it
' applies area security, the already-open test, the destination-item calculation and the
' reservation and waiting-time prompts. Finally it transfers the current transaction onto the
' destination, or stores it and recalls the destination, or just recalls the destination, then
' refreshes the journal and applies reservation covers and transaction codes.
Imports CustomControl
Imports EposDatabase

Partial Public Class cEposEngine : Inherits cEngineBase

    ''' <summary>
    ''' Returns True when the destination was opened, or when it is already the current track and
    ''' bIfTableCurrentlyOpenReturnTrue is set; otherwise it returns False. objTrans is the current
    ''' transaction on entry and, on a successful recall, is replaced by the destination track. With
    ''' bUnattended every message box is skipped, and the keypad entry, the held-table prompt and
    ''' the waiting-time prompt all count as a refusal. Unattended callers therefore need to pass an
    ''' lTableNo of at least 1.
    ''' </summary>
    Private Function OpenTable(ByRef objJournal As CustomJournal, _
                               ByRef objTrans As cTransaction, _
                               Optional ByVal eType As cTransaction.eTrackType = cTransaction.eTrackType.eTab, _
                               Optional ByVal bShowMoveItems As Boolean = True, _
                               Optional ByVal lTableNo As Long = 0, _
                               Optional ByVal bCheckTablePlan As Boolean = False, _
                               Optional ByVal bCheckLogoffOnTableXFerFlag As Boolean = False, _
                               Optional ByVal bIfTableCurrentlyOpenReturnTrue As Boolean = False, _
                               Optional ByRef objCurrentClerk As cClerkRec = Nothing, _
                               Optional ByRef objKeyEventArgs As PosLinkKeyEventArgs = Nothing, _
                               Optional ByRef objRearForm As CustomControl.frmRearScreen = Nothing, _
                               Optional ByVal bUnattended As Boolean = False, _
                               Optional ByVal bIgnoreReservationPrompt As Boolean = False, _
                               Optional ByVal szReservationCheckID As String = "", _
                               Optional ByVal szTableReservationRef As String = "", _
                               Optional ByVal objFromTablePlanRec As CustomControl.TablePlanDetRec = Nothing, _
                               Optional ByRef objRearDisplay As cRearDisplay = Nothing, _
                               Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing, _
                               Optional ByRef objCCTVDevice As cCCTVDevice = Nothing) As Boolean

        ' Resolved destination number; it starts at 0 and is set either from lTableNo or from the
        ' keypad entry.
        Dim lTable As Long
        ' One tracking object is shared by CalcDestItems, the reservation lookup, StoreTrack and
        ' GetTrack. The refusal, store-and-recall and recall-only branches disconnect it before
        ' leaving the locked block.
        Dim objTracking As New cTracking


        ' Set by any check that refuses the open. Once it is True, each later step is skipped. The
        ' result is Not bDontOpen unless bTableCurrentlyOpen overrides it.
        Dim bDontOpen As Boolean = False
        Dim bIsTabSwitch As Boolean = False
        ' First confirmed reservation found for the table by the internal reservation lookup.
        ' After a successful open it is used to update the reservation status and to seed the
        ' covers.
        Dim objReservation As cReservationRec = Nothing
        ' Set only when the destination is already the current track and the caller asked for True
        ' in that case. It makes the method return True even though bDontOpen is also set.
        Dim bTableCurrentlyOpen As Boolean = False
        ' Passed to DoTransferMergeTrackProc and not read again in this method.
        Dim objReservationResponse As cResTableInterface.cResult = Nothing

        ' A disabled table-plan entry is refused before any other check, including the mode checks
        ' below. The message shows lTableNo, the number as passed in, not a number entered at the
        ' prompt.
        If objFromTablePlanRec IsNot Nothing Then
            If objFromTablePlanRec.m_bTableDisabled Then
                If bUnattended Then
                Else
                    SafeShowMsgBox(cUsrTxt.Txt("Table Error"), _
                                   cUsrTxt.Txt("Table") & " " & lTableNo & " " & cUsrTxt.Txt("Is Not In Use"), _
                               30, _
                               cUsrTxt.Txt("OK"))
                End If
                Return False
            End If
        End If

        ' Tabs skip the table plan. bIsTabSwitch tells the keypad form and the security checks
        ' that a tab is wanted, and clearing bCheckTablePlan skips the existence check further
        ' down.
        If eType = cTransaction.eTrackType.eTab Then
            bIsTabSwitch = True
            bCheckTablePlan = False
        End If


        ' Each mode check below shows a message that names "Tables" or "Tabs" from eType (blank
        ' for any other track type) and returns False at once, before any number is asked for.
        If objTrans IsNot Nothing Then
            If objTrans.RefundFlags.IsRefund Then
                Dim szTrackName As String = String.Empty
                Select Case eType
                    Case cTransaction.eTrackType.eTable : szTrackName = cUsrTxt.Txt("Tables")
                    Case cTransaction.eTrackType.eTab : szTrackName = cUsrTxt.Txt("Tabs")
                    Case Else
                End Select
                If bUnattended Then
                Else
                    SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                   cUsrTxt.Txt("You Cannot Open ") & " " & szTrackName & " " & cUsrTxt.Txt("In Refund Mode"), _
                                   30, _
                                   cUsrTxt.Txt("OK"))
                End If
                Return False
            Else
                ' Outside refund mode, a current transaction whose seating area prohibits track
                ' transfer cannot move to another table or tab. A SeatingArea of 0, or an area not
                ' found in the cache, skips this test.
                If objTrans.SeatingArea > 0 Then
                    Dim objSeatArea As cSeatingAreasRec = New cSeatingAreas().FindCache(objTrans.SeatingArea)
                    If objSeatArea IsNot Nothing Then
                        If objSeatArea.ProhibitTrackTransfer Then
                            If bUnattended Then
                            Else
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                               cUsrTxt.Txt("You Cannot Transfer This Track"), _
                                               30, _
                                               cUsrTxt.Txt("OK"))
                            End If
                            Return False
                        End If
                    End If
                End If
            End If
        End If

        ' A wastage transaction cannot open a table or tab either; the message is built the same
        ' way as the refund one.
        If objTrans IsNot Nothing Then
            If objTrans.WastageFlags.IsWastage Then
                Dim szTrackName As String = String.Empty
                Select Case eType
                    Case cTransaction.eTrackType.eTable : szTrackName = cUsrTxt.Txt("Tables")
                    Case cTransaction.eTrackType.eTab : szTrackName = cUsrTxt.Txt("Tabs")
                    Case Else
                End Select
                If bUnattended Then
                Else
                    SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                   cUsrTxt.Txt("You Cannot Open ") & " " & szTrackName & " " & cUsrTxt.Txt("In Wastage Mode"), _
                                   30, _
                                   cUsrTxt.Txt("OK"))
                End If
                Return False
            End If
        End If

        ' Paid-out, paid-in and deposit-taken are tested in that order, and only the first match
        ' shows a message.
        If objTrans IsNot Nothing Then
            If objTrans.IsPaidOut Then
                Dim szTrackName As String = String.Empty
                Select Case eType
                    Case cTransaction.eTrackType.eTable : szTrackName = cUsrTxt.Txt("Tables")
                    Case cTransaction.eTrackType.eTab : szTrackName = cUsrTxt.Txt("Tabs")
                    Case Else
                End Select
                If bUnattended Then
                Else
                    SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                   cUsrTxt.Txt("You Cannot Open ") & " " & szTrackName & " " & cUsrTxt.Txt("In Paid Out Mode"), _
                                   30, _
                                   cUsrTxt.Txt("OK"))
                End If
                Return False
            Else
                If objTrans.IsPaidIn Then
                    Dim szTrackName As String = String.Empty
                    Select Case eType
                        Case cTransaction.eTrackType.eTable : szTrackName = cUsrTxt.Txt("Tables")
                        Case cTransaction.eTrackType.eTab : szTrackName = cUsrTxt.Txt("Tabs")
                        Case Else
                    End Select
                    If bUnattended Then
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                       cUsrTxt.Txt("You Cannot Open ") & " " & szTrackName & " " & cUsrTxt.Txt("In Paid In Mode"), _
                                       30, _
                                       cUsrTxt.Txt("OK"))
                    End If
                    Return False
                Else
                    If objTrans.IsDepositTaken Then
                        Dim szTrackName As String = String.Empty
                        Select Case eType
                            Case cTransaction.eTrackType.eTable : szTrackName = cUsrTxt.Txt("Tables")
                            Case cTransaction.eTrackType.eTab : szTrackName = cUsrTxt.Txt("Tabs")
                            Case Else
                        End Select
                        If bUnattended Then
                        Else
                            SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                           cUsrTxt.Txt("You Cannot Open ") & " " & szTrackName & " " & cUsrTxt.Txt("In Deposit Taken In Mode"), _
                                           30, _
                                           cUsrTxt.Txt("OK"))
                        End If
                        Return False
                    End If
                End If
                ' Ledger settlement is tested whenever the transaction is not paid out, and it is
                ' reached only if neither paid-in nor deposit-taken has already returned.
                If objTrans.IsLedgerSettlement Then
                    Dim szTrackName As String = String.Empty
                    Select Case eType
                        Case cTransaction.eTrackType.eTable : szTrackName = cUsrTxt.Txt("Tables")
                        Case cTransaction.eTrackType.eTab : szTrackName = cUsrTxt.Txt("Tabs")
                        Case Else
                    End Select
                    If bUnattended Then
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                       cUsrTxt.Txt("You Cannot Open ") & " " & szTrackName & " " & cUsrTxt.Txt("In Ledger Settlement In Mode"), _
                                       30, _
                                       cUsrTxt.Txt("OK"))
                    End If
                    Return False
                End If
            End If
        End If



        ' Plan head and detail lookups used to find a table's plan level and whether that plan
        ' ignores table reservations.
        Dim cTblPlanHead As New cTablePlanHead
        Dim cTblPlanDetRec As cTablePlanDetRec = Nothing
        Dim cTblPlanDet As New cTablePlanDet

        ' A number below 1 means the caller leaves the choice to the user. An unattended call
        ' cannot prompt, so it cancels and returns False here.
        If lTableNo < 1 Then
            If lTable = 0 Then
                Dim bCancel As Boolean = False

                If bUnattended Then
                    bCancel = True
                Else
                    ' The entry form is told whether a tab is wanted and is given the current
                    ' transaction. Cancel aborts the whole open once the form has been disposed.
                    Dim frmTable As New frmTableEntry(bIsTabSwitch, objTrans)
                    frmTable.ShowDialog(m_ObjBaseForm)
                    If frmTable.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        bCancel = True
                    Else
                        ' A choice made from the track master list drops the table-plan existence
                        ' check for this call.
                        If bCheckTablePlan AndAlso frmTable.SelectedFromTrackMaster Then
                            bCheckTablePlan = False
                        End If
                        ' The form's returned text is converted to the destination number. For a
                        ' table, the plan entry is then looked up to pick up its reservation
                        ' reference and its plan's reservation setting.
                        lTable = StringToLong(frmTable.ReturnString)
                        If eType = cTransaction.eTrackType.eTable Then
                            cTblPlanDetRec = cTblPlanDet.FindCache(lTable)
                            If cTblPlanDetRec IsNot Nothing Then
                                ' For a table picked at the prompt, the plan entry's reservation
                                ' reference replaces the szTableReservationRef argument. When
                                ' lTableNo is supplied, the argument is kept as passed.
                                szTableReservationRef = cTblPlanDetRec.ResTableRef
                                If bIgnoreReservationPrompt = False Then
                                    ' The plan head is found from the detail's m_Level. Its
                                    ' m_bIgnoreTableReservations can only switch the bookings
                                    ' prompt off, because this runs only while
                                    ' bIgnoreReservationPrompt is still False.
                                    Dim objTBLPlan As cTablePlanHeadRec = cTblPlanHead.FindCache(cTblPlanDetRec.m_Level)
                                    If objTBLPlan IsNot Nothing Then
                                        bIgnoreReservationPrompt = objTBLPlan.m_bIgnoreTableReservations
                                    End If
                                End If
                            End If
                        End If

                    End If
                    ' The form is disposed on both OK and Cancel before the cancel flag is acted
                    ' on.
                    frmTable.Dispose()
                    frmTable = Nothing
                End If

                If bCancel Then
                    Return False
                End If
            End If
        Else
            ' A caller-supplied number is used as given and still goes through the maximum and
            ' plan checks below. For tables, only the plan's ignore-reservations setting is read
            ' here; the reservation reference stays as passed.
            lTable = lTableNo
            If eType = cTransaction.eTrackType.eTable Then
                If bIgnoreReservationPrompt = False Then
                    cTblPlanDetRec = cTblPlanDet.FindCache(lTable)
                    If cTblPlanDetRec IsNot Nothing Then
                        Dim objTBLPlan As cTablePlanHeadRec = cTblPlanHead.FindCache(cTblPlanDetRec.m_Level)
                        If objTBLPlan IsNot Nothing Then
                            bIgnoreReservationPrompt = objTBLPlan.m_bIgnoreTableReservations
                        End If
                    End If
                End If
            End If
        End If

        ' A maximum of 0 means no limit. For example, with MaxTableNo 50, table 51 is refused and
        ' 50 is allowed. The test applies only when eType is eTable.
        If eType = cTransaction.eTrackType.eTable AndAlso _
    cGlobalOptions.GetOption.MaxTableNo > 0 AndAlso _
    lTable > cGlobalOptions.GetOption.MaxTableNo Then
            If bUnattended Then
            Else
                SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                   cUsrTxt.Txt("Maximum Table Number Is") & " " & cGlobalOptions.GetOption.MaxTableNo, 30, cUsrTxt.Txt("OK"))
            End If
            Return False
        End If

        ' Tabs have their own limit, MaxTabNo, applied the same way and only when eType is eTab.
        If eType = cTransaction.eTrackType.eTab AndAlso _
          cGlobalOptions.GetOption.MaxTabNo > 0 AndAlso _
          lTable > cGlobalOptions.GetOption.MaxTabNo Then
            If bUnattended Then

            Else
                SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                       cUsrTxt.Txt("Maximum Tab Number Is") & " " & cGlobalOptions.GetOption.MaxTabNo, 30, cUsrTxt.Txt("OK"))
            End If

            Return False
        End If

        ' Starts True, so tabs and calls without bCheckTablePlan count as existing.
        Dim bExists As Boolean = True
        ' Only table opens with plan checking on reach this block. The disabled flag is tested
        ' again, and this message shows the resolved lTable.
        If bCheckTablePlan And bIsTabSwitch = False Then
            If objFromTablePlanRec IsNot Nothing Then
                If objFromTablePlanRec.m_bTableDisabled Then
                    If bUnattended Then
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Table Error"), _
                                       cUsrTxt.Txt("Table") & " " & lTable & " " & cUsrTxt.Txt("Is Not In Use"), _
                                       30, _
                                       cUsrTxt.Txt("OK"))
                    End If
                    Return False
                End If
            End If
            ' A separate detail lookup is created and closed just for this existence test. A table
            ' with no cached plan entry is reported as not existing.
            Dim cTbl As New cTablePlanDet
            If cTbl.FindCache(lTable) Is Nothing Then
                bExists = False
            End If
            cTbl.Close()
            cTbl = Nothing
        End If

        If bExists = False Then
            If bUnattended Then
            Else
                SafeShowMsgBox(cUsrTxt.Txt("Table Error"), _
                               cUsrTxt.Txt("Table") & " " & lTable & " " & cUsrTxt.Txt("Does Not Exist"), _
                               30, _
                               cUsrTxt.Txt("OK"))
            End If
            Return False
        Else
            ' With a resolved number of 0, which is possible when the entry converts to 0 and the
            ' plan check is off, the locked block is skipped and the method returns True without
            ' opening anything.
            If lTable > 0 Then
                ' Everything from here runs under m_objOpenTableSyncLock, so callers sharing this
                ' engine cannot interleave security checks, transfers, stores and recalls. Modal
                ' prompts below are shown while the lock is held, so another caller waits until
                ' they are answered.
                SyncLock m_objOpenTableSyncLock
                    Try
                        ' cTrans keeps the transaction that was current on entry. objTrans is
                        ' later overwritten by the recalled track, and the transfer and restore
                        ' steps need the original.
                        Dim cTrans As cTransaction = objTrans


                        ' The area restriction applies only when clerk security is loaded, the
                        ' clerk may not open any table in any area, the destination is a table,
                        ' and this terminal has UseRestrictedTableSecurity set. Otherwise nothing
                        ' is checked here.
                        If bDontOpen OrElse _
                            gblOptions.objClerkSecurity Is Nothing OrElse _
                            gblOptions.objClerkSecurity.m_bAllowedToOpenAnyTableInAnyArea = True OrElse _
                            (bIsTabSwitch Or Not gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.UseRestrictedTableSecurity)) Then
                            'Do Nothing Further
                        ElseIf bDontOpen = False Then
                            Dim lSeatingArea As Long = 0
                            ' For example, table 12 zoned to area 3 on a terminal whose
                            ' DefaultSeatArea is 2 is refused. A table with no zone (0), or a
                            ' terminal with no default area (0), passes.
                            lSeatingArea = New cSeatingAreaTableZones().FindZone(lTable)
                            If lSeatingArea > 0 AndAlso gblOptions.cThisECR.DefaultSeatArea > 0 Then
                                If lSeatingArea <> gblOptions.cThisECR.DefaultSeatArea Then
                                    If bUnattended Then
                                    Else
                                        SafeShowMsgBox(cUsrTxt.Txt("Table Error"), _
                                                       cUsrTxt.Txt("Table") & " " & lTable & " " & cUsrTxt.Txt("Not Allowed In This Area"), _
                                                       30, _
                                                       cUsrTxt.Txt("OK"))
                                    End If
                                    bDontOpen = True
                                End If
                            End If
                        End If

                        ' The already-open test needs a current transaction. With none, any table
                        ' or tab may be opened.
                        If bDontOpen = True OrElse _
                                objTrans Is Nothing Then
                            'Do nothing here
                        Else
                            If bIsTabSwitch Then
                                ' Opening the tab that is already current is refused, silently and
                                ' with a True result when bIfTableCurrentlyOpenReturnTrue is set.
                                ' For example, current tab 7 and a request for tab 7 is refused. A
                                ' current table 7 does not block tab 7, because TrackType must
                                ' match too.
                                If objTrans.TrackType = cTransaction.eTrackType.eTab And objTrans.Offset = lTable Then
                                    If bIfTableCurrentlyOpenReturnTrue Then
                                        bTableCurrentlyOpen = True
                                    Else
                                        If bUnattended Then
                                        Else
                                            SafeShowMsgBox(cUsrTxt.Txt("Table Open Error"), _
                                                           cUsrTxt.Txt("Tab") & " " & lTable & " " & cUsrTxt.Txt("Currently Open"), _
                                                       30, _
                                                       cUsrTxt.Txt("OK"))
                                        End If
                                    End If
                                    bDontOpen = True
                                End If
                            Else
                                ' The same rule for tables: the current table with the same Offset
                                ' as the requested number counts as already open.
                                If objTrans.TrackType = cTransaction.eTrackType.eTable And objTrans.Offset = lTable Then
                                    If bIfTableCurrentlyOpenReturnTrue Then
                                        bTableCurrentlyOpen = True
                                    Else
                                        If bUnattended Then
                                        Else
                                            SafeShowMsgBox(cUsrTxt.Txt("Table Open Error"), _
                                                           cUsrTxt.Txt("Table") & " " & lTable & " " & cUsrTxt.Txt("Currently Open"), _
                                                       30, _
                                                       cUsrTxt.Txt("OK"))
                                        End If
                                    End If
                                    bDontOpen = True
                                End If
                            End If
                        End If

                        ' The transfer/merge prohibition is read from clerk security only for a
                        ' real clerk (ClerkID above 0). It is applied later only when both the
                        ' current and destination tracks are tables.
                        Dim bPreventTableTransfer As Boolean = False
                        If bDontOpen = True Then
                            'Do nothing here
                        Else
                            If objCurrentClerk IsNot Nothing Then
                                If objCurrentClerk.ClerkID > 0 Then
                                    If gblOptions.objClerkSecurity IsNot Nothing Then
                                        bPreventTableTransfer = gblOptions.objClerkSecurity.m_bDisableTableTransferMerge
                                    End If
                                End If
                            End If
                        End If

                        Dim cIterms As cCalcDestItemsResult
                        ' A refused open gets an empty result, so later checks can still read
                        ' m_szError and m_iDestItems without calling CalcDestItems.
                        If bDontOpen = True Then
                            cIterms = New cCalcDestItemsResult
                        Else
                            ' CalcDestItems reports an error text, which refuses the open, and
                            ' m_iDestItems. A count of 0 is what enables the held-table and
                            ' waiting-time prompts below.
                            cIterms = CalcDestItems(gblOptions.cThisECR, objTracking, eType, lTable, objCurrentClerk, objTrans, bUnattended, cLog.eLogType.eOpenTable)
                        End If


                        If bDontOpen = False AndAlso cIterms.m_szError.Length > 0 Then
                            If bUnattended Then
                            Else
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), _
                                               cIterms.m_szError, _
                                               30, _
                                               cUsrTxt.Txt("OK"))
                            End If
                            bDontOpen = True
                        End If

                        If bDontOpen = False AndAlso eType = cTransaction.eTrackType.eTable Then
                            ' The held-table check runs only for tables using the internal
                            ' reservation interface when the destination has no items. The lookup
                            ' itself is skipped in local mode.
                            If m_objResInterface.InterfaceType = cInterfaces.cTableResInterface.enumReservationInterface.eInternal Then
                                If cIterms.m_iDestItems = 0 Then
                                    If gblOptions.bSystemInLocalMode = False Then
                                        ' Only confirmed reservations for this table are
                                        ' requested. The first entry of the collection, index 1,
                                        ' is the one used.
                                        Dim objRes As cTracking.cTrackMasterResult = objTracking.GetReservations(lTable, cReservationRec.eStatus.eConfirmed, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                                        If objRes.Result = cTracking.eTrackMasterResponse.eSucess Then
                                            If objRes.CollectionResult IsNot Nothing Then
                                                If objRes.CollectionResult.Count > 0 Then objReservation = objRes.CollectionResult.Item(1)
                                            End If
                                        End If
                                    End If


                                    ' A hold refuses unattended calls outright. Attended users can
                                    ' continue, or press the second button, Cancel, to refuse.
                                    If objReservation IsNot Nothing Then
                                        If bUnattended Then
                                            bDontOpen = True
                                        Else
                                            If SafeShowMsgBox(cUsrTxt.Txt("Hold Table"), _
                                                              cUsrTxt.Txt("Table Is On Hold For Customer") & vbCrLf & _
                                                              objReservation.m_szCustomerName, _
                                                              30, _
                                                              cUsrTxt.Txt("Continue"), cUsrTxt.Txt("Cancel")) = frmPopupBase.eButtonSelected.eButton2 Then
                                                bDontOpen = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The waiting-time prompt is for an empty table. The destination must have
                        ' m_iDestItems of 0, the current transaction must have no items or not
                        ' exist, and FormattedTableWaitTime must be non-empty.
                        If bDontOpen = False AndAlso eType = cTransaction.eTrackType.eTable And cIterms.m_iDestItems = 0 Then
                            Dim lTransItemCount As Long = 0
                            If cTrans IsNot Nothing Then lTransItemCount = cTrans.AllTransItemsCount
                            If lTransItemCount = 0 Then
                                If FormattedTableWaitTime.Length > 0 Then
                                    If bUnattended Then
                                        bDontOpen = True
                                    Else
                                        If SafeShowMsgBox(cUsrTxt.Txt("Info"), _
                                                 cUsrTxt.Txt("Current Waiting Time") & vbCrLf & FormattedTableWaitTime, _
                                                 30, _
                                                 cUsrTxt.Txt("OK"), _
                                                 cUsrTxt.Txt("Cancel")) = frmPopupBase.eButtonSelected.eButton2 Then
                                            bDontOpen = True
                                        End If
                                    End If
                                End If

                            End If
                        End If

                        ' Three paths follow. The current transaction is transferred when
                        ' bValidTrack holds. It is stored and the destination recalled when it
                        ' does not qualify. With no current transaction, the destination is simply
                        ' recalled.
                        If bDontOpen = False Then

                            If cTrans IsNot Nothing Then

                                ' Tables and tabs always qualify for transfer. Any other track
                                ' type, such as retail, qualifies only if it holds items, so an
                                ' empty one is stored instead.
                                Dim bValidTrack As Boolean = False
                                Select Case cTrans.TrackType
                                    Case cTransaction.eTrackType.eTable : bValidTrack = True
                                    Case cTransaction.eTrackType.eTab : bValidTrack = True
                                    Case Else
                                        If cTrans.AllTransItemsCount > 0 Then bValidTrack = True
                                End Select

                                Dim bTransfered As Boolean = False
                                Dim bDontPrintFromMerge As Boolean = False

                                If bValidTrack Then
                                    ' With DontPrintFromMerge set, a non-retail track is not
                                    ' merged. It is stored and the destination recalled, and
                                    ' bDontPrintFromMerge feeds StoreTrack and enables the kitchen
                                    ' preview below.
                                    If cTrans.TrackType <> cTransaction.eTrackType.eRetail AndAlso cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DontPrintFromMerge) Then
                                        bValidTrack = False
                                        bDontPrintFromMerge = True
                                    End If
                                End If
                                If bValidTrack Then
                                    ' The clerk's prohibition blocks only table-to-table moves.
                                    ' After the refusal the tracking connection is disconnected in
                                    ' the Else branch.
                                    If bPreventTableTransfer AndAlso eType = cTransaction.eTrackType.eTable AndAlso objTrans IsNot Nothing AndAlso objTrans.TrackType = cTransaction.eTrackType.eTable Then
                                        If bUnattended Then
                                        Else
                                            SafeShowMsgBox("Table Error", cUsrTxt.Txt("You are not permitted to transfer or merge tables"), 30, cUsrTxt.Txt("OK"))
                                        End If

                                        bDontOpen = True
                                    End If
                                    If bDontOpen = False Then

                                        ' Transfer or merge of the current transaction onto the
                                        ' destination. It receives the destination item count, the
                                        ' full cIterms result, the reservation values and the
                                        ' logoff-on-transfer flag.
                                        DoTransferMergeTrackProc(gblOptions.cThisECR, _
                                                                 cTrans, _
                                                                 objTrans, _
                                                                 objTracking, _
                                                                 objCurrentClerk, _
                                                                 objJournal, _
                                                                 bCheckLogoffOnTableXFerFlag, _
                                                                 bIgnoreReservationPrompt, _
                                                                 cIterms.m_iDestItems, _
                                                                 eType, _
                                                                 lTable, _
                                                                 bShowMoveItems, _
                                                                 objRearForm, _
                                                                 bDontOpen, _
                                                                 objReservationResponse, _
                                                                 bTransfered, _
                                                                 szReservationCheckID, _
                                                                 szTableReservationRef, _
                                                                 objKeyEventArgs, _
                                                                 bUnattended, _
                                                                 objRearDisplay, _
                                                                 objCCTVDevice, _
                                                                 objSalesBroadcast, _
                                                                 cIterms)
                                    Else
                                        objTracking.Disconnect()
                                    End If
                                Else
                                    ' Selected allergens are captured by m_lOffset before the
                                    ' track is stored; a duplicate offset keeps the first record.
                                    ' They are reapplied to the recalled track, or put back onto
                                    ' cTrans if the recall returns nothing.
                                    Dim objAllergens As New Hashtable
                                    If cTrans.Allergens IsNot Nothing Then
                                        For Each obj As cAllergenRec In cTrans.Allergens.Items()
                                            If obj.m_bSelected = True Then
                                                If objAllergens.ContainsKey(obj.m_lOffset) = False Then
                                                    objAllergens.Add(obj.m_lOffset, obj)
                                                End If
                                            End If
                                        Next
                                    End If

                                    If bDontOpen = False Then
                                        If bDontPrintFromMerge Then
                                            ' The kitchen preview runs only when merge printing is
                                            ' suppressed and the allocation-region option is on.
                                            ' An error result keeps the current transaction as
                                            ' objTrans and refuses.
                                            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisplayAllocationRegionOnKitchenPrinter) Then
                                                Dim objPreRecallReturnVal As KEYRETURN_STRUCT = ShowKPPreview(cTrans, objCurrentClerk)
                                                If objPreRecallReturnVal.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                                                    objTrans = cTrans
                                                    bDontOpen = True
                                                End If
                                            End If
                                        End If

                                        If bDontOpen = False Then
                                            Dim objNextResResult As cResTableInterface.cResult = Nothing
                                            ' The bookings prompt runs unless reservations are
                                            ' ignored. Cancel refuses only when the reservation
                                            ' interface disallows cancelling. The result is kept
                                            ' for AllocateTableBooking after the recall.
                                            If Not bIgnoreReservationPrompt Then
                                                objNextResResult = ShowTableBookings(eType, _
                                                             lTable, _
                                                             cIterms, _
                                                             objCurrentClerk, _
                                                             szReservationCheckID, _
                                                             szTableReservationRef, _
                                                             objTrans, _
                                                             bUnattended)
                                                If objNextResResult IsNot Nothing Then
                                                    If objNextResResult.UserPressedCancel AndAlso _
                                                        Not m_objResInterface.AllowCancel Then
                                                        bDontOpen = True
                                                    End If
                                                End If
                                            End If
                                            If bDontOpen Then
                                            Else
                                                ' Allergens are cleared on the current transaction
                                                ' only here, after every refusal check, just before
                                                ' it is stored.
                                                cTrans.ClearAllergens()

                                                ' Stores the current transaction as its own track
                                                ' before the destination is recalled.
                                                ' bDontPrintFromMerge goes into two print-related
                                                ' arguments, and any status other than eOK refuses
                                                ' the open.
                                                Dim objStoreTrackResult As cTracking.cStoreTrackResult = StoreTrack(objTracking, _
                                                          objJournal, _
                                                          cTrans, _
                                                          -1, _
                                                          bDontPrintFromMerge, _
                                                          bDontPrintFromMerge, _
                                                          False, _
                                                          False, _
                                                          False, _
                                                          False, _
                                                          True, _
                                                          False, _
                                                          False, _
                                                          m_objResInterface, _
                                                          m_ObjBaseForm, _
                                                          False, _
                                                          objCurrentClerk, _
                                                          objRearForm, _
                                                          False, _
                                                          False, _
                                                          m_objBillLodege, _
                                                          gblOptions.cThisECR, _
                                                          m_objPosError, _
                                                          "OpenTable2", _
                                                          bUnattended, _
                                                          m_objTabNotifications, _
                                                          gblOptions.szAppPath, _
                                                          objRearDisplay, _
                                                          objCCTVDevice, _
                                                          objSalesBroadcast, _
                                                          GetCurrentSession())
                                                If objStoreTrackResult.m_eStatus <> cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                                    bDontOpen = True
                                                End If
                                                If bDontOpen = False Then
                                                    ' Recalls the destination track, passing the
                                                    ' just-stored cTrans. objCurrentClerk is
                                                    ' dereferenced for its training and engineer flags,
                                                    ' so this path needs a clerk.
                                                    Dim objTrackResult As cTracking.cGetTrackResult = objTracking.GetTrack(objJournal, _
                                                                                               True, _
                                                                                               eType, _
                                                                                               lTable, _
                                                                                               True, _
                                                                                               False, _
                                                                                               objCurrentClerk.TrainingClerk, _
                                                                                               m_objStatusBarTop, _
                                                                                               m_objStatusBarBottom, _
                                                                                               -1, _
                                                                                               m_ObjBaseForm, _
                                                                                               String.Empty, _
                                                                                               String.Empty, _
                                                                                               False, _
                                                                                               False, _
                                                                                               objCurrentClerk.EngineerClerk, _
                                                                                               cTrans, _
                                                                                               objRearForm, _
                                                                                               m_objBillLodege, _
                                                                                               CurrentMode, _
                                                                                               objCurrentClerk, _
                                                                                               objTrans, _
                                                                                               gblOptions.cThisECR, _
                                                                                               bUnattended, _
                                                                                               Nothing, _
                                                                                               objRearDisplay, _
                                                                                               objCCTVDevice, _
                                                                                               objSalesBroadcast, _
                                                                                               "openTable", _
                                                                                               GetCurrentSession(), _
                                                                                               gblOptions.szAppPath)
                                                    ' The recalled track becomes current. If the recall
                                                    ' returns Nothing, the restore step below puts the
                                                    ' original back.
                                                    objTrans = objTrackResult.m_objTrans
                                                    If objTrans IsNot Nothing Then
                                                        ' Bookings are allocated to the recalled track using
                                                        ' the prompt's result, which may be Nothing.
                                                        ' Reservation info is updated only when that
                                                        ' allocation reports eNoError.
                                                        Dim objTableBookings As cResTableInterface.cResult = AllocateTableBooking(objTrans, objNextResResult, lTable, szTableReservationRef)
                                                        If cTrans IsNot Nothing AndAlso objTrans IsNot Nothing Then
                                                            objTrans.CopyInAllergens(objAllergens)
                                                        End If
                                                        If objTableBookings IsNot Nothing AndAlso objTableBookings.ErrorState = cResTableInterface.eNumErrorState.eNoError Then
                                                            UpdateResInfo(gblOptions.cThisECR, objTableBookings, objTrans, objJournal, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, True, bUnattended)
                                                        End If
                                                        ' A recalled track that carries a seating area
                                                        ' record is entered into that area.
                                                        If objTrackResult.m_objSeatAreaRec IsNot Nothing Then
                                                            EnterSeatingArea(objJournal, _
                                                                             objTrans, _
                                                                             objTrackResult.m_objSeatAreaRec.AreaNo, _
                                                                             True, _
                                                                             objCurrentClerk, _
                                                                             objSalesBroadcast, _
                                                                             objKeyEventArgs, _
                                                                             objRearForm, _
                                                                             m_ObjBaseForm, bUnattended, objRearDisplay, objCCTVDevice)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If


                                        ' When the recall produced no transaction, the original is
                                        ' put back with its captured allergen selections, each
                                        ' reapplied through SetAllergenState, and the open counts
                                        ' as refused.
                                        If objTrans Is Nothing Then
                                            objTrans = cTrans
                                            If objTrans IsNot Nothing Then
                                                If objAllergens IsNot Nothing Then
                                                    If objAllergens.Count > 0 Then
                                                        For Each objEntry As DictionaryEntry In objAllergens
                                                            Dim obj As cAllergenRec = objEntry.Value
                                                            objTrans.SetAllergenState(obj.m_lOffset, obj.Desctiption, obj.m_bApplysToAll, obj.m_bSelected)
                                                        Next
                                                    End If
                                                End If
                                            End If
                                            bDontOpen = True
                                        End If
                                    End If

                                    objTracking.Disconnect()
                                End If
                            Else
                                ' With no current transaction, the destination is recalled
                                ' directly, with the wait cursor shown around the call and Nothing
                                ' passed in place of a current track.
                                If bDontOpen = False Then
                                    If m_ObjBaseForm IsNot Nothing Then
                                        m_ObjBaseForm.SafeShowWaitCursor(True)
                                    End If
                                    Dim objTrackResult As cTracking.cGetTrackResult = objTracking.GetTrack(objJournal, _
                                                                               True, _
                                                                               eType, _
                                                                               lTable, _
                                                                               True, _
                                                                               False, _
                                                                               objCurrentClerk.TrainingClerk, _
                                                                               m_objStatusBarTop, _
                                                                               m_objStatusBarBottom, _
                                                                               -1, _
                                                                               m_ObjBaseForm, _
                                                                               String.Empty, _
                                                                               String.Empty, _
                                                                               False, _
                                                                               False, _
                                                                               objCurrentClerk.EngineerClerk, _
                                                                               Nothing, _
                                                                               objRearForm, _
                                                                               m_objBillLodege, _
                                                                               CurrentMode, _
                                                                               objCurrentClerk, _
                                                                               objTrans, _
                                                                               gblOptions.cThisECR, _
                                                                               bUnattended, _
                                                                               Nothing, _
                                                                               objRearDisplay, _
                                                                               objCCTVDevice, _
                                                                               objSalesBroadcast, _
                                                                               "openTable", _
                                                                               GetCurrentSession(), _
                                                                               gblOptions.szAppPath)
                                    objTrans = objTrackResult.m_objTrans
                                    If m_ObjBaseForm IsNot Nothing Then
                                        m_ObjBaseForm.SafeShowWaitCursor(False)
                                    End If
                                End If
                                objTracking.Disconnect()
                            End If
                        Else
                            objTracking.Disconnect()
                        End If
                        ' The local reference is dropped; objTrans now holds whichever transaction
                        ' is current.
                        If cTrans IsNot Nothing Then cTrans = Nothing

                        ' The journal is refilled from objTrans whether or not the open succeeded,
                        ' so after a refusal it shows the transaction that stayed current. The
                        ' rear sign-on message is sent only on success.
                        If objTrans IsNot Nothing Then
                            objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, _
                                                 False, cTransaction.eJournalAddTypes.eNormal, objRearForm)
                            If bDontOpen = False Then
                                RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                            End If
                        End If

                        If bDontOpen = False Then
                            If objTrans IsNot Nothing Then
                                ' A held reservation is optionally marked on the table plan and
                                ' seeds the covers. For example, 4 reserved covers with 0 on the
                                ' track adds 4. A track that already has 2 covers is left
                                ' unchanged.
                                If objReservation Is Nothing = False Then
                                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.bUpdateTableplanStatusOnTrackOpen) Then
                                        objTracking.UpdateReservations(objReservation, True, _
                                    Nothing, objCurrentClerk, _
                                    gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                                    End If

                                    If objTrans.Covers(False) < 1 Then
                                        If objReservation.m_lCovers > 0 Then
                                            ' This call reads
                                            ' objKeyEventArgs.SecurityClerkOverride, so opening a
                                            ' reserved table with no covers needs key event
                                            ' arguments.
                                            objTrans.AddCovers(objJournal, CInt(objReservation.m_lCovers), objCurrentClerk, gblOptions.cThisECR, CurrencySymbolFormatted, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearForm, False)
                                        End If
                                    End If
                                End If
                                ' Transaction code handling runs for every successful open that
                                ' leaves a transaction, whether or not a reservation was found.
                                HandleTransactionCodeCreation(objTrans, objJournal, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs, bUnattended)
                            End If
                        End If

                    Catch ex As Exception
                        ' Any exception is passed to DoAssert and not rethrown. The return value
                        ' is then decided by bDontOpen and bTableCurrentlyOpen as they stood when
                        ' it was thrown.
                        DoAssert(ex)
                    End Try
                End SyncLock
            End If
            ' bTableCurrentlyOpen takes precedence, because the already-open case also sets
            ' bDontOpen.
            If bTableCurrentlyOpen = True Then
                Return True
            Else
                Return Not bDontOpen
            End If
        End If

    End Function


End Class
