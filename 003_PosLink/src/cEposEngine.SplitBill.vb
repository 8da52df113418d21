' Handles three till functions on the engine: splitting a bill, reordering items and giving a
' clerk a sign-on PIN. Each function builds a reply structure with blank texts, reads its options
' from the function record, and either fills in an error or hands the work to another engine
' routine. The split-bill path first makes sure the transaction being split is the selected
' table's. If not, it opens that table, strips subtotal lines from the current transaction, stores
' it, and swaps the ByRef transaction before calling the split routine.
Imports CustomControl
Imports PosLink.EngineEnums
Imports EposDatabase
Imports PosLink.mainModule
Imports EposComms
Imports System.Linq

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Split Bill"
    ''' <summary>
    ''' Checks the options and loads the right transaction, then passes it to SplitBill,
    ''' AdvanceSplitBill or SplitBillBySeat according to the split type in the function record. In
    ''' table-plan mode every type first makes sure objTrans is the selected table. Because objTrans
    ''' is ByRef, the caller ends up holding the table's transaction once the stored switch
    ''' succeeds. Any check that fails returns the reply with an error code and message, and no
    ''' split routine is called.
    ''' </summary>
    Private Function SplitBill_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, _
                             ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                             ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice, ByVal objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        ' Starting from Nothing clears the structure; the two texts are then set to empty so
        ' callers can read their lengths without a null check.
        Dim objReturn As KEYRETURN_STRUCT = Nothing
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        ' Wraps the function record so that the split type and options can be read as typed
        ' members.
        Dim objSplit As FunctionFlags.cSplitBill = New FunctionFlags.cSplitBill(objRec)

        ' Cleared each time a split is started, before any branch runs, so no earlier value
        ' carries into this split.
        MoveFromTable = Nothing

        ' With no transaction there is nothing to split, so the reply falls through to the
        ' NoTransaction message at the end.
        If objTrans IsNot Nothing Then
            Select Case objSplit.m_eSplitType
                ' A simple split requires a table. It also refuses any bill that has a loyalty
                ' card attached to an item.
                Case FunctionFlags.cSplitBill.eSplitType.Simple
                    Dim c5Interface As cInterfaces.c5LoyaltyInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.e5LoyaltyInterface, gblOptions.szAppPath)

                    ' The card check only runs when the loyalty interface is switched on;
                    ' otherwise items with card numbers are split as usual.
                    If c5Interface.Flag1(cInterfaces.c5LoyaltyInterface.eNumFlags1.UseLoyalty) Then
                        ' Only item lines that have not been corrected are checked, so an item
                        ' with a card number that was later corrected does not block the split.
                        Dim lines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Item)

                        If lines.Count > 0 Then
                            For Each line As cTransItem In lines
                                ' The first line with a card number stops the function at once,
                                ' before any table is opened or stored.
                                If line.CardNoUsed.Length > 0 Then
                                    objReturn.iRetCode = eNumRetCode.ResultError
                                    objReturn.szText = cUsrTxt.Txt("Cannot Split Bill With 5Loyalty Customer")
                                    Return objReturn
                                End If
                            Next
                        End If
                    End If

                    ' Set to True by any failure in the table-switching steps below, which then
                    ' stops the call to SplitBill.
                    Dim result1 As Boolean = False

                    ' In table-plan mode the table picked on the plan decides what is split.
                    ' Outside it, the open transaction must already be a table.
                    If TablePlanMode Then
                        Dim objResult As TablePlanDetRec = m_objTablePlan.SelectedTable

                        If objResult IsNot Nothing Then
                            ' A table number of zero or less counts as no table selected.
                            If objResult.m_lTableNo > 0 Then
                                ' If the current transaction already tracks the selected table, no
                                ' switch is needed and the code goes straight to SplitBill with
                                ' objTrans as it is.
                                If objTrans.IsTrack(cTransaction.eTrackType.Table, objResult.m_lTableNo) = False Then
                                    ' Switching tables while the current transaction has subtotal
                                    ' items would move those items, so the switch is refused. The
                                    ' two True arguments control what SubTotalItemCount counts.
                                    If objTrans.SubTotalItemCount(True, True) <> 0 Then
                                        objReturn.iRetCode = eNumRetCode.ResultError
                                        objReturn.szText = cUsrTxt.Txt("Not Allowed During Transaction")
                                        result1 = True
                                    Else
                                        Dim cTable As cTracking = New cTracking()
                                        ' Opens the selected table's stored transaction, passing
                                        ' the current clerk, mode and devices. The current
                                        ' objTrans goes in as context. A Nothing result means the
                                        ' table could not be opened.
                                        Dim objSplitTrans As cTransaction = cTable.GetTrack(Nothing, False, cTransaction.eTrackType.Table, objResult.m_lTableNo, False, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, Nothing, Nothing, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "SplitBill_Function", GetCurrentSession(), gblOptions.szAppPath).m_objTrans

                                        If objSplitTrans IsNot Nothing Then
                                            ' Subtotal lines are removed from the current
                                            ' transaction before it is stored, so they are not
                                            ' saved with the parked bill.
                                            objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.DeleteSubtotalLines, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)

                                            ' Stores the current transaction back to tracking.
                                            ' This only happens after the target table has opened,
                                            ' so a failed open leaves the current transaction
                                            ' untouched.
                                            Dim objLoadResult As cTracking.cStoreTrackResult = StoreTrack(cTable, objJournal, objTrans, -1, False, False, False, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False,
                                                                                                          m_objBillLodege, gblOptions.cThisECR, m_objPosError, "SpltBill_Function2", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession())
                                            ' Only when the store succeeds does objTrans become
                                            ' the table's transaction. On failure it stays the
                                            ' original, with its subtotal lines already removed.
                                            If objLoadResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                                objTrans = objSplitTrans
                                            Else
                                                ' Failures here keep the function bar page as it is
                                                ' and show the store error text after the fixed
                                                ' message.
                                                objReturn.bResetFunctionBarPage = False
                                                objReturn.iRetCode = eNumRetCode.ResultError
                                                objReturn.szText = cUsrTxt.Txt("Cannot Store Current Transaction") & " " & objLoadResult.m_szError
                                                result1 = True
                                            End If
                                        Else
                                            ' The table number is added to the message so the
                                            ' operator can see which table failed to open.
                                            objReturn.bResetFunctionBarPage = False
                                            objReturn.iRetCode = eNumRetCode.ResultError
                                            objReturn.szText = cUsrTxt.Txt("Cannot Open Table") & " " & objResult.m_lTableNo
                                            result1 = True
                                        End If

                                        ' The tracking object is disconnected on both the success
                                        ' and the failure paths once it is no longer needed.
                                        cTable.Disconnect()
                                    End If
                                End If

                                If result1 = False Then
                                    ' Reached when no switch was needed or the switch succeeded;
                                    ' objTrans is now the selected table's transaction.
                                    Return SplitBill(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                                End If
                            Else
                                ' Covers a selected record whose table number is zero or less.
                                objReturn.bResetFunctionBarPage = False
                                objReturn.iRetCode = eNumRetCode.ResultError
                                objReturn.szText = cUsrTxt.Txt("No Table Selected")
                            End If
                        Else
                            objReturn.bResetFunctionBarPage = False
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("No Table Selected")
                        End If
                    Else
                        ' Outside table-plan mode the open transaction itself must be a table
                        ' bill, because there is no plan selection to load one from.
                        If objTrans.TrackType = cTransaction.eTrackType.Table Then
                            Return SplitBill(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                        Else
                            objReturn.bResetFunctionBarPage = False
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("No Table Open")
                        End If
                    End If


                ' An advanced split follows the same table-switching steps as a simple split. It
                ' has no loyalty-card check and no refusal for subtotal items, and outside
                ' table-plan mode it calls AdvanceSplitBill with no track-type check.
                Case FunctionFlags.cSplitBill.eSplitType.Advanced
                    Dim result1 As Boolean = False

                    If TablePlanMode Then
                        Dim objResult As TablePlanDetRec = m_objTablePlan.SelectedTable


                        If objResult IsNot Nothing Then

                            If objResult.m_lTableNo > 0 Then
                                ' As in the simple case, a transaction that already tracks the
                                ' selected table skips the load and store and goes straight to the
                                ' split.
                                If objTrans.IsTrack(cTransaction.eTrackType.Table, objResult.m_lTableNo) = False Then
                                    Dim cTable As cTracking = New cTracking()
                                    ' Set before GetTrack so the table is opened with local mode
                                    ' disallowed, and cleared again only once the table has
                                    ' opened.
                                    cTable.DontAllowLocalMode = True
                                    Dim objSplitTrans As cTransaction = cTable.GetTrack(Nothing, False, cTransaction.eTrackType.Table, objResult.m_lTableNo, False, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, Nothing, Nothing, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "SplitBill_Function", GetCurrentSession(), gblOptions.szAppPath).m_objTrans

                                    If objSplitTrans IsNot Nothing Then
                                        cTable.DontAllowLocalMode = False
                                        ' Subtotal lines are removed before storing, as in the
                                        ' simple case.
                                        objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.DeleteSubtotalLines, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)

                                        ' Unlike the simple path, this call passes
                                        ' "SplitBill_Function" as the caller name, the same name
                                        ' given to GetTrack.
                                        Dim objLoadResult As cTracking.cStoreTrackResult = StoreTrack(cTable, objJournal, objTrans, -1, False, False, False, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False,
                                                                                                           m_objBillLodege, gblOptions.cThisECR, m_objPosError, "SplitBill_Function", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession())
                                        If objLoadResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                            ' From here on the advanced split works on the table's
                                            ' transaction, and the caller sees the swap through
                                            ' the ByRef parameter.
                                            objTrans = objSplitTrans

                                        Else
                                            result1 = True
                                            objReturn.bResetFunctionBarPage = False
                                            objReturn.iRetCode = eNumRetCode.ResultError
                                            objReturn.szText = cUsrTxt.Txt("Cannot Store Current Transaction") & " " & objLoadResult.m_szError
                                        End If
                                    Else
                                        result1 = True
                                        objReturn.bResetFunctionBarPage = False
                                        objReturn.iRetCode = eNumRetCode.ResultError
                                        objReturn.szText = cUsrTxt.Txt("Cannot Open Table") & " " & objResult.m_lTableNo
                                    End If

                                    cTable.Disconnect()
                                End If

                                If result1 = False Then
                                    ' The split options object is passed on, so AdvanceSplitBill
                                    ' reads the same flags this function was configured with.
                                    Return AdvanceSplitBill(objJournal, objTrans, objSplit)
                                End If
                            Else
                                ' With a table number of zero or less the reply returns with only
                                ' the blank texts set at the start, and no message is set.
                                Return objReturn
                            End If
                        Else
                            ' Unlike the simple case, this error leaves bResetFunctionBarPage as
                            ' it was.
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("No Table Selected")
                        End If
                    Else
                        ' Outside table-plan mode the open transaction is handed over directly,
                        ' whatever its track type.
                        Return AdvanceSplitBill(objJournal, objTrans, objSplit)
                    End If

                ' A split by seat uses the same switch-and-store steps as the advanced split, but
                ' without DontAllowLocalMode, and then calls SplitBillBySeat.
                Case FunctionFlags.cSplitBill.eSplitType.BySeat
                    Dim result1 As Boolean = False

                    If TablePlanMode Then
                        Dim objResult As TablePlanDetRec = m_objTablePlan.SelectedTable
                        If objResult IsNot Nothing Then

                            If objResult.m_lTableNo > 0 Then
                                ' No switch is needed when objTrans already tracks the selected
                                ' table.
                                If objTrans.IsTrack(cTransaction.eTrackType.Table, objResult.m_lTableNo) = False Then
                                    Dim cTable As cTracking = New cTracking()
                                    ' Opens the selected table's transaction, with the same
                                    ' arguments as the other split types.
                                    Dim objSplitTrans As cTransaction = cTable.GetTrack(Nothing, False, cTransaction.eTrackType.Table, objResult.m_lTableNo, False, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, Nothing, Nothing, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "SplitBill_Function", GetCurrentSession(), gblOptions.szAppPath).m_objTrans

                                    If objSplitTrans IsNot Nothing Then
                                        objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.DeleteSubtotalLines, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, False, objRearForm, objRearDisplay, objCCTVDevice)

                                        ' Stores the current transaction, whose subtotal lines
                                        ' have already been removed, before objTrans is replaced.
                                        Dim objLoadResult As cTracking.cStoreTrackResult = StoreTrack(cTable, objJournal, objTrans, -1, False, False, False, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False,
                                                                                                           m_objBillLodege, gblOptions.cThisECR, m_objPosError, "SplitBill_Function", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession())
                                        ' On success objTrans is swapped. On failure result1 stops
                                        ' the call to SplitBillBySeat.
                                        If objLoadResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                            objTrans = objSplitTrans
                                        Else
                                            result1 = True
                                            objReturn.bResetFunctionBarPage = False
                                            objReturn.iRetCode = eNumRetCode.ResultError
                                            objReturn.szText = cUsrTxt.Txt("Cannot Store Current Transaction") & " " & objLoadResult.m_szError
                                        End If

                                    Else
                                        result1 = True
                                        objReturn.bResetFunctionBarPage = False
                                        objReturn.iRetCode = eNumRetCode.ResultError
                                        objReturn.szText = cUsrTxt.Txt("Cannot Open Table") & " " & objResult.m_lTableNo
                                    End If

                                    ' Disconnects the tracking object whether or not the table
                                    ' opened and the store succeeded.
                                    cTable.Disconnect()
                                End If

                                If result1 = False Then
                                    ' The current clerk is passed here as well as the split
                                    ' options, unlike the advanced split call.
                                    Return SplitBillBySeat(objJournal, objTrans, objSplit, objCurrentClerk)
                                End If
                            Else
                                ' With a table number of zero or less the reply returns with only
                                ' the blank texts set at the start.
                                Return objReturn
                            End If
                        Else
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("No Table Selected")
                        End If
                    Else
                        ' Outside table-plan mode the open transaction goes to SplitBillBySeat
                        ' with no track-type check.
                        Return SplitBillBySeat(objJournal, objTrans, objSplit, objCurrentClerk)
                    End If

                ' A split type this function does not handle produces an error and no split.
                Case Else
                    objReturn.bResetFunctionBarPage = False
                    objReturn.iRetCode = eNumRetCode.ResultError
                    objReturn.szText = cUsrTxt.Txt("Unknown Type")
            End Select
        Else
            ' Reached only when objTrans is Nothing.
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn
    End Function
