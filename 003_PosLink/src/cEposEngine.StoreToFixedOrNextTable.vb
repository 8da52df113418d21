' Handles the function-bar actions that park the current clerk sale on a table or tab, or open a
' tab by number. Each handler returns a KEYRETURN_STRUCT whose iRetCode, szText and
' bResetFunctionBarPage tell the caller what to show. The fixed variant opens the terminal's
' KioskTableNo track through OpenTable and then hands over to StoreTableOrTab_Function. The
' next-free variant goes through the cTracking store, then optional bill printing, kitchen
' sending, a final StoreTrack and a clerk logoff or reload. Every handler first clears the shared
' MoveFromTable member, and objTrans is passed ByRef so that storing or logging off can replace it
' or set it to Nothing for the caller.
Option Explicit On
Imports EposDatabase


Imports EposComms.cESCPPrinting
Imports EposComms.cCashPrint
Imports EposDatabase.SharedEposEnums
Imports EposDatabase.FunctionFlags
Imports System.Windows.Forms
Imports CustomControl

Imports PosLink.EngineEnums
Imports System.Xml.Serialization
Imports PosLink.CoreEngine
Imports CustomControl.CustomKeyPad
Imports CustomControl.FunctionBarControl
Imports EposWebComms
Imports PosLink.cPrinting.cKeyboardLock
Imports EposDatabase.cTransactionLoyaltyPoints
Imports EposDatabase.SharedEposVars
Imports CustomControl.frmOrderDetails

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "FunctionBar FunctionEventHandlers"

    ''' <summary>
    ''' Stores the current clerk sale onto the fixed table or tab number held in the terminal's
    ''' KioskTableNo, with the track type taken from the function record. It works in three steps:
    ''' it opens that track with OpenTable, checks that objTrans now has the requested type, and
    ''' then runs the normal StoreTableOrTab_Function. On that path a clean store leaves objTrans
    ''' set to Nothing.
    ''' </summary>
    Private Function StoreToFixedTableOrTab_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec,
                                                     ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean,
                                                     ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByVal objSalesBroadcast As cSalesBroadcast, objThisEcr As cECRRec) As KEYRETURN_STRUCT

        ' Both text fields start empty, so a path that only sets iRetCode shows no message.
        Dim objKeyRet As New KEYRETURN_STRUCT

        objKeyRet.szJournalText = String.Empty
        objKeyRet.szText = String.Empty

        ' Clears the engine-wide MoveFromTable before any track is opened here.
        MoveFromTable = Nothing
        If objTrans IsNot Nothing Then
            ' A KioskTableNo of zero or less means no fixed track is set for this terminal, so
            ' only the message text is filled in and iRetCode keeps its initial value.
            If mainModule.gblOptions.cThisECR.KioskTableNo > 0 Then
                ' Wraps the function record so that its configured track type can be read as
                ' m_eTrackType.
                Dim objStoreToFixedTableTab As New cStoreToFixedTableTab(objRec)
                ' Engineer transactions are refused before anything is opened.
                If objTrans.EngineerTrack = False Then
                    ' Only table and tab targets are handled. Any other track type falls through
                    ' and returns the struct with empty text.
                    If objStoreToFixedTableTab.m_eTrackType = cTransaction.eTrackType.eTable Or objStoreToFixedTableTab.m_eTrackType = cTransaction.eTrackType.eTab Then

                        ' The sale being stored must still be on the clerk's own track. A
                        ' transaction already on a table or tab is refused.
                        If objTrans.TrackType = cTransaction.eTrackType.eClerk Then
                            ' A clerk track with no subtotalled items has nothing to store, so the
                            ' call ends with ResultError before the table is touched.
                            If objTrans.SubTotalItemCount > 0 Then

                                ' Opens track KioskTableNo with the configured type and passes the
                                ' open clerk sale in objTrans. If OpenTable returns False, the
                                ' "Failed To Open" message below is returned.
                                If OpenTable(objJournal, objTrans, objStoreToFixedTableTab.m_eTrackType, False, mainModule.gblOptions.cThisECR.KioskTableNo,
                                             False, False, True, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, String.Empty, String.Empty, Nothing,
                                             objRearDisplay, objSalesBroadcast, objCCTVDevice) Then

                                    ' OpenTable can return True without switching the transaction.
                                    ' The type is checked again so that the store only runs when
                                    ' objTrans really sits on the requested table or tab.
                                    If objTrans.TrackType = objStoreToFixedTableTab.m_eTrackType Then

                                        ' Passes Nothing as the function record and True as the
                                        ' extra flag, and names this caller for logging. Because
                                        ' objTrans is ByRef, this call decides what the check
                                        ' below sees.
                                        StoreTableOrTab_Function(objJournal, objTrans, Nothing, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, "StoreToFixedTableOrTab_Function", objThisEcr)

                                        ' The store is treated as successful when it has cleared
                                        ' objTrans. If the transaction is still present, the
                                        ' "Failed To Store" message is returned.
                                        If objTrans Is Nothing Then
                                            ' The "Order Sent" confirmation is only built in
                                            ' table-bill-lodge POS mode. In other modes a
                                            ' successful store returns the struct with empty text.
                                            If mainModule.gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eTableBillLodge Then
                                                objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                                objKeyRet.szMsgBoxTitleText = "Order Sent"
                                                ' The description is built from the track type and
                                                ' the kiosk number, then passed through cUsrTxt.Txt
                                                ' for the user-facing text.
                                                Dim szText As String = "Your Order Has Been Added To " & cTransaction.TrackTypeDescription(objStoreToFixedTableTab.m_eTrackType, mainModule.gblOptions.cThisECR.KioskTableNo)
                                                objKeyRet.szText = cUsrTxt.Txt(szText)
                                                objKeyRet.bResetFunctionBarPage = False
                                                objKeyRet.bShowTextIfOKResult = True
                                            End If
                                        Else
                                            ' A failed store still returns ResultOK, but the text
                                            ' carries the failure message and the function bar
                                            ' page is kept.
                                            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                            objKeyRet.szText = cUsrTxt.Txt("Failed To Store " & cTransaction.TrackTypeDescription(objStoreToFixedTableTab.m_eTrackType, mainModule.gblOptions.cThisECR.KioskTableNo))
                                            objKeyRet.bResetFunctionBarPage = False
                                        End If
                                    Else
                                        ' Reached when OpenTable succeeded but the transaction's
                                        ' track type does not match the requested one.
                                        objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                        objKeyRet.szText = cUsrTxt.Txt("Failed To Open " & cTransaction.TrackTypeDescription(objStoreToFixedTableTab.m_eTrackType, mainModule.gblOptions.cThisECR.KioskTableNo))
                                        objKeyRet.bResetFunctionBarPage = False
                                    End If
                                Else
                                    ' Reached when OpenTable itself returned False. The same
                                    ' message as the type-mismatch case is used.
                                    objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                    objKeyRet.szText = cUsrTxt.Txt("Failed To Open " & cTransaction.TrackTypeDescription(objStoreToFixedTableTab.m_eTrackType, mainModule.gblOptions.cThisECR.KioskTableNo))
                                    objKeyRet.bResetFunctionBarPage = False
                                End If
                            Else
                                ' The empty-sale case returns ResultError, unlike the open and
                                ' store failures above.
                                objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objKeyRet.szText = cUsrTxt.Txt("No Items To Store")
                                objKeyRet.bResetFunctionBarPage = False
                            End If
                        Else
                            ' Storing from a table or tab onto the fixed track is refused.
                            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objKeyRet.szText = cUsrTxt.Txt("Only Allowed On Clerk Transactions")
                            objKeyRet.bResetFunctionBarPage = False
                        End If
                    End If
                Else
                    ' Engineer-mode refusal. No track has been opened at this point.
                    objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objKeyRet.szText = cUsrTxt.Txt("Not Allowed In Engineer Mode")
                    objKeyRet.bResetFunctionBarPage = False
                End If
            Else
                ' Only the text is set here. iRetCode and bResetFunctionBarPage keep the values
                ' they had after the struct was created.
                objKeyRet.szText = cUsrTxt.Txt("No Fixed Table/Tab Configured In Terminal Config")
            End If
        Else
            ' Without a transaction nothing is attempted, and the standard no-transaction text is
            ' returned as an error.
            objKeyRet.bResetFunctionBarPage = False
            objKeyRet.iRetCode = eNumRetCode.ResultError
            objKeyRet.szText = cUsrTxt.NoTransaction
        End If

        ' One struct is returned for every path. Callers read objTrans separately, because it may
        ' have been cleared by the store.
        Return objKeyRet

    End Function

    ''' <summary>
    ''' Stores the current sale onto the next table or tab given by cTracking.StoreToNextTableOrTab,
    ''' then applies the options set in the function record's flags. A clerk sale first passes the
    ''' seating-area and general compulsory checks, may be asked for a track name, and is stored.
    ''' After that it can print bills, send to the kitchen printers and run a final StoreTrack. A
    ''' sale already on another track only supports the bill-and-send store. On a successful final
    ''' store, objTrans is cleared, and the clerk's own track is then reloaded or the clerk is
    ''' logged off.
    ''' </summary>
    Private Function StoreToNextTableOrTab_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec,
                                           ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen,
                                            ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice,
                                            ByVal objSalesBroadcast As cSalesBroadcast, objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim objKeyRet As New KEYRETURN_STRUCT

        objKeyRet.szJournalText = String.Empty
        objKeyRet.szText = String.Empty

        ' Clears MoveFromTable in the same way as the fixed-table handler, before any tracking
        ' call is made.
        MoveFromTable = Nothing
        If objTrans IsNot Nothing Then
            ' The flags read below all come from this wrapper around the function record, together
            ' with the target track type.
            Dim objStoreToNextTableTab As New cStoreToNextTableOrTab(objRec)


            Dim objTransactionItem As Eposdatabase.cTransactionItems

            ' The current TransactionPos is saved because the bill and kitchen loops move it to
            ' each sub-transaction in turn and restore it afterwards.
            Dim iStartTransPos As Integer = objTrans.TransactionPos

            ' The stub option passed to PrintBill defaults to none and changes only when the
            ' ePrintStubWhenStored flag is set.
            Dim eStubPrintOptions As cPrinting.eStubPrintOptions = cPrinting.eStubPrintOptions.eNone

            If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.ePrintStubWhenStored) Then
                eStubPrintOptions = cPrinting.eStubPrintOptions.ePrintStub
            End If

            ' In engineer mode nothing is stored, and objTrack is never created.
            If objTrans.EngineerTrack = False Then
                ' Only table and tab targets are processed. For any other type the struct keeps
                ' its empty text, and objTrack is neither created nor disconnected.
                If objStoreToNextTableTab.m_eTrackType = cTransaction.eTrackType.eTable Or objStoreToNextTableTab.m_eTrackType = cTransaction.eTrackType.eTab Then
                    ' A fresh cTracking is created for this call and disconnected at the end of
                    ' the table/tab branch.
                    Dim objTrack As New cTracking
                    Dim objStoreTrackResult As cTracking.cStoreTrackResult
                    ' The clerk-track branch does the full store to the next free table or tab.
                    ' The Else branch below covers a sale that is already on another track.
                    If objTrans.TrackType = cTransaction.eTrackType.eClerk Then
                        ' objKeyRet is replaced by the seating-area check result. If that result
                        ' is not OK, it is returned unchanged, with its own text and code.
                        objKeyRet = CheckSeatingAreaCompulsons(objJournal, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, False, m_ObjBaseForm,
                                                               objRearDisplay, objCCTVDevice, objSalesBroadcast)

                        If objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                            ' The general compulsory checks run only after the seating-area checks
                            ' pass, and their result also replaces objKeyRet.
                            objKeyRet = CheckCompulsons(objJournal, objTrans, False, Nothing, False, objCurrentClerk, objKeyEventArgs, objRearForm,
                                                        bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, objThisEcr)

                            If objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                                ' A transaction with no track lines returns "No Items Sold" and
                                ' nothing is stored.
                                If objTrans.TrackLines > 0 Then
                                    ' When the eCaptureTrackName flag is set and the sale has no
                                    ' name yet, the user is asked for one.
                                    If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eCaptureTrackName) Then
                                        ' An existing name is kept, so the prompt only appears
                                        ' when TrackName is empty.
                                        If objTrans.TrackName.Length = 0 Then
                                            ' If name entry does not return ResultOK, the function
                                            ' returns at once with ResultError. This skips the
                                            ' remaining steps, including objTrack.Disconnect and
                                            ' the end-of-call log line.
                                            If EnterTrackName(objJournal, String.Empty, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice).iRetCode <> EngineEnums.eNumRetCode.ResultOK Then
                                                objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                Return objKeyRet
                                            End If
                                        End If
                                    End If

                                    ' Start, OK, bill-done, send-start and end log lines record
                                    ' the track description and TotalToPay, so a store can be
                                    ' followed step by step in the engine log.
                                    cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eEngine, "StoreToNextTableTab Start " & objTrans.TrackDescription & " Val: " & CStr(objTrans.TotalToPay))
                                    ' Performs the store onto the next table or tab of
                                    ' m_eTrackType. The eUnKnown flag is passed through as one of
                                    ' the arguments. The returned result carries a status, an
                                    ' error text, a long value and a write-sales result.
                                    objStoreTrackResult = objTrack.StoreToNextTableOrTab(objJournal, objTrans, False, False, False,
                                                        objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eUnKnown), objStoreToNextTableTab.m_eTrackType, m_ObjBaseForm, objCurrentClerk, objRearForm, m_objPosError,
                                                        mainModule.gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, GetCurrentSession, bUnattended, mainModule.gblOptions.szAppPath)

                                    ' The write-sales result is processed whatever the store
                                    ' status turns out to be.
                                    ProcessWriteSalesResult(objStoreTrackResult.m_objWriteSalesRes)

                                    ' If this store fails, the function returns "Failed To Store
                                    ' Track" and none of the printing or sending steps run.
                                    If objStoreTrackResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                        ' After a successful store, the local transaction is
                                        ' switched to the target track type, and Offset is set
                                        ' from the long value returned by the store.
                                        objTrans.TrackType = objStoreToNextTableTab.m_eTrackType
                                        objTrans.Offset = objStoreTrackResult.m_lLongValue
                                        cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eEngine, "StoreToNextTableTab OK " & objTrans.TrackDescription & " Val: " & CStr(objTrans.TotalToPay))

                                        ' Bill printing is optional. With eKPSOnlyForBill also
                                        ' set, a bill is printed only when some unpaid item is
                                        ' marked for a kitchen printer.
                                        If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.ePrintBillAfterStore) Then
                                            Dim bAtLeastOneItem As Boolean = False

                                            ' Finds whether any item in any sub-transaction that
                                            ' is not cashed off wants a kitchen-printer send.
                                            If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eKPSOnlyForBill) Then
                                                ' Walks every sub-transaction of the tracked sale.
                                                ' Cashed-off ones are skipped in the scan, and later
                                                ' in the printing and sending loops as well.
                                                For Each objTransactionItem In objTrans.Transactions.Items
                                                    If objTransactionItem.CashedOff = False Then
                                                        For Each objItems As cTransItem In objTransactionItem.Items.Items
                                                            ' Kitchen printers are checked by number from 1 to
                                                            ' 16. The first one that returns True ends the
                                                            ' printer loop for that item.
                                                            For iPrinterNum As Integer = 1 To 16
                                                                If objItems.WantKPSend(iPrinterNum) = True Then
                                                                    bAtLeastOneItem = True
                                                                    Exit For
                                                                End If
                                                            Next
                                                            ' Once a match is found, the item loop stops too.
                                                            ' The outer loop keeps running, but the flag stays
                                                            ' True.
                                                            If bAtLeastOneItem = True Then Exit For
                                                        Next
                                                    End If
                                                Next
                                            Else
                                                ' Without eKPSOnlyForBill, the bill is always
                                                ' printed when ePrintBillAfterStore is set.
                                                bAtLeastOneItem = True
                                            End If

                                            ' Prints one bill per sub-transaction that is not
                                            ' cashed off. For example, if there are three
                                            ' sub-transactions and the second is cashed off, two
                                            ' bills are printed.
                                            If bAtLeastOneItem = True Then
                                                For Each objTransactionItem In objTrans.Transactions.Items
                                                    If objTransactionItem.CashedOff = False Then
                                                        ' PrintBill works on the transaction's current
                                                        ' position, so TransactionPos is pointed at each
                                                        ' sub-transaction before printing it.
                                                        objTrans.TransactionPos = objTransactionItem.TransPos
                                                        cPrinting.PrintBill(objJournal, objTrans, 1, objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eReprintBill), objCurrentClerk, False, eStubPrintOptions,
                                           True, mainModule.gblOptions.cThisECR.ReceiptPrinter, objKeyEventArgs.SecurityClerkOverride, objRearForm, False, False, mainModule.gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, False)
                                                    End If
                                                Next
                                                ' Restores the position saved at the start, so later
                                                ' steps work on the sub-transaction that was current
                                                ' before the loops ran.
                                                objTrans.TransactionPos = iStartTransPos
                                            End If

                                        End If

                                        ' The kitchen send runs after the bill step. It uses the
                                        ' same per-sub-transaction loop and position restore.
                                        If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eKPS) Then
                                            ' With eOverrideTerminalToForceKitchenPrint, SendToKPs
                                            ' is given eSendToKPSLocal. Without it, eNone is
                                            ' passed. All other arguments are the same in both
                                            ' branches.
                                            If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eOverrideTerminalToForceKitchenPrint) = True Then
                                                For Each objTransactionItem In objTrans.Transactions.Items
                                                    If objTransactionItem.CashedOff = False Then
                                                        objTrans.TransactionPos = objTransactionItem.TransPos
                                                        cPrinting.SendToKPs(objJournal, objTrans, False, cPrinting.eKPLocalSendOptions.eSendToKPSLocal, mainModule.gblOptions.cThisECR.ReceiptPrinter,
                                                                    False, True, mainModule.gblOptions.szAppPath, mainModule.gblOptions.cThisECR, objCurrentClerk, String.Empty, False)
                                                    End If
                                                Next
                                                ' Puts back the starting position after the
                                                ' forced-local kitchen send.
                                                objTrans.TransactionPos = iStartTransPos
                                            Else
                                                ' Sends every sub-transaction that is not cashed
                                                ' off, without the local option.
                                                For Each objTransactionItem In objTrans.Transactions.Items
                                                    If objTransactionItem.CashedOff = False Then
                                                        objTrans.TransactionPos = objTransactionItem.TransPos
                                                        cPrinting.SendToKPs(objJournal, objTrans, False, cPrinting.eKPLocalSendOptions.eNone, mainModule.gblOptions.cThisECR.ReceiptPrinter,
                                                                    False, True, mainModule.gblOptions.szAppPath, mainModule.gblOptions.cThisECR, objCurrentClerk, String.Empty, False)
                                                    End If
                                                Next
                                                ' Puts back the starting position after the normal
                                                ' kitchen send.
                                                objTrans.TransactionPos = iStartTransPos
                                            End If

                                        End If
                                        ' Rebuilds the journal from the stored transaction so the
                                        ' display shows it after the store, printing and sending.
                                        objTrans.FillJournal(objJournal, False, mainModule.gblOptions.cThisECR, True, cTransaction.eJournalAddTypes.eJournalAdd, objRearForm)
                                        cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eEngine, "StoreToNextTableTab Bill Code Done " & objTrans.TrackDescription & " Val: " & CStr(objTrans.TotalToPay))

                                        If objStoreTrackResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                            ' With eBillAndSend, the now table-held sale is stored
                                            ' again through StoreTrack. If that store succeeds,
                                            ' the sale is cleared from the terminal. Without this
                                            ' flag the transaction stays loaded, with the new
                                            ' track type and offset.
                                            If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eBillAndSend) Then
                                                cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eEngine, "StoreToNextTableTab Bill StoreSend Start " & objTrans.TrackDescription & " Val: " & CStr(objTrans.TotalToPay))
                                                ' Track number -1 is passed here, and this caller's
                                                ' name goes in for logging. On failure, the
                                                ' StoreTrack error text is returned to the user.
                                                objStoreTrackResult = StoreTrack(objTrack, objJournal, objTrans, -1, False, False, False, False,
                                                                                            False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False,
                                                                                            m_objBillLodege, mainModule.gblOptions.cThisECR, m_objPosError, "StoreToNextTableOrTab_Function",
                                                                                      bUnattended, m_objTabNotifications, mainModule.gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                                                ' Only a successful final store leads to clearing
                                                ' the transaction and to the logoff or reload.
                                                If objStoreTrackResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                                    cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eEngine, "StoreToNextTableTab SetTransToNULL " & objTrans.TrackDescription & " Val: " & CStr(objTrans.TotalToPay))
                                                    ' Clears objTrans. The TrackDescription log on the
                                                    ' line above has to run before this point, because
                                                    ' it reads the transaction.
                                                    SetTransToNULL(mainModule.gblOptions.szAppPath, objTrans, "StoreToNextTableOrTab_Function")


                                                    ' In table plan mode, the exit-mode event is raised
                                                    ' with the now cleared transaction.
                                                    If TablePlanMode Then
                                                        DoExitModeEvent(objTrans)
                                                    End If

                                                    ' Despite its name, a True value here leads to a
                                                    ' clerk logoff. False keeps the clerk signed on and
                                                    ' reloads the clerk's own track.
                                                    Dim bDoClerkLogon As Boolean = True


                                                    ' The table-bill-lodge terminal flag keeps the clerk
                                                    ' on and takes priority over the clerk-security
                                                    ' setting. That setting is only consulted when
                                                    ' objClerkSecurity exists.
                                                    If mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eTableBillLodge) Then
                                                        bDoClerkLogon = False
                                                    ElseIf mainModule.gblOptions.objClerkSecurity IsNot Nothing Then
                                                        If mainModule.gblOptions.objClerkSecurity.m_bStoreSendDoesNotLogoffClerk = True Then
                                                            bDoClerkLogon = False
                                                        End If
                                                    End If

                                                    ' Reloads the clerk track for objCurrentClerk, using
                                                    ' the clerk's training and engineer status and the
                                                    ' current mode.
                                                    If bDoClerkLogon = False Then

                                                        ' GetTrack asks for the eClerk track of this clerk's
                                                        ' ID, and the returned result holds the transaction
                                                        ' to continue with.
                                                        Dim objGetTrack As cTracking.cGetTrackResult = objTrack.GetTrack(objJournal, True, cTransaction.eTrackType.eClerk, objCurrentClerk.ClerkID, True, False,
                                                                                                                           objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, Nothing, objRearForm, m_objBillLodege, CurrentMode,
                                                                                                                           objCurrentClerk, objTrans, mainModule.gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "StoreToNextTableOrTab_Function", GetCurrentSession, mainModule.gblOptions.szAppPath)
                                                        ' objTrans becomes whatever GetTrack returned, so
                                                        ' the caller sees either the clerk's reloaded track
                                                        ' or Nothing.
                                                        objTrans = objGetTrack.m_objTrans
                                                        ' When a clerk track comes back, the journal is
                                                        ' marked to refresh on the next key and the rear
                                                        ' display shows the sign-on message.
                                                        If objTrans Is Nothing = False Then
                                                            objTrans.RefreshJournalOnNextKey = True
                                                            RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                                                        Else
                                                            ' If no clerk track could be loaded, the clerk is
                                                            ' logged off instead of being left with no
                                                            ' transaction.
                                                            LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogoff, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "StoreToNextTableOrTab_Function", objThisEcr, False)
                                                        End If
                                                    Else
                                                        ' A logoff is done when neither the bill-lodge flag
                                                        ' nor the store-send security setting keeps the
                                                        ' clerk on.
                                                        LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogoff, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "StoreToNextTableOrTab_Function2", objThisEcr, False)
                                                    End If
                                                Else
                                                    ' A failed final store leaves the transaction loaded
                                                    ' on its new table or tab and shows the StoreTrack
                                                    ' error text.
                                                    objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    objKeyRet.szText = objStoreTrackResult.m_szError
                                                    objKeyRet.bResetFunctionBarPage = False
                                                End If

                                            End If
                                        Else
                                            ' This branch sits under a status that was already
                                            ' checked as OK at the store above, so the error text
                                            ' comes from that same result.
                                            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objKeyRet.szText = objStoreTrackResult.m_szError
                                            objKeyRet.bResetFunctionBarPage = False
                                        End If
                                    Else
                                        ' Reached when StoreToNextTableOrTab does not return eOK.
                                        ' Nothing is printed or sent.
                                        objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objKeyRet.szText = cUsrTxt.Txt("Failed To Store Track")
                                        objKeyRet.bResetFunctionBarPage = False
                                    End If
                                Else
                                    ' Reached when the sale has no track lines.
                                    objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objKeyRet.szText = cUsrTxt.Txt("No Items Sold")
                                    objKeyRet.bResetFunctionBarPage = False
                                End If
                            End If
                        End If

                    Else
                        ' A sale already on a non-clerk track can only be stored with
                        ' eBillAndSend. The store, clear and logoff steps then follow the clerk
                        ' path above, but without the next-table store or any printing.
                        If objStoreToNextTableTab.GetFlag(cStoreToNextTableOrTab.Flags.eBillAndSend) Then
                            ' When the global kitchen preview option is on, the preview result
                            ' replaces objKeyRet. When it is off, the check below sees objKeyRet
                            ' exactly as it was set up at the top of this function.
                            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eKPSPreview) = True Then
                                objKeyRet = ShowKPPreview(objTrans, objCurrentClerk)
                            End If

                            ' The store only proceeds if the preview, when shown, returned
                            ' ResultOK.
                            If objKeyRet.iRetCode = eNumRetCode.ResultOK Then
                                ' Same StoreTrack call as in the clerk branch, except that the
                                ' fifth and sixth arguments are True and the caller name differs
                                ' in the log.
                                Dim objStoreTrackResultNew As cTracking.cStoreTrackResult = StoreTrack(objTrack, objJournal, objTrans, -1, True, True, False, False,
                                                                    False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False,
                                                                                        m_objBillLodege, mainModule.gblOptions.cThisECR, m_objPosError, "StoreToNextTableOrTab_Function2",
                                                                              bUnattended, m_objTabNotifications, mainModule.gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                                ' On success, the transaction is cleared, plan mode is exited and
                                ' the clerk is kept on or logged off, as in the clerk branch.
                                If objStoreTrackResultNew.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                    ' Clears objTrans. The end-of-call log therefore reports "No
                                    ' Trans" unless the clerk track reloads below.
                                    SetTransToNULL(mainModule.gblOptions.szAppPath, objTrans, "StoreToNextTableOrTab_Function")

                                    If TablePlanMode Then
                                        DoExitModeEvent(objTrans)
                                    End If

                                    ' Uses the same rule as above: the bill-lodge flag or the
                                    ' store-send security setting keeps the clerk on, and
                                    ' otherwise the clerk is logged off.
                                    Dim bDoClerkLogon As Boolean = True


                                    If mainModule.gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eTableBillLodge) Then
                                        bDoClerkLogon = False
                                    ElseIf mainModule.gblOptions.objClerkSecurity IsNot Nothing Then
                                        If mainModule.gblOptions.objClerkSecurity.m_bStoreSendDoesNotLogoffClerk = True Then
                                            bDoClerkLogon = False
                                        End If
                                    End If

                                    ' Reloads the clerk's own track, and falls back to a logoff if
                                    ' none is returned.
                                    If bDoClerkLogon = False Then
                                        Dim objGetTrack As cTracking.cGetTrackResult = objTrack.GetTrack(objJournal, True, cTransaction.eTrackType.eClerk, objCurrentClerk.ClerkID, True, False,
                                                                                                                           objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, Nothing, objRearForm, m_objBillLodege, CurrentMode,
                                                                                                                           objCurrentClerk, objTrans, mainModule.gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast, "StoreToNextTableOrTab_Function", GetCurrentSession, mainModule.gblOptions.szAppPath)
                                        objTrans = objGetTrack.m_objTrans
                                        If objTrans Is Nothing = False Then
                                            objTrans.RefreshJournalOnNextKey = True
                                            RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                                        Else
                                            LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogoff, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "StoreToNextTableOrTab_Function3", objThisEcr, False)
                                        End If
                                    Else
                                        ' The caller tags on these logoffs differ, so each logoff
                                        ' path can be told apart in the logs.
                                        LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.eLogoff, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "StoreToNextTableOrTab_Function4", objThisEcr, False)
                                    End If
                                Else
                                    ' The StoreTrack error text is shown, and the transaction
                                    ' stays where it is.
                                    objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objKeyRet.szText = objStoreTrackResultNew.m_szError
                                    objKeyRet.bResetFunctionBarPage = False
                                End If
                            End If

                        Else
                            ' Without eBillAndSend, storing from a non-clerk track is refused.
                            objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objKeyRet.szText = cUsrTxt.Txt("Only Allowed On Clerk Track")
                            objKeyRet.bResetFunctionBarPage = False
                        End If
                    End If
                    ' Runs after both the clerk and non-clerk branches, so the tracking object
                    ' created above is disconnected before the function returns.
                    objTrack.Disconnect()
                End If
            Else
                ' Engineer-mode refusal. No tracking object has been created at this point.
                objKeyRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                objKeyRet.szText = cUsrTxt.Txt("Not Allowed In Engineer Mode")
                objKeyRet.bResetFunctionBarPage = False
            End If
        Else
            ' Without a transaction nothing is attempted, and the standard no-transaction text is
            ' returned as an error.
            objKeyRet.bResetFunctionBarPage = False
            objKeyRet.iRetCode = eNumRetCode.ResultError
            objKeyRet.szText = cUsrTxt.NoTransaction
        End If

        ' objTrans may now be Nothing after a clear or logoff, so TrackDescription and TotalToPay
        ' are only logged when a transaction is still present.
        If objTrans Is Nothing = False Then
            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eEngine, "StoreToNextTableTab End " & objTrans.TrackDescription & " Val: " & CStr(objTrans.TotalToPay))
        Else
            cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.eEngine, "StoreToNextTableTab End No Trans")
        End If
        ' The returned text is either empty on success or the first error met. An early exit from
        ' a check returns that check's own struct.
        Return objKeyRet

    End Function

    ''' <summary>
    ''' Opens tab number szKeyPadValue with OpenTable and the eTab track type, without any store
    ''' step. Success leaves the struct as it was first set up. On failure, only an error code with
    ''' empty text is returned.
    ''' </summary>
    Private Function OpenTab_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec,
                                                   ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                                   ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal szKeyPadValue As String,
                                                   ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim objKeyRet As New KEYRETURN_STRUCT

        objKeyRet.szJournalText = String.Empty
        objKeyRet.szText = String.Empty

        MoveFromTable = Nothing
        ' lTabNo starts at zero and is then set from the keypad entry.
        Dim lTabNo As Long = 0


        ' The keypad text is turned into a tab number by cUtilities.StringToLong, and the result
        ' goes straight to OpenTable.
        lTabNo = cUtilities.StringToLong(szKeyPadValue)

        ' The boolean arguments differ from those in the fixed-table call, and empty strings and
        ' Nothing fill the optional values. Only a False return changes the result.
        If OpenTable(objJournal, objTrans, cTransaction.eTrackType.eTab, True, lTabNo,
                     False, True, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, True, String.Empty,
                     String.Empty, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice) = False Then

            ' On failure the function bar page is kept, the text is cleared and ResultError is
            ' returned.
            objKeyRet.bResetFunctionBarPage = False
            objKeyRet.szText = String.Empty
            objKeyRet.iRetCode = eNumRetCode.ResultError

        End If

        ' Returns the result struct. When OpenTable succeeded, the struct still holds its initial
        ' values from the top of the function.
        Return objKeyRet

    End Function

#End Region

End Class
