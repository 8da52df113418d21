' Handles three diner function keys: giving a bill a new number and reopening its track under it,
' printing a bill, and holding a table for a customer. Each handler builds a fresh
' KEYRETURN_STRUCT and reports failures by setting iRetCode to ResultError, with any message in
' szText. In table-plan mode the handlers work on m_objTablePlan.SelectedTable. Otherwise the two
' bill handlers work on the transaction passed in by reference, and the bill-number handler may
' replace that reference with the reopened transaction. Stored tracks, bill numbers and
' reservations are reached through a new cTracking instance, which is disconnected after the calls
' that use it.
Imports System.Drawing.Printing
Imports EposDatabase
Imports EposComms
Imports Honeywell
Imports CustomControl
Imports System.Data.SqlClient
Imports EposWebComms
Imports EposDatabase.cSalesBroadcast
Imports System.Runtime.InteropServices
Imports HoneywellDriver
Imports Microsoft.VisualBasic.FileIO

Partial Public Class cEposEngine
    Inherits cEngineBase



#Region "Diner Payments"

    ''' <summary>
    ''' Stores the current track, draws a number from the bill-number control and reopens the track
    ''' under that number through GetTrack. If the enterTrackName flag is set it then asks for a
    ''' track name, and it refills the journal. In table-plan mode the track is found by track type
    ''' eTable with the selected table number as offset. Otherwise it uses the transaction's own
    ''' track type and offset. Because objTrans is ByRef, the caller ends up holding whatever
    ''' GetTrack returned, and that can be Nothing.
    ''' </summary>
    Private Function BillNumber_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, objRec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, bUnattended As Boolean, objRearDisplay As cRearDisplay, objSalesBroadcast As cSalesBroadcast, objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim NewKeyReturn As KEYRETURN_STRUCT

        NewKeyReturn = New KEYRETURN_STRUCT()
        NewKeyReturn.szJournalText = String.Empty
        NewKeyReturn.szText = String.Empty
        ' MoveFromTable is cleared on every call, before any branch runs, so it is Nothing
        ' whatever the outcome.
        MoveFromTable = Nothing
        Dim objTrack As cTracking
        objTrack = New cTracking
        Dim objFFAddBill As FunctionFlags.cAddBill
        ' The flags are read from the function record passed in; this method only reads
        ' enterTrackName from them.
        objFFAddBill = New FunctionFlags.cAddBill(objRec)

        If TablePlanMode = True Then
            Dim SelectedTable As TablePlanDetRec
            SelectedTable = m_objTablePlan.SelectedTable
            If SelectedTable IsNot Nothing Then
                ' Button 2 (Cancel) is the default. Any answer other than button 1 ends the call
                ' with no error text and nothing stored.
                If SafeShowMsgBox(cUsrTxt.Txt("Add New Bill"), cUsrTxt.Txt("Add New Bill To Table #1", SelectedTable.m_lTableNo), 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                    Dim objStoreTrackRes As cTracking.cStoreTrackResult
                    ' The current transaction is saved before a number is drawn. If storing fails,
                    ' its error text is returned and no number is requested.
                    objStoreTrackRes = Me.StoreTrack(objTrack, objJournal, objTrans, -1, False, False, True, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False, m_objBillLodege, gblOptions.cThisECR, m_objPosError, "BillNumber_Function", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, Me.GetCurrentSession)
                    If objStoreTrackRes.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                        Dim lNextNumber As Long
                        lNextNumber = objTrack.NextNumber(cControl.ControlTypes.eBillNumbers, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                        If lNextNumber > 0 Then
                            If m_ObjBaseForm IsNot Nothing Then
                                m_ObjBaseForm.SafeShowWaitCursor(True)
                            End If
                            Dim TrackResult As cTracking.cGetTrackResult
                            ' The new bill number is narrowed with CInt, so a Long above
                            ' Int32.MaxValue would raise an OverflowException here instead of
                            ' reopening the track.
                            TrackResult = objTrack.GetTrack(objJournal, True, cTransaction.eTrackType.eTable, SelectedTable.m_lTableNo, True, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, _
                                                        m_objStatusBarBottom, CInt(lNextNumber), _
                                                        m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, _
                                                         Nothing, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, "BillNumber_Function", Me.GetCurrentSession, gblOptions.szAppPath)
                            ' From here the ByRef objTrans is the reopened transaction, or
                            ' Nothing. The name prompt, the journal refill and the exit event are
                            ' all skipped for Nothing.
                            objTrans = TrackResult.m_objTrans
                            If objTrans IsNot Nothing Then
                                ' EnterTrackName acts on the reopened transaction, not the one
                                ' that was just stored.
                                If objFFAddBill.GetFlag(FunctionFlags.cAddBill.Flags.enterTrackName) Then
                                    Call EnterTrackName(objJournal, String.Empty, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                                End If
                                objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, , objRearForm)
                            End If
                            If m_ObjBaseForm IsNot Nothing Then
                                m_ObjBaseForm.SafeShowWaitCursor(False)
                            End If
                            If objTrans IsNot Nothing Then
                                ' Only the table-plan path raises the exit-mode event after
                                ' reopening; the two non-table paths below do not.
                                DoExitModeEvent(objTrans)
                            End If
                        Else
                            NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            NewKeyReturn.szText = cUsrTxt.Txt("Cannot Get Next Bill Number From Master Terminal")
                        End If
                    Else
                        NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        NewKeyReturn.szText = objStoreTrackRes.m_szError
                    End If
                    ' Disconnect follows both the success and the failure of StoreTrack on this
                    ' path.
                    objTrack.Disconnect()
                End If
            Else
                ' A missing selection is reported as an error, unlike a declined confirmation,
                ' which returns no error at all.
                NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                NewKeyReturn.szText = cUsrTxt.Txt("No Table Selected")
            End If
        Else
            If objTrans IsNot Nothing Then
                If objTrans.BillNo > 0 Then
                    ' A bill number above zero needs confirmation before the track is stored and
                    ' reopened under a new number. Cancel is the default and returns no error.
                    If SafeShowMsgBox(cUsrTxt.Txt("Bill Number"), cUsrTxt.Txt("A Bill Number Is Already Assigned To This Transaction"), 30, cUsrTxt.Txt("Add New Bill"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                        Dim objTrackType As cTransaction.eTrackType
                        Dim objOffset As Long
                        ' Track type and offset are captured before StoreTrack runs, so GetTrack
                        ' reopens the position that was stored no matter what StoreTrack does to
                        ' objTrans.
                        objTrackType = objTrans.TrackType
                        objOffset = objTrans.Offset
                        Dim objStoreTrackRes As cTracking.cStoreTrackResult
                        objStoreTrackRes = Me.StoreTrack(objTrack, objJournal, objTrans, -1, False, False, True, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False, m_objBillLodege, gblOptions.cThisECR, m_objPosError, "BillNumber_Function", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, Me.GetCurrentSession)
                        If objStoreTrackRes.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                            Dim lNextNumber As Long
                            lNextNumber = objTrack.NextNumber(cControl.ControlTypes.eBillNumbers, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                            ' Zero or less means the master terminal gave no number.
                            If lNextNumber > 0 Then
                                If m_ObjBaseForm IsNot Nothing Then
                                    m_ObjBaseForm.SafeShowWaitCursor(True)
                                End If
                                Dim TrackResult As cTracking.cGetTrackResult
                                ' Same reopening as on the table-plan path, but keyed by the
                                ' transaction's own track type and offset instead of a table
                                ' number.
                                TrackResult = objTrack.GetTrack(objJournal, True, objTrackType, objOffset, True, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, _
                                                            m_objStatusBarBottom, CInt(lNextNumber), _
                                                            m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, _
                                                             Nothing, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, "BillNumber_Function", Me.GetCurrentSession, gblOptions.szAppPath)
                                objTrans = TrackResult.m_objTrans
                                If objTrans IsNot Nothing Then
                                    If objFFAddBill.GetFlag(FunctionFlags.cAddBill.Flags.enterTrackName) Then
                                        Call EnterTrackName(objJournal, String.Empty, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                                    End If
                                    objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, , objRearForm)
                                End If
                                If m_ObjBaseForm IsNot Nothing Then
                                    m_ObjBaseForm.SafeShowWaitCursor(False)
                                End If
                            Else
                                NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                NewKeyReturn.szText = cUsrTxt.Txt("Cannot Get Next Bill Number From Master Terminal")
                            End If
                        Else
                            NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            NewKeyReturn.szText = objStoreTrackRes.m_szError
                        End If
                        objTrack.Disconnect()
                    End If
                Else
                    ' With no bill number yet (zero or less) there is no confirmation. A number is
                    ' drawn straight away and written into objTrans.BillNo before StoreTrack is
                    ' called.
                    Dim lNextNumber As Long
                    Dim objTrackType As cTransaction.eTrackType
                    Dim objOffset As Long
                    objTrackType = objTrans.TrackType
                    objOffset = objTrans.Offset
                    lNextNumber = objTrack.NextNumber(cControl.ControlTypes.eBillNumbers, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                    objTrans.BillNo = lNextNumber
                    Dim objStoreTrackRes As cTracking.cStoreTrackResult
                    objStoreTrackRes = Me.StoreTrack(objTrack, objJournal, objTrans, -1, False, False, True, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False, m_objBillLodege, gblOptions.cThisECR, m_objPosError, "BillNumber_Function", bUnattended, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, Me.GetCurrentSession)
                    If objStoreTrackRes.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                        ' Here the wait cursor is shown before the second NextNumber call, so it
                        ' covers that request and is hidden again on both outcomes below.
                        If m_ObjBaseForm IsNot Nothing Then
                            m_ObjBaseForm.SafeShowWaitCursor(True)
                        End If
                        ' Zero or less means the master terminal gave no number, as on the
                        ' table-plan path.
                        lNextNumber = objTrack.NextNumber(cControl.ControlTypes.eBillNumbers, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                        ' NextNumber has been called a second time, and GetTrack receives this
                        ' second result, not the value written into BillNo above.
                        If lNextNumber > 0 Then
                            Dim TrackResult As cTracking.cGetTrackResult
                            TrackResult = objTrack.GetTrack(objJournal, True, objTrackType, objOffset, True, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, _
                                                             m_objStatusBarBottom, CInt(lNextNumber), _
                                                             m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, _
                                                              Nothing, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, String.Empty, objRearDisplay, objCCTVDevice, objSalesBroadcast, "BillNumber_Function", Me.GetCurrentSession, gblOptions.szAppPath)
                            objTrans = TrackResult.m_objTrans
                            If objTrans IsNot Nothing Then
                                If objFFAddBill.GetFlag(FunctionFlags.cAddBill.Flags.enterTrackName) Then
                                    Call EnterTrackName(objJournal, String.Empty, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)
                                End If
                                objTrans.FillJournal(objJournal, True, gblOptions.cThisECR, False, , objRearForm)
                            End If
                        Else
                            ' Only this branch of the method clears bResetFunctionBarPage on its
                            ' errors; the table-plan and already-numbered branches leave it as
                            ' created.
                            NewKeyReturn.bResetFunctionBarPage = False
                            NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            NewKeyReturn.szText = cUsrTxt.Txt("Cannot Get Next Bill Number From Master Terminal")
                        End If
                        If m_ObjBaseForm IsNot Nothing Then
                            m_ObjBaseForm.SafeShowWaitCursor(False)
                        End If
                    Else
                        NewKeyReturn.bResetFunctionBarPage = False
                        NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        NewKeyReturn.szText = objStoreTrackRes.m_szError
                    End If
                    objTrack.Disconnect()
                End If
            Else
                ' Without table-plan mode and without a transaction there is nothing to number.
                NewKeyReturn.bResetFunctionBarPage = False
                NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                NewKeyReturn.szText = cUsrTxt.NoTransaction
            End If
        End If
        Return NewKeyReturn
    End Function

    ''' <summary>
    ''' Prints a bill on the printer chosen by the function record's printer selector, for either
    ''' the selected table (table-plan mode) or objTrans. In exit mode it then logs the clerk out of
    ''' the table with a TableOut logoff. In table-plan mode the table's track is the in-memory
    ''' objTrans when its GUID matches; otherwise it is fetched from tracking. A fetched track is
    ''' written back or unlocked and then closed once printing is done. A transaction whose PluCount
    ''' is zero is reported as having no items and is not printed.
    ''' </summary>
    Private Function PrintBill_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim NewKeyReturn As KEYRETURN_STRUCT

        NewKeyReturn = New KEYRETURN_STRUCT()
        NewKeyReturn.szJournalText = String.Empty
        NewKeyReturn.szText = String.Empty

        Dim objFFPrintBill As FunctionFlags.cPrintBill
        objFFPrintBill = New FunctionFlags.cPrintBill(objRec)
        ' MoveFromTable is cleared before any check, so it is Nothing even when the printer lookup
        ' fails.
        MoveFromTable = Nothing


        Dim bExitMode As Boolean
        Dim eStubPrintOption As cPrinting.eStubPrintOptions
        ' Stub printing is off unless the standaloneDraft flag is set; then ePrintStub is passed
        ' to PrintBill on both paths.
        eStubPrintOption = cPrinting.eStubPrintOptions.eNone
        If objFFPrintBill.GetFlag(FunctionFlags.cPrintBill.Flags.standaloneDraft) = True Then
            eStubPrintOption = cPrinting.eStubPrintOptions.ePrintStub
        End If
        Dim lPrinter As Long = 0
        If objFFPrintBill IsNot Nothing Then
            ' ExitMode decides whether the clerk is logged out of the table after printing.
            ' m_lPrinter is the flag's printer selector and is resolved to a printer number next.
            bExitMode = objFFPrintBill.GetFlag(FunctionFlags.cPrintBill.Flags.ExitMode)
            lPrinter = objFFPrintBill.m_lPrinter
        End If
        Dim GetPrinterResult As cGetPrinterFromFlagResult
        ' When the selector cannot be resolved, nothing else runs and the lookup's own error text
        ' is returned.
        GetPrinterResult = Me.GetPrinterFromFlag(CInt(lPrinter))
        If GetPrinterResult.m_bError = False Then

            If TablePlanMode = True Then
                Dim SelectedTable As TablePlanDetRec
                SelectedTable = m_objTablePlan.SelectedTable
                Dim objTransaction As cTransaction = Nothing
                Dim bCurrentTrans As Boolean = False
                If SelectedTable IsNot Nothing Then
                    ' A table number of zero or less counts as no selection and gives the same
                    ' message as a Nothing table.
                    If SelectedTable.m_lTableNo > 0 Then
                        Dim strTableRec As String = String.Empty
                        Dim tablerecinfo As cTablePlanStatusInfo = Nothing


                        ' A Nothing result from GetTableSelection is reported as the table not
                        ' being open.
                        tablerecinfo = GetTableSelection(SelectedTable)

                        If tablerecinfo IsNot Nothing Then

                            Dim objCL As cTracking
                            objCL = New cTracking
                            If objTrans IsNot Nothing Then
                                ' The table's FileName is compared with the current transaction's
                                ' GUID. On a match the in-memory transaction is printed, and
                                ' bCurrentTrans keeps it from being closed below.
                                If objTrans.TransactionGUID = tablerecinfo.FileName Then
                                    objTransaction = objTrans
                                    bCurrentTrans = True
                                End If
                            End If
                            If objTransaction Is Nothing Then
                                Dim objGetTrackResult As cTCPClient2.cGetTrackForBillPrintResult
                                ' Otherwise the track is fetched by FileName for bill printing,
                                ' with the table's m_bIsLocal flag passed through.
                                objGetTrackResult = objCL.GetTrackForBillPrint(objCurrentClerk, tablerecinfo.m_bIsLocal, tablerecinfo.FileName, True, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                                If objGetTrackResult.m_bError = False Then
                                    objTransaction = objGetTrackResult.m_objTrans
                                Else
                                    ' A failed fetch sets the title and text here, then reaches
                                    ' the 'Cannot Open Table' branch below. That branch replaces
                                    ' szText but keeps this title.
                                    NewKeyReturn.bResetFunctionBarPage = False
                                    NewKeyReturn.szMsgBoxTitleText = cUsrTxt.Txt("Cannot Open Table #1", SelectedTable.m_lTableNo)
                                    NewKeyReturn.szText = objGetTrackResult.m_szError
                                    NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                End If
                                ' This Disconnect ends the fetch. The same objCL is used again
                                ' below to write back or unlock the track, and is disconnected a
                                ' second time.
                                objCL.Disconnect()
                            End If

                            If objTransaction IsNot Nothing Then

                                Dim bTransactionAdjusted As Boolean = False

                                ' A PluCount of zero means there is nothing to print. The error
                                ' branch also clears bExitMode, so the clerk is not logged out of
                                ' the table.
                                If objTransaction.PluCount(False, True) <> 0 Then

                                    Dim objPrint As cPrinting.cPrintResult
                                    ' On this path only TransactionAdjusted is read from the print
                                    ' result. Printed is not checked, unlike on the non-table
                                    ' path.
                                    objPrint = cPrinting.PrintBill(objJournal, objTransaction, 1, False, objCurrentClerk, False, eStubPrintOption, True, CInt(GetPrinterResult.m_lPrinterNo), objKeyEventArgs.SecurityClerkOverride, objRearForm, False, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, False)
                                    If m_objResInterface IsNot Nothing Then
                                        ' The reservation status moves to ResBillPrinted only for
                                        ' table tracks, and only when a reservation interface
                                        ' other than NoInterface is present. ResStatus is copied
                                        ' from the reply only when the interface reports no error.
                                        If m_objResInterface.InterfaceType <> cInterfaces.cTableResInterface.enumReservationInterface.NoInterface Then
                                            If objTransaction.TrackType = cTransaction.eTrackType.eTable Then

                                                Dim objUpdateStatusResult As cResTableInterface.cUpdateStatusResult
                                                objUpdateStatusResult = m_objResInterface.UpdateStatus(objTransaction, objCurrentClerk, cTransaction.eNumResStatus.ResBillPrinted, True)
                                                If objUpdateStatusResult.m_eErrorState = cResTableInterface.eNumErrorState.eNoError Then
                                                    objTransaction.ResStatus = objUpdateStatusResult.m_eResState
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' TransactionAdjusted decides below whether the track is
                                    ' written back or only has its locks reset.
                                    bTransactionAdjusted = objPrint.TransactionAdjusted
                                Else
                                    NewKeyReturn.bResetFunctionBarPage = False
                                    NewKeyReturn.szText = cUsrTxt.Txt("No Items For Bill Print")
                                    NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    bExitMode = False
                                End If

                                Dim bCloseTransaction As Boolean
                                ' A fetched track is closed after use; the current transaction,
                                ' matched by GUID above, is left open.
                                bCloseTransaction = Not bCurrentTrans
                                If bTransactionAdjusted = True Then
                                    ' Adjusted tracks are written back with UpdateTrackInfo, which
                                    ' closes them only when they were fetched, and the write is
                                    ' logged as a TrackUpdate.
                                    objCL.UpdateTrackInfo(objJournal, objTransaction, objCurrentClerk, True, bCloseTransaction, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath, "cEposEngine.PrintBill_Function", cLog.eLogType.TrackUpdate)
                                Else 'this is to clear the locks in the table plan on the MT
                                    If bCloseTransaction Then
                                        objCL.ResetTrackLocksForTrack(False, gblOptions.cThisECR.EcrNo, objTransaction.TransactionGUID, objCurrentClerk, False, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                                    End If
                                End If




                                objCL.Disconnect()

                                ' The exit event and the TableOut logoff both act on the caller's
                                ' objTrans, not on objTransaction, which may be a fetched track.
                                If bExitMode = True Then
                                    Call DoExitModeEvent(objTrans)
                                    Call LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.TableOut, False, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "PrintBill_Function", objThisEcr, False)
                                End If
                            Else
                                NewKeyReturn.bResetFunctionBarPage = False
                                NewKeyReturn.szText = cUsrTxt.Txt("Cannot Open Table") & " " & SelectedTable.m_lTableNo
                                NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                            End If

                        Else
                            NewKeyReturn.bResetFunctionBarPage = False
                            NewKeyReturn.szText = cUsrTxt.Txt("Table") & " " & SelectedTable.m_lTableNo & " " & cUsrTxt.Txt("Not Open")
                            NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                    Else
                        NewKeyReturn.bResetFunctionBarPage = False
                        NewKeyReturn.szText = cUsrTxt.Txt("No Table Selected")
                        NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                Else
                    NewKeyReturn.bResetFunctionBarPage = False
                    NewKeyReturn.szText = cUsrTxt.Txt("No Table Selected")
                    NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            Else
                ' Outside table-plan mode the bill is printed straight from objTrans, with no
                ' fetching, unlocking or reservation update.
                If objTrans IsNot Nothing Then
                    If objTrans.PluCount(False, True) <> 0 Then
                        Dim objPrint As cPrinting.cPrintResult
                        objPrint = cPrinting.PrintBill(objJournal, objTrans, 1, False, objCurrentClerk, False, eStubPrintOption, False, CInt(GetPrinterResult.m_lPrinterNo), objKeyEventArgs.SecurityClerkOverride, objRearForm, False, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, InterNetOK, objRearDisplay, objCCTVDevice, objSalesBroadcast, True, False)
                        ' Only a successful print leads to the TableOut logoff in exit mode, and
                        ' no exit-mode event is raised on this path. A failed print returns the
                        ' printer's error message.
                        If objPrint.Printed = True Then
                            If bExitMode = True Then
                                Call LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.TableOut, False, False, True, False, True, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "PrintBill_Function2", objThisEcr, False)
                            End If
                        Else
                            NewKeyReturn.szText = objPrint.ErrorMessage
                            NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If

                    Else
                        ' Unlike the table-plan path, this no-items error leaves
                        ' bResetFunctionBarPage as created.
                        NewKeyReturn.szText = cUsrTxt.Txt("No Items For Bill Print")
                        NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                Else
                    NewKeyReturn.bResetFunctionBarPage = False
                    NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    NewKeyReturn.szText = cUsrTxt.NoTransaction
                End If
            End If
        Else
            ' The printer lookup failure stops the whole function before either mode is
            ' considered.
            NewKeyReturn.bResetFunctionBarPage = False
            NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            NewKeyReturn.szText = GetPrinterResult.m_szError
        End If

        Return NewKeyReturn
    End Function

    ''' <summary>
    ''' Places, edits or removes a hold reservation on the selected table, then re-selects the table
    ''' when the reservation store reports a change. It acts only in table-plan mode with a selected
    ''' table numbered above zero. In every other case it returns the new struct untouched, with no
    ''' error text.
    ''' </summary>
    Private Function HoldTable_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim NewKeyReturn As KEYRETURN_STRUCT

        NewKeyReturn = New KEYRETURN_STRUCT()
        NewKeyReturn.szJournalText = String.Empty
        NewKeyReturn.szText = String.Empty

        If TablePlanMode = True Then
            Dim SelectedTable As TablePlanDetRec
            SelectedTable = m_objTablePlan.SelectedTable
            If SelectedTable IsNot Nothing Then
                If SelectedTable.m_lTableNo > 0 Then
                    Dim objTrack As cTracking
                    objTrack = New cTracking
                    Dim objTrackMaterResult As cTracking.cTrackMasterResult
                    ' Only reservations in ReservationHold status for this table are requested.
                    objTrackMaterResult = objTrack.GetReservations(SelectedTable.m_lTableNo, cReservationRec.eStatus.ReservationHold, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                    Dim ReservationRecord As New cReservationRec
                    Dim bAddReservation As Boolean = False
                    Dim bEditReservation As Boolean = False
                    Dim bRemoveReservation As Boolean = False
                    Dim bDbUpdated As Boolean = False

                    If objTrackMaterResult.Result = cTracking.eTrackMasterResponse.eSucess Then
                        ' ReservationRecord starts as a new hold for this table. It is replaced by
                        ' the stored hold when one comes back.
                        ReservationRecord.m_TableNo = SelectedTable.m_lTableNo
                        ReservationRecord.m_Status = cReservationRec.eStatus.ReservationHold
                        If objTrackMaterResult.CollectionResult IsNot Nothing Then
                            If objTrackMaterResult.CollectionResult.Count > 0 Then
                                ' The item at index 1 of the result is used as the existing hold;
                                ' no other returned item is read.
                                ReservationRecord = objTrackMaterResult.CollectionResult(1)
                                Dim eSelected As frmPopupBase.eButtonSelected
                                eSelected = SafeShowMsgBox(cUsrTxt.Txt("Hold Table"), cUsrTxt.Txt("Table Already On Hold For Customer") & vbCrLf & ReservationRecord.m_szCustomerName, 30, cUsrTxt.Txt("Edit"), cUsrTxt.Txt("Remove Hold"), cUsrTxt.Txt("Cancel"), String.Empty, frmPopupBase.eButtonSelected.eButton3)
                                ' Button 2 (Remove Hold) sets bRemoveReservation. Button 3
                                ' (Cancel, the default) sets bEditReservation, which only marks
                                ' the result as an error so no update follows. Button 1 (Edit)
                                ' sets neither, so it falls through to the reserve dialog holding
                                ' the stored record.
                                Select Case eSelected
                                    Case frmPopupBase.eButtonSelected.eButton2
                                        bRemoveReservation = True
                                    Case frmPopupBase.eButtonSelected.eButton3
                                        bEditReservation = True
                                End Select
                                If eSelected = frmPopupBase.eButtonSelected.eButton2 Then
                                    bRemoveReservation = True
                                End If
                            End If
                        End If
                        ' The ResultError code set here has empty szText, and it is what stops
                        ' every update below.
                        If bEditReservation Then
                            NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                        If NewKeyReturn.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                            If bRemoveReservation Then
                                ' Remove Hold deletes the stored hold directly, with no dialog.
                                bDbUpdated = objTrack.UpdateReservations(ReservationRecord, True, SelectedTable, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                            Else
                                Dim frmReserve As frmReserveTable
                                ' The dialog opens on ReservationRecord. That is either the new
                                ' hold carrying the table number and hold status, or the stored
                                ' hold when Edit was chosen.
                                frmReserve = New frmReserveTable(ReservationRecord)
                                ' The dialog's auto-close timeout comes from the global
                                ' DialogTimeoutSeconds option.
                                frmReserve.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                frmReserve.ShowDialog(m_ObjBaseForm)
                                ' Only an OK result takes the record from the dialog; any other
                                ' result leaves bAddReservation False and clears
                                ' bResetFunctionBarPage.
                                If frmReserve.DialogResult = DialogResult.OK Then
                                    ReservationRecord = frmReserve.ReservationRecord
                                    bAddReservation = True
                                Else
                                    NewKeyReturn.bResetFunctionBarPage = False
                                End If
                                frmReserve.Dispose()
                                frmReserve = Nothing
                                If bAddReservation = True Then
                                    ' New holds and edits are both written through
                                    ' UpdateReservations with False as the second argument, and
                                    ' its Boolean result decides the refresh below.
                                    bDbUpdated = objTrack.UpdateReservations(ReservationRecord, False, SelectedTable, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                                End If
                            End If
                        End If
                        If bDbUpdated Then
                            ' The table is re-selected only when the store reports a change, so a
                            ' cancelled or failed update leaves the plan view as it was.
                            Call OnTablePlanTableSelected(SelectedTable, objCurrentClerk, objTrans, bUnattended)
                        End If
                    Else
                        ' A failed reservation query ends the call here with nothing changed.
                        NewKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                        NewKeyReturn.szText = cUsrTxt.Txt("Cannot Connect To Master Terminal")
                    End If
                    ' Disconnect runs on success and failure alike once the reservation query has
                    ' been made.
                    objTrack.Disconnect()
                End If
            End If
        End If
        Return NewKeyReturn
    End Function

#End Region

End Class