#End Region

#Region "Reorder Items"
    ''' <summary>
    ''' Reorders the transaction's items using the groups and print, move and service-time options
    ''' held in the function record. An empty or missing transaction returns an error. Otherwise the
    ''' reply holds only the blank texts set at the start.
    ''' </summary>
    Private Function ReOrderItems_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, _
                                ByVal bFromMacro As Boolean, ByRef objCurrentclerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objReturn As KEYRETURN_STRUCT = Nothing
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        If objTrans IsNot Nothing Then
            ' A transaction with no items has nothing to reorder, so an error is shown and Reorder
            ' is not called.
            If objTrans.TransItems.Count > 0 Then
                Dim objReorder As FunctionFlags.cReOrder = New FunctionFlags.cReOrder(objRec)
                ' Passes the major and primary groups and four option flags to Reorder, along with
                ' whether the call came from a macro. No return value from Reorder is captured
                ' here.
                Reorder(objJournal, objTrans, objReorder.m_iMajorGroup, objReorder.GetFlag(FunctionFlags.cReOrder.Flags.FoodPrintAlthoughCourseBye), _
                        bFromMacro, objReorder.GetFlag(FunctionFlags.cReOrder.Flags.FoodPrintAlthoughOffPrinter), _
                        objReorder.m_iPrimaryGroup, objCurrentclerk, objKeyEventArgs, objReorder.GetFlag(FunctionFlags.cReOrder.Flags.MoveAlso), objReorder.GetFlag(FunctionFlags.cReOrder.Flags.SetServiceTime))
            Else
                objReturn.bResetFunctionBarPage = False
                objReturn.iRetCode = eNumRetCode.ResultError
                objReturn.szText = cUsrTxt.Txt("No Items To Reorder")
            End If
        Else
            objReturn.bResetFunctionBarPage = False
            objReturn.iRetCode = eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.NoTransaction
        End If

        Return objReturn
    End Function
#End Region

#Region "AllocateClerkPin"
    ''' <summary>
    ''' Shows a dialog for entering a clerk's sign-on PIN and saves it to that clerk's record. It
    ''' also sends the change to stock-net, if a location code is set, and to other tills through a
    ''' UDP job. If another clerk already holds the PIN, the operator is told and may swap the
    ''' sign-on to the chosen clerk. The reply reports invalid PINs, PINs that are too short, and a
    ''' cancelled dialog.
    ''' </summary>
    Private Function AllocateClerkPin_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT
        Dim objReturn As KEYRETURN_STRUCT = Nothing
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        ' Reads the dialog options and the minimum PIN length from the function record.
        Dim objAllocateClerkPin As FunctionFlags.cAllocateClerkPin = New FunctionFlags.cAllocateClerkPin(objRec)
        Dim bSelectEvenIfSignedOn As Boolean
        ' Stays zero unless GetSelectedClerkForFunction supplies a clerk. Zero means no clerk was
        ' chosen, and the dialog is not shown.
        Dim lClerkToAllocateTo As Long = 0
        Dim iMinDigits As Integer = 0
        Dim bOnlyAllowedOnEcr As Boolean = False
        Dim bPaymentOnlyOnECR As Boolean = False

        If objAllocateClerkPin IsNot Nothing Then
            bSelectEvenIfSignedOn = objAllocateClerkPin.GetFlag(FunctionFlags.cAllocateClerkPin.Flags.SelectEvenIfSignedOn)
            iMinDigits = objAllocateClerkPin.m_iMinDigits
            bOnlyAllowedOnEcr = objAllocateClerkPin.GetFlag(FunctionFlags.cAllocateClerkPin.Flags.OnlyAllowedOnEcr)
            bPaymentOnlyOnECR = objAllocateClerkPin.GetFlag(FunctionFlags.cAllocateClerkPin.Flags.PaymentOnlyOnECR)
        End If

        ' Replaces the whole reply, so its return code and texts decide whether the function goes
        ' on.
        objReturn = GetSelectedClerkForFunction(objCurrentClerk, bSelectEvenIfSignedOn, lClerkToAllocateTo)

        ' The dialog opens only for a real clerk number and when the clerk selection returned OK.
        If lClerkToAllocateTo > 0 AndAlso objReturn.iRetCode = eNumRetCode.OK Then
            Dim objAllocatePin As frmAllocateClerkPin = New frmAllocateClerkPin(lClerkToAllocateTo, bOnlyAllowedOnEcr, GetDefaultFontSize(), bPaymentOnlyOnECR)

            objAllocatePin.ShowDialog(m_ObjBaseForm)

            ' Any other dialog result is treated as a cancel and handled at the end.
            If objAllocatePin.DialogResult = DialogResult.OK Then
                Dim strPin As String = objAllocatePin.ReturnString

                ' A PIN that converts to zero or less is rejected as invalid, and no length check
                ' or save takes place.
                If cUtilities.StringToLong(strPin) > 0 Then
                    If iMinDigits > 0 Then
                        ' The length check counts the characters typed. For example, with a
                        ' minimum of 4, "123" gives the "Minimum Of 4 Characters" error and
                        ' nothing is saved.
                        If strPin.Length < iMinDigits Then
                            objReturn.bResetFunctionBarPage = False
                            objReturn.iRetCode = eNumRetCode.ResultError
                            objReturn.szText = cUsrTxt.Txt("Minimum Of #1 Characters", New String() {iMinDigits.ToString})
                        End If
                    End If

                    ' Still OK here means the length check, if any, passed; the reply came back OK
                    ' from the clerk selection.
                    If objReturn.iRetCode = eNumRetCode.OK Then
                        Dim objClerk As cClerk = New cClerk()
                        ' The clerk is taken again from the dialog, so it may differ from the one
                        ' passed in, and all later steps use it.
                        lClerkToAllocateTo = objAllocatePin.SelectedClerk
                        ' Asks which clerk already holds this PIN. A result of -1 means the PIN
                        ' can be given out. Any other value is the clerk number of the current
                        ' holder, which the else branch uses.
                        Dim lClerkHasPin As Long = CType(objClerk, cRecordset).ClerkHasPin(lClerkToAllocateTo, objAllocatePin.ReturnLong)

                        If lClerkHasPin = -1 Then
                            ' If no record matches the clerk number, nothing is saved and no
                            ' broadcast is sent, but the recordset is still closed below.
                            If CType(objClerk, cRecordset).Find("ClerkID=" & lClerkToAllocateTo, False) Then
                                ' The record is put in edit mode so the PIN and the three location
                                ' restrictions from the dialog can be written before Update.
                                CType(objClerk, cRecordset).Edit()
                                CType(objClerk, cRecordset).SetFields("SignOnCode", objAllocatePin.ReturnLong)
                                CType(objClerk, cRecordset).SetFields("OnlyAllowedOnEcr", objAllocatePin.OnlyAllowedOnEcr)
                                CType(objClerk, cRecordset).SetFields("OnlyAllowedOnPosLocation", objAllocatePin.OnlyAllowedOnPosLocation)
                                CType(objClerk, cRecordset).SetFields("PaymentOnlyOnECR", objAllocatePin.PaymentOnlyOnECR)

                                ' The stock-net update is only queued when this till has a
                                ' location code.
                                If cGlobalOptions.GetOption.LocationCode.Length > 0 Then
                                    ' Builds the update as six fields, each followed by character
                                    ' 31: clerk number, location code, description, sign-on code,
                                    ' Dallas code and swipe card code. The code fields are read
                                    ' from the record after the new values were set.
                                    Dim strStock As String = String.Empty
                                    strStock = strStock & lClerkToAllocateTo & ChrW(31)
                                    strStock = strStock & cGlobalOptions.GetOption.LocationCode & ChrW(31)
                                    strStock = strStock & CType(objClerk, cRecordset).StringValue("Description") & ChrW(31)
                                    strStock = strStock & CType(objClerk, cRecordset).LongValue("SignOnCode") & ChrW(31)
                                    strStock = strStock & CType(objClerk, cRecordset).StringValue("DallasCode") & ChrW(31)
                                    strStock = strStock & CType(objClerk, cRecordset).StringValue("SwipeCardCode") & ChrW(31)
                                    ' Queues an UpdateClerk command under this till's business
                                    ' date and ECR number.
                                    cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, cReportTotals.eNumStockNetCommands.UpdateClerk, strStock, GetCurrentSession())
                                End If

                                ' Saves the new PIN and restrictions to the clerk record.
                                CType(objClerk, cRecordset).Update()

                                If objCurrentClerk IsNot Nothing Then
                                    ' If the signed-on clerk is the one changed, the in-memory
                                    ' copy is updated too, so the new restrictions apply without
                                    ' reloading the clerk.
                                    If objCurrentClerk.ClerkID = lClerkToAllocateTo Then
                                        objCurrentClerk.OnlyAllowedOnEcr = objAllocatePin.OnlyAllowedOnEcr
                                        objCurrentClerk.OnlyAllowedOnPosLocation = objAllocatePin.OnlyAllowedOnPosLocation
                                        objCurrentClerk.PaymentOnlyOnECR = objAllocatePin.PaymentOnlyOnECR
                                        objCurrentClerk.SignOnCode = objAllocatePin.ReturnLong
                                    End If
                                End If

                                ' Sends the new PIN and restrictions for this clerk and device
                                ' method as a SetClerkPin job. The global sign-on-numbers flag is
                                ' passed along.
                                RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.SetClerkPin, cUDPSender.FormatIRCSetClerkDeviceData(lClerkToAllocateTo, objAllocatePin.DeviceMethod, objAllocatePin.ReturnLong,
                                                                    objAllocatePin.OnlyAllowedOnEcr, objAllocatePin.OnlyAllowedOnPosLocation, objAllocatePin.PaymentOnlyOnECR),
                                                  gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.UseGlobalSignOnNumbers), False, False, Nothing)
                            End If

                            ' Closes the recordset once the save attempt is over, whether or not
                            ' the record was found.
                            CType(objClerk, cRecordset).Close()
                        Else
                            ' Both clerks are looked up in the cache, which is used only to show
                            ' names and to decide whether a swap can be offered.
                            Dim objClerkRec As cClerkRec = objClerk.FindCache(lClerkToAllocateTo)
                            Dim objClerkRecToClear As cClerkRec = objClerk.FindCache(lClerkHasPin)
                            Dim bAsk As Boolean = False

                            Dim strError As String = String.Empty
                            Dim strClerk As String = String.Empty

                            If objClerkRecToClear IsNot Nothing Then
                                strClerk = objClerkRecToClear.ClerkNumberAndName
                            End If

                            ' If the current holder is not in the cache, the message falls back to
                            ' the word Clerk and its number.
                            If strClerk.Length = 0 Then
                                strClerk = cUsrTxt.Txt("Clerk") & " " & lClerkHasPin
                            End If

                            strError = cUsrTxt.Txt("Already Assigned To") & " " & strClerk

                            ' A swap is offered only when the chosen clerk is found in the cache.
                            ' Otherwise the message is for information and has a single OK button.
                            If objClerkRec IsNot Nothing Then
                                strError = strError & vbNewLine & cUsrTxt.Txt("Assign To Clerk") & " " & objClerkRec.ClerkNumberAndName
                                bAsk = True
                            End If

                            Dim strButton2 As String = String.Empty
                            Dim strButton1 As String = String.Empty

                            If bAsk Then
                                strButton1 = cUsrTxt.Txt("Yes")
                                strButton2 = cUsrTxt.Txt("No")
                            Else
                                strButton1 = cUsrTxt.Txt("OK")
                            End If

                            ' Button 2 is passed as the preselected choice. When a swap is offered
                            ' that is No; with only OK there is no second button.
                            Dim btn As frmPopupBase.eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Error"), strError, 30, strButton1, strButton2, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)

                            ' The swap happens only when it was offered and the operator pressed
                            ' the first button, Yes.
                            If bAsk And btn = frmPopupBase.eButtonSelected.eButton1 Then
                                ' Moves the sign-on from the current holder to the chosen clerk.
                                ' The broadcasts below are sent only if the swap succeeds.
                                If objClerk.SwapSignOn(lClerkHasPin, lClerkToAllocateTo, objAllocatePin.DeviceMethod) Then
                                    ' Clears the previous holder's PIN on other tills, using an
                                    ' empty PIN and -1 for all three restriction values.
                                    RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.SetClerkPin, cUDPSender.FormatIRCSetClerkDeviceData(lClerkHasPin, objAllocatePin.DeviceMethod, "", -1, -1, -1), gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.UseGlobalSignOnNumbers), False, False, Nothing)
                                    ' Then sends the chosen clerk's new PIN and restrictions, in
                                    ' the same way as a direct assignment.
                                    RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.SetClerkPin, cUDPSender.FormatIRCSetClerkDeviceData(lClerkToAllocateTo, objAllocatePin.DeviceMethod, objAllocatePin.ReturnLong, objAllocatePin.OnlyAllowedOnEcr, objAllocatePin.OnlyAllowedOnPosLocation, objAllocatePin.PaymentOnlyOnECR),
                                                  gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.UseGlobalSignOnNumbers), False, False, Nothing)
                                End If
                            End If
                        End If
                    End If
                Else
                    objReturn.bResetFunctionBarPage = False
                    objReturn.iRetCode = eNumRetCode.ResultError
                    objReturn.szText = cUsrTxt.Txt("Invalid Pin")
                End If
            Else
                ' A cancelled dialog keeps the function bar page but shows no error text.
                objReturn.bResetFunctionBarPage = False
            End If

            ' The dialog is disposed once all its return values have been read.
            objAllocatePin.Dispose()
            objAllocatePin = Nothing
        End If

        Return objReturn
    End Function
#End Region
End Class
