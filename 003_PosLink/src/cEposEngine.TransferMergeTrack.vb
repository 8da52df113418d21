' Moves, merges or transfers the contents of one track (objPreviousTrack) onto a destination track
' given by a track type and offset. DoTransferMergeTrackProc first runs the reservation step. It
' then runs a chain of guards: a Pepper customer block, operator confirmation, spend limit, total
' ceiling, tab notifications and table booking choice. Each guard can stop the move by setting
' bError or by switching eResult to eButton2. Only when all pass does it open the destination
' through objTracking.GetTrack, carry over a booking and covers, copy the source's items and
' update the destination, then print, clear and remove the source. objTrans is ByRef and ends as
' the destination, or is reset to objPreviousTrack when the move is refused or no destination is
' got; objTracking.Disconnect is called at the end of each branch.
Imports System.Data.SqlClient
Imports EposDatabase
Imports EposDatabase.cQMSClasses
Imports CustomControl
Imports EposWebComms
Imports EposComms
Imports EposComms.frmSafeRookie90
Imports EposComms.frmAztecPrinter
Imports EposComms.frmFGLCountLogon
Imports EposComms.frmFGLAutoCount
Imports EposComms.cSkytel6PORT
Imports Newtonsoft.Json

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' ByRef parameters carry results back to the caller: bError reports a refused or failed move
    ''' and objTrans the track now current. objCalcItemsResult supplies m_collTracks, the track
    ''' records searched by type and offset to find the destination's customer, total and spend
    ''' limit.
    ''' </summary>
    Private Sub DoTransferMergeTrackProc(objThisEcr As cECRRec,
                                     ByRef objPreviousTrack As cTransaction,
                                     ByRef objTrans As cTransaction,
                                     ByRef objTracking As cTracking,
                                     ByRef objCurrentClerk As cClerkRec,
                                     ByVal objJournal As CustomJournal,
                                     ByVal bCheckLogoffOnTableXFerFlag As Boolean,
                                     ByVal bIgnoreReservationPrompt As Boolean,
                                     ByVal lDestItems As Long,
                                     ByVal eType As cTransaction.eTrackType,
                                     ByVal lTempOffset As Long,
                                     ByVal bShowMoveItems As Boolean,
                                     ByVal objRearForm As CustomControl.frmRearScreen,
                                     ByRef bError As Boolean,
                                     ByRef objResResult As cResTableInterface.cResult,
                                     ByRef bIgnoreRes As Boolean,
                                     ByRef szReservationCheckID As String,
                                     ByRef szTableReservationRef As String,
                                     ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                     ByVal bUnattended As Boolean,
                                     ByRef objRearDisplay As cRearDisplay,
                                     ByRef objCCTVDevice As cCCTVDevice,
                                     ByVal objSalesBroadcast As cSalesBroadcast,
                                     ByVal objCalcItemsResult As cCalcDestItemsResult)

        ' Runs before every check below; those checks read bError as it stands after this call,
        ' and a set bError falls through to the restore in the final Else.
        Reservation_DoTransferMergeTrackProc(objThisEcr, objPreviousTrack, objTrans, objTracking, objCurrentClerk, objJournal, bCheckLogoffOnTableXFerFlag, bIgnoreReservationPrompt, lDestItems, eType, lTempOffset, bError, bUnattended, objCalcItemsResult)

        If objPreviousTrack IsNot Nothing Then
            ' Only uncorrected Pepper reward lines count; because AndAlso stops at the first false
            ' test, the Pepper interface is looked up only when such lines exist.
            Dim collPepperLines As ArrayList = objPreviousTrack.GetLineItemsNotCorrectedWithALLTransPOS(cTransItem.eLineTypes.PepperReward)
            If collPepperLines IsNot Nothing AndAlso collPepperLines.Count > 0 AndAlso CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.Pepper), cInterfaces.cPepperInterface).PepperFlag(cInterfaces.cPepperInterface.eNumPepperFlags.BlockTransferToCustomerTrack) AndAlso objCalcItemsResult IsNot Nothing AndAlso objCalcItemsResult.m_collTracks IsNot Nothing Then
                For Each objTrackRec As cTrackMasterRec In objCalcItemsResult.m_collTracks
                    ' The destination is the record whose type and offset equal eType and
                    ' lTempOffset, and a non-empty OrderID there refuses the move. Example: the
                    ' source holds a Pepper reward line and the destination record has an OrderID,
                    ' so bError becomes True and, when attended, a message is shown.
                    If objTrackRec.m_Type = eType AndAlso objTrackRec.m_Offset = lTempOffset AndAlso objTrackRec.OrderID.Length > 0 Then
                        bError = True
                        If Not bUnattended Then
                            SafeShowMsgBox("Pepper Error", "Cannot Transfer To A Track With A Customer Already Allocated", 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                        Exit For
                    End If
                Next
            End If
        End If

        ' eResult starts as eButton1, meaning proceed; each guard below cancels by switching it to
        ' eButton2 or by setting bError, and later blocks test both.
        If Not bError Then
            Dim eResult As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1
            Dim objResult As cResTableInterface.cResult = Nothing
            Dim bMoveBooking As Boolean = False
            Dim dIncreaseLimit As Decimal = 0

            If objPreviousTrack IsNot Nothing Then
                ' Example: a source whose type description is Table, at offset 5, gives "Transfer
                ' Items From Table 5" when it has items and "Move Table 5" when it has none.
                Dim szTitle As String = cUsrTxt.Txt("Transfer Items") & " From " & objPreviousTrack.TrackTypeDescription(objPreviousTrack.TrackType)
                If objPreviousTrack.AllTransItemsCount < 1 Then
                    szTitle = cUsrTxt.Txt("Move") & " " & objPreviousTrack.TrackTypeDescription(objPreviousTrack.TrackType)
                End If
                szTitle = szTitle & " " & objPreviousTrack.Offset

                ' TrackTypeDescription is called on the source object but with eType, so this
                ' label names the destination's type.
                Dim szTo As String = cUsrTxt.Txt("To") & " " & objPreviousTrack.TrackTypeDescription(eType) & " : " & lTempOffset
                Dim szFrom As String = String.Empty
                ' A positive lDestItems gives the Merge wording rather than Transfer; an empty
                ' source overrides both with Move.
                If lDestItems > 0 Then
                    szFrom = cUsrTxt.Txt("Merge Items From")
                Else
                    szFrom = cUsrTxt.Txt("Transfer Items From")
                End If
                If objPreviousTrack.AllTransItemsCount < 1 Then
                    szFrom = cUsrTxt.Txt("Move")
                End If
                szFrom = szFrom & " " & objPreviousTrack.TrackTypeDescription(objPreviousTrack.TrackType) & " : " & objPreviousTrack.Offset

                ' The confirmation appears only when attended and bShowMoveItems is set; otherwise
                ' the move proceeds as if OK had been pressed.
                If Not bUnattended Then
                    If bShowMoveItems Then
                        eResult = SafeShowMsgBox(szTitle, szFrom & vbCrLf & szTo, 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                    Else
                        eResult = frmPopupBase.eButtonSelected.eButton1
                    End If
                Else
                    eResult = frmPopupBase.eButtonSelected.eButton1
                End If

                If eResult = frmPopupBase.eButtonSelected.eButton1 Then
                    Dim dSpendLimit As Decimal = 0
                    Dim dDestTotal As Decimal = 0
                    ' Reads the matching destination record's total to pay without prepay and its
                    ' spend limit; a limit of zero or less leaves dSpendLimit at 0, meaning no
                    ' limit check.
                    If objCalcItemsResult IsNot Nothing AndAlso objCalcItemsResult.m_collTracks IsNot Nothing Then
                        For Each objDestTrack As cTrackMasterRec In objCalcItemsResult.m_collTracks
                            If objDestTrack.m_Type = eType AndAlso objDestTrack.m_Offset = lTempOffset Then
                                dDestTotal = objDestTrack.TotalToPayWithoutPrePay
                                If objDestTrack.TrackSpendLimit > 0 Then
                                    dSpendLimit = objDestTrack.TrackSpendLimit
                                End If
                                Exit For
                            End If
                        Next
                    End If

                    ' CheckTrackSpendLimit gets the source total as the amount joining dDestTotal.
                    ' Refusal cancels through eButton2 without setting bError here. Acceptance may
                    ' return an increase, which is applied to the destination after the items are
                    ' copied.
                    If dSpendLimit > 0 Then
                        Dim objSpendResult As cCheckTrackSpendLimitResult = Me.CheckTrackSpendLimit(objJournal, Nothing, objCurrentClerk, objKeyEventArgs, CDec(objPreviousTrack.TotalToPayWithoutPrePay), bUnattended, dSpendLimit, dDestTotal, objTrans)
                        If Not objSpendResult.m_bContinue Then
                            eResult = frmPopupBase.eButtonSelected.eButton2
                        Else
                            dIncreaseLimit = objSpendResult.m_dIncreateLimitVal
                        End If
                    End If

                    ' Ceiling on the combined total. Example: 60,000,000.00 on the source plus
                    ' 40,000,000.00 on the destination is 100,000,000.00, above 99,999,999.99, so
                    ' bError is set and the move is refused.
                    If eResult = frmPopupBase.eButtonSelected.eButton1 AndAlso objPreviousTrack.TotalToPayWithoutPrePay + CDbl(dDestTotal) > 99999999.99 Then
                        bError = True
                        eResult = frmPopupBase.eButtonSelected.eButton2
                        If Not bUnattended Then
                            SafeShowMsgBox("Error", "Transaction Limit Of 99999999.99 Will Be Exceeded", 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    End If
                End If
            End If

            ' Tab notifications can veto the transfer; a reported error sets bError, and its text
            ' is shown only when attended and non-empty.
            If eResult = frmPopupBase.eButtonSelected.eButton1 AndAlso Not bError AndAlso m_objTabNotifications IsNot Nothing Then
                Dim objNotifyResult As cTabNotifications.cOnTransferTrackResult = m_objTabNotifications.OnTransferTrack(mainModule.gblOptions.szAppPath, objPreviousTrack, lTempOffset, eType, bUnattended, objThisEcr, mainModule.gblOptions.szVersionString)
                If objNotifyResult.m_bError Then
                    bError = True
                    If Not bUnattended AndAlso objNotifyResult.m_szError.Length > 0 Then
                        SafeShowMsgBox("Error", objNotifyResult.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If
            End If

            ' Skipped when bIgnoreReservationPrompt is set, which leaves objResult as Nothing for
            ' the allocation below.
            If eResult = frmPopupBase.eButtonSelected.eButton1 AndAlso Not bError AndAlso Not bIgnoreReservationPrompt Then
                ' A source already tied to a reservation check has its booking moved: its
                ' reservation fields and covers are copied into a new result instead of prompting.
                If objPreviousTrack IsNot Nothing AndAlso objPreviousTrack.ResCheckID.Length > 0 Then
                    bMoveBooking = True
                    objResult = New cResTableInterface.cResult()
                    objResult.ResCheckID = objPreviousTrack.ResCheckID
                    objResult.ResState = objPreviousTrack.ResStatus
                    objResult.ResType = objPreviousTrack.ResType
                    objResult.BookingRef = objPreviousTrack.ResBookingRef
                    objResult.Covers = objPreviousTrack.Covers(False)
                End If
                If Not bMoveBooking Then
                    objResult = ShowTableBookings(eType, lTempOffset, objCalcItemsResult, objCurrentClerk, szReservationCheckID, szTableReservationRef, objTrans, bUnattended)
                    ' Cancel at the booking prompt stops the transfer only when the reservation
                    ' interface disallows cancelling; with AllowCancel the transfer goes on with
                    ' that result.
                    If objResult IsNot Nothing AndAlso objResult.UserPressedCancel Then
                        If m_objResInterface.AllowCancel Then
                            eResult = frmPopupBase.eButtonSelected.eButton1
                        Else
                            eResult = frmPopupBase.eButtonSelected.eButton2
                        End If
                    End If
                End If
            End If

            If eResult = frmPopupBase.eButtonSelected.eButton1 Then
                If Not bError Then
                    If m_ObjBaseForm IsNot Nothing Then
                        m_ObjBaseForm.SafeShowWaitCursor(True)
                    End If

                    ' Opens the destination track with the source passed in; objTrans is replaced
                    ' by the returned transaction, which is checked for Nothing before use.
                    Dim objGetTrackResult As cTracking.cGetTrackResult = objTracking.GetTrack(objJournal, True, eType, lTempOffset, True, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, objPreviousTrack, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, objThisEcr, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "DoTransferMergeTrackProc", GetCurrentSession, mainModule.gblOptions.szAppPath)
                    objTrans = objGetTrackResult.m_objTrans

                    Dim objBookingResult As cResTableInterface.cResult = Nothing
                    ' A booking taken from the source's reservation is moved; otherwise one is
                    ' allocated, including when objResult is Nothing.
                    If bMoveBooking Then
                        objBookingResult = MoveTableBooking(objTrans, objResult, objPreviousTrack, objCurrentClerk)
                    Else
                        objBookingResult = AllocateTableBooking(objTrans, objResult, 0, "")
                    End If
                    If objBookingResult IsNot Nothing AndAlso objBookingResult.ErrorState = cResTableInterface.eNumErrorState.eNoError Then
                        UpdateResInfo(objThisEcr, objBookingResult, objTrans, objJournal, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, bUnattended)
                        ' Booking covers are added only when the destination has none. Example: a
                        ' booking for 4 on a destination with 0 covers adds 4, while a destination
                        ' already at 2 keeps 2.
                        If objTrans IsNot Nothing AndAlso objBookingResult.Covers > 0 AndAlso objTrans.Covers(False) = 0 Then
                            objTrans.AddCovers(objJournal, objBookingResult.Covers, objCurrentClerk, objThisEcr, CurrencySymbolFormatted, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearForm, False)
                        End If
                    End If

                    If objTrans IsNot Nothing AndAlso objPreviousTrack IsNot Nothing Then
                        ' Subtotal lines are removed from the source before CopyFromTrack below
                        ' copies it onto the destination.
                        objPreviousTrack.RemoveSubTotalLines(mainModule.gblOptions.szAppPath, cLog.eLogType.None, Nothing, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)
                        Dim objZones As New cSeatingAreaTableZones()
                        Dim lZone As Long = 0
                        ' For a table destination its seating zone is looked up. When that area
                        ' has AdjustPreviousAreas set, ChangeSeatingArea is applied to the source
                        ' track with that zone before the copy.
                        If objTrans.TrackType = cTransaction.eTrackType.Table Then
                            lZone = objZones.FindZone(objTrans.Offset)
                            If lZone > 0 Then
                                Dim objSeatingArea As cSeatingAreasRec = New cSeatingAreas().FindCache(lZone)
                                If objSeatingArea IsNot Nothing AndAlso objSeatingArea.AdjustPreviousAreas Then
                                    ChangeSeatingArea(Nothing, CInt(lZone), objPreviousTrack, objCurrentClerk, objThisEcr)
                                End If
                            End If
                        End If

                        objTrans.CopyFromTrack(objJournal, CurrencySymbolFormatted, objPreviousTrack, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm)

                        ' The accepted spend-limit increase is added after the copy, on the
                        ' destination's MaxTrackSpendLine. Example: a line of 50.00 with an
                        ' increase of 20.00 becomes 70.00. MajorGroup is set to 0 and the journal
                        ' row keyed by the line gets the new value.
                        If dIncreaseLimit <> 0 Then
                            Dim objLimitLine As cTransItem = objTrans.MaxTrackSpendLine
                            If objLimitLine IsNot Nothing Then
                                objLimitLine.TotalValue += CDbl(dIncreaseLimit)
                                objLimitLine.MajorGroup = 0
                                If objJournal IsNot Nothing Then
                                    objJournal.UpDateTotalValue(objLimitLine.Key, objLimitLine.TotalValue)
                                End If
                            End If
                        End If

                        ' Only a successful UpdateTrackInfo leads to the source being printed,
                        ' cleared and removed. PrintMoveTable reads the source's SentToKPs,
                        ' SentToKVs, type and offset before ClearTrack and RemoveTrack act on it.
                        If objTracking.UpdateTrackInfo(objJournal, objTrans, objCurrentClerk, True, False, objThisEcr, bUnattended, mainModule.gblOptions.szAppPath, "cEposEngine.DoTransferMergeProc", cLog.eLogType.TrackTransfer) Then
                            cPrinting.PrintMoveTable(objTrans, objPreviousTrack.SentToKPs, objPreviousTrack.SentToKVs, objPreviousTrack.TrackType, objPreviousTrack.Offset, objTrans.TrackType, objTrans.Offset, objCurrentClerk, objThisEcr)
                            objPreviousTrack.ClearTrack(Nothing, True, objRearForm)
                            Me.RemoveTrack(objTracking, objPreviousTrack, False, m_ObjBaseForm, 0, objCurrentClerk, False, 0, False, objJournal, m_objBillLodege, m_objPosError, objThisEcr, m_objTabNotifications, mainModule.gblOptions.szAppPath, bUnattended, GetCurrentSession)
                        Else
                            ' When the update fails, the destination transaction goes to
                            ' SetTransToNULL and the source is neither cleared nor removed.
                            SetTransToNULL(mainModule.gblOptions.szAppPath, objTrans, "DoTransferMergeTrackProc")
                        End If
                    End If

                    ' The wait cursor is turned off here whatever the outcome of the copy.
                    If m_ObjBaseForm IsNot Nothing Then
                        m_ObjBaseForm.SafeShowWaitCursor(False)
                    End If

                    If Not bError Then
                        Dim bAutoStore As Boolean = False
                        ' Auto-store applies only when the caller asks for the logoff check and
                        ' clerk security enables m_bXferTableTabAutoStoreSends, and then only for
                        ' a source that was a Tab.
                        If bCheckLogoffOnTableXFerFlag AndAlso mainModule.gblOptions.objClerkSecurity IsNot Nothing Then
                            bAutoStore = mainModule.gblOptions.objClerkSecurity.m_bXferTableTabAutoStoreSends
                        End If
                        If objTrans IsNot Nothing Then
                            If bAutoStore AndAlso objPreviousTrack.TrackType = cTransaction.eTrackType.Tab Then
                                ' Compulsory checks must return ResultOK first. With the
                                ' ShowKPPreview option the preview's result replaces theirs, and a
                                ' ResultError there sets bError without storing.
                                Dim objKeyReturn As KEYRETURN_STRUCT = CheckCompulsons(objJournal, objTrans, False, Nothing, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)
                                If objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ShowKPPreview) Then
                                        objKeyReturn = ShowKPPreview(objTrans, objCurrentClerk)
                                    End If
                                    If objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                                        bError = True
                                        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objKeyReturn.szText = String.Empty
                                    Else
                                        ' After a successful store the journal is refilled and the
                                        ' transaction released. Table plan mode is then exited
                                        ' when it is active, and the clerk is logged off.
                                        Dim objStoreResult As cTracking.cStoreTrackResult = Me.StoreTrack(objTracking, objJournal, objTrans, -1, True, True, True, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False, m_objBillLodege, objThisEcr, m_objPosError, "OpenTable", bUnattended, m_objTabNotifications, mainModule.gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)
                                        If objStoreResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                            objTrans.FillJournal(objJournal, True, objThisEcr, False, cTransaction.eJournalAddTypes.Normal, objRearForm)
                                            SetTransToNULL(mainModule.gblOptions.szAppPath, objTrans, "DoTransferMergeTrackProc")
                                            If TablePlanMode Then
                                                DoExitModeEvent(objTrans)
                                            End If
                                            LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.Logoff, False, False, True, False, True, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "DoTransferMergeTrackProc", objThisEcr, False)
                                        Else
                                            ' A failed store sets bError and copies the store
                                            ' error text into objKeyReturn.
                                            bError = True
                                            objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objKeyReturn.szText = objStoreResult.m_szError
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' With no destination transaction, objTrans is reset to the source so
                            ' the caller keeps its original track.
                            objTrans = objPreviousTrack
                            If Not bUnattended Then
                                SafeShowMsgBox(cUsrTxt.Txt("Update Error"), cUsrTxt.Txt("Failed To Get Track"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                            bError = True
                        End If
                    End If
                End If
                ' Disconnect runs here whether or not the transfer went through.
                objTracking.Disconnect()
            Else
                ' Any cancel ends here and sets bError, including a refused spend limit, the total
                ' ceiling or a disallowed booking cancel; objTrans reverts to the source.
                objTrans = objPreviousTrack
                objTracking.Disconnect()
                bError = True
            End If
        Else
            ' Reached when bError was already set by the reservation step or the Pepper check;
            ' objTrans reverts to the source.
            objTrans = objPreviousTrack
            objTracking.Disconnect()
            bError = True
        End If

    End Sub
End Class
