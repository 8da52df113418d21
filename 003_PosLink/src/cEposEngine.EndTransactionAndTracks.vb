' Closes fiscal documents, ends and stores tracks, moves a clerk's open track to another clerk,
' and feeds item changes to external interfaces. StoreTrack is the main path: for a transaction it
' first runs any card pre-auth (attended only), then sends item changes through
' HandleKitchenBrains, then posts long-term-order fiscal items through m_objFiscalEngine, then
' delegates to cTracking.StoreTrack, and finally hands the written sales to m_objDrinksExchange
' through ProcessWriteSalesResult. MoveClerkTrackToClerk_Function chains StoreTrack, GetTrack,
' CopyFromTrack and RemoveTrack in a fixed order while temporarily switching the ByRef current
' clerk. Dialogs are shown modally over m_ObjBaseForm.
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports CustomControl
Imports EposDatabase.cEFTDevices
Imports EOSCommunications
Imports Newtonsoft.Json
Imports System.Threading
Imports System.ServiceProcess

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Variables"

#End Region

#Region "Fiscal Transactions"

    ''' <summary>
    ''' Does nothing unless a fiscal engine is configured. Each AddFiscalItems result with a
    ''' non-empty UserMessage is shown in a 30-second popup, but only when attended.
    ''' </summary>
    Private Sub EndFiscalTransaction(szAppPath As String, ByRef objTransaction As cTransaction, objThisEcr As cECRRec, bUnattended As Boolean)
        If Not m_objFiscalEngine Is Nothing Then
            cLog.Log(szAppPath, cLog.eLogType.RetailForce, "In EndFiscalTransaction")
            Dim objFiscalRet As cProcessFiscalItemsResult
            ' The lookup starts from Receipt and may return another type for this transaction;
            ' only a Receipt result gets the fiscal-order checks below.
            Dim eDocType As cRetailForceRequests.eDocumentType = cFiscalEngine.GetDocumentType(cRetailForceRequests.eDocumentType.Receipt, objTransaction)
            If eDocType = cRetailForceRequests.eDocumentType.Receipt Then
                ' No uncorrected eFiscalOrderCreated line means no fiscal order has been opened
                ' yet for this transaction.
                If objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.eFiscalOrderCreated).Count = 0 Then
                    ' Processed fiscal-order PLUs with no order line yet are first posted as a
                    ' LongTermOrder (last flag False), before the closing call below.
                    If objTransaction.GetFiscalOrders.m_arrPlusProcessed.Count > 0 Then
                        objFiscalRet = Me.AddFiscalItems(objThisEcr, objTransaction, bUnattended, cRetailForceRequests.eDocumentType.LongTermOrder, False)
                        If bUnattended = False AndAlso objFiscalRet.UserMessage.Length > 0 Then
                            Me.SafeShowMsgBox("RetailForce", objFiscalRet.UserMessage, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End If
                    End If
                Else
                    ' A fiscal order already exists, so the closing document is sent as a
                    ' LongTermOrder rather than a Receipt.
                    eDocType = cRetailForceRequests.eDocumentType.LongTermOrder
                End If
            End If
            ' Closing call with the last flag True, using whichever document type was chosen
            ' above; it runs on every path once the engine exists.
            objFiscalRet = Me.AddFiscalItems(objThisEcr, objTransaction, bUnattended, eDocType, True)
            If bUnattended = False AndAlso objFiscalRet.UserMessage.Length > 0 Then
                Me.SafeShowMsgBox("RetailForce", objFiscalRet.UserMessage, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
            cLog.Log(szAppPath, cLog.eLogType.RetailForce, "Out EndFiscalTransaction")
        End If
    End Sub

#End Region

#Region "EndTransaction(s)"

    ''' <summary>
    ''' Pure pass-through to cTransaction.EndTransaction with every argument in the same order; the
    ''' ByRef transaction is not reassigned here.
    ''' </summary>
    Private Function EndTransaction(ByRef objTransaction As cTransaction, objJournal As CustomControl.CustomJournal, szCurrSymbol As String, objClerk As cClerkRec, objThisEcr As cECRRec, ByRef objRearForm As CustomControl.frmRearScreen, dtBusDate As Date,
                                    objRearDisplay As cRearDisplay, objSalesBroadcast As cSalesBroadcast, objCCTV As cCCTVDevice, bSendTransToStockNet As Boolean, szAppPath As String, bDefaultCoversTo1IfNotSpecified As Boolean, bSplitTrans As Boolean,
                                    lCurrentTransNo As Long, bSendTransactions As Boolean, lClerkManagerOverride As Long, bUnattended As Boolean, bRemoveCoversOnZeroValTrans As Boolean, bSalesByTransaction As Boolean,
                                    iSessionNo As Integer, eFromSource As EposDatabase.cTransItem.eAddSource) As cTransaction.cEndTransactionResult
        Return objTransaction.EndTransaction(objJournal, szCurrSymbol, objClerk, objThisEcr, objRearForm, dtBusDate, objRearDisplay, objSalesBroadcast, objCCTV, bSendTransToStockNet, szAppPath, bDefaultCoversTo1IfNotSpecified, bSplitTrans, lCurrentTransNo, bSendTransactions, lClerkManagerOverride, bUnattended,
                                             bRemoveCoversOnZeroValTrans, bSalesByTransaction, iSessionNo, eFromSource)
    End Function

#End Region

#Region "Track"


    ''' <summary>
    ''' Store Or Release Track
    ''' </summary>
    ''' <returns>Store Result</returns>
    ''' <remarks></remarks>
    Private Function StoreTrack(objTrack As cTracking, ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, Optional lClerkToRelease As Long = -1,
                                Optional bSendToKPsIfTable As Boolean = False, Optional bSendToKPsIfTab As Boolean = False, Optional bAddTrackStoreMarker As Boolean = False, Optional bBillRelease As Boolean = False, Optional bHoldClerkToTable As Boolean = False, Optional bAddShutDownMessage As Boolean = False,
                                Optional bShowCantConnectError As Boolean = False, Optional bResetTrackNumber As Boolean = False, Optional bSetEFTLock As Boolean = False, Optional objResInterface As cResTableInterface = Nothing, Optional ByRef objBaseForm As Form = Nothing,
                                Optional bPrintKPItemsToLocalReceipt As Boolean = False, Optional ByRef objCurrentClerk As cClerkRec = Nothing, Optional ByRef objRearForm As CustomControl.frmRearScreen = Nothing, Optional bReleaseClerkLockOnLogoffForTables As Boolean = False, Optional bReleaseClerkLockOnLogoffForTabs As Boolean = False,
                                Optional objBillLodge As cBillLodgeProcess = Nothing, Optional objThisEcr As cECRRec = Nothing, Optional ByRef objPosError As cPosError = Nothing, Optional szFromFunction As String = "", Optional bUnattended As Boolean = False, Optional objPepperNotifications As cTabNotifications = Nothing, Optional szAppPath As String = "",
                                Optional ByRef objRearDisplay As cRearDisplay = Nothing, Optional ByRef objCCTVDevice As cCCTVDevice = Nothing, Optional ByRef objSalesBroadcast As cSalesBroadcast = Nothing, Optional iSessionNo As Integer = 0) As cTracking.cStoreTrackResult
        ' Set on both branches below; the missing-tracking branch builds an error result instead
        ' of returning Nothing.
        Dim objRet As cTracking.cStoreTrackResult = Nothing
        If Not objTrack Is Nothing Then
            If Not objTrans Is Nothing Then
                cLog.Log(szAppPath, cLog.eLogType.Trace, "In EposEngine StoreTrack For " & objTrans.TrackDescription & " Val: " & objTrans.TotalToPay)
            End If

            ' Pre-auth opens a chip-and-PIN dialog, so it is skipped when unattended. It runs
            ' before the item and fiscal sends so a new card detail line is already on the
            ' transaction.
            If bUnattended = False AndAlso Not objTrans Is Nothing Then
                HandlePreAuth(objTrans, objJournal, objCurrentClerk)
            End If

            'Send KP Changes
            If Not objTrans Is Nothing Then Me.HandleKitchenBrains(objTrans, objCurrentClerk, False, "")
            ' Only transactions whose document type resolves to LongTermOrder post fiscal items
            ' here, with the last flag False, so the order is fiscalised before the track is
            ' stored.
            If Not Me.m_objFiscalEngine Is Nothing AndAlso Not objTrans Is Nothing Then
                If cFiscalEngine.GetDocumentType(cRetailForceRequests.eDocumentType.LongTermOrder, objTrans) = cRetailForceRequests.eDocumentType.LongTermOrder Then
                    Dim objFiscalRet As cProcessFiscalItemsResult = Me.AddFiscalItems(objThisEcr, objTrans, bUnattended, cRetailForceRequests.eDocumentType.LongTermOrder, False)
                    If bUnattended = False AndAlso objFiscalRet.UserMessage.Length > 0 Then
                        Me.SafeShowMsgBox("RetailForce", objFiscalRet.UserMessage, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If
            End If

            ' The actual store, release and KP work happens in cTracking.StoreTrack; every
            ' argument is forwarded unchanged.
            objRet = objTrack.StoreTrack(objJournal, objTrans, lClerkToRelease, bSendToKPsIfTable, bSendToKPsIfTab, bAddTrackStoreMarker, bBillRelease, bHoldClerkToTable, bAddShutDownMessage,
                                         bShowCantConnectError, bResetTrackNumber, bSetEFTLock, objResInterface, objBaseForm, bPrintKPItemsToLocalReceipt, objCurrentClerk, objRearForm, bReleaseClerkLockOnLogoffForTables,
                                         bReleaseClerkLockOnLogoffForTabs, objBillLodge, objThisEcr, objPosError, szFromFunction, bUnattended, objPepperNotifications, szAppPath,
                                         objRearDisplay, objCCTVDevice, objSalesBroadcast, iSessionNo)

            ' Processed PLUs from the sales write go on to m_objDrinksExchange; the called method
            ' ignores a Nothing or empty list.
            Me.ProcessWriteSalesResult(objRet.m_objWriteSalesRes)
            If Not objTrans Is Nothing Then
                cLog.Log(szAppPath, cLog.eLogType.Trace, "Out EposEngine StoreTrack For " & objTrans.TrackDescription & " Val: " & objTrans.TotalToPay)
            Else
                cLog.Log(szAppPath, cLog.eLogType.Trace, "Out EposEngine StoreTrack No Transaction")
            End If
        Else
            ' Without a tracking object the result carries eError and "No Tracking", so callers
            ' can always read m_eStatus and m_szError.
            objRet = New cTracking.cStoreTrackResult
            objRet.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eError
            objRet.m_szError = "No Tracking"
            cLog.Log(szAppPath, cLog.eLogType.Trace, "Out EposEngine StoreTrack Error No Tracking !")
        End If

        Return objRet
    End Function

#End Region

#Region "User Function Processes"

#Region "Clerk & Track Functions"

    ''' <summary>
    ''' MoveClerkTrackToClerk = 31
    ''' </summary>
    ''' <param name="objRec">The map record</param>
    ''' <param name="objKeyEventArgs">The Key event args with any cascade menu info</param>
    ''' <returns>Return Struct holding return string and success state</returns>
    ''' <remarks></remarks>
    Private Function MoveClerkTrackToClerk_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, objRec As cFunctionsRec,
                                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objCurrentClerk As cClerkRec,
                                                    ByRef objPosError As cPosError, objThisEcr As cECRRec, bUnattended As Boolean,
                                                    ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        ' Texts start empty so success returns blank strings; every failure path sets ResultError.
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty
        If Not objTrans Is Nothing Then
            ' PluCount(False, True) must be non-zero, so a track with no counted items cannot be
            ' moved.
            If objTrans.PluCount(False, True) <> 0 Then
                If objTrans.TrackType = cTransaction.eTrackType.eClerkTrack Then
                    ' Clone of the starting clerk. objCurrentClerk is ByRef and is switched to the
                    ' target clerk during the move, so this copy restores it on success and on
                    ' every later failure.
                    Dim objFromClerk As cClerkRec = objCurrentClerk.Clone
                    Dim objClerkEntry As New frmClerkEntry
                    Dim objToClerk As cClerkRec = Nothing
                    Dim objToTrans As cTransaction = Nothing
                    ' One cTracking instance is used for every store, get and remove below and is
                    ' disconnected at the end whatever the outcome.
                    Dim objTracking As cTracking = New cTracking
                    ' Keeps the source track, because objTrans is ByRef and is replaced by the
                    ' reloaded track on success.
                    Dim objFromTrack As cTransaction = objTrans

                    objClerkEntry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objClerkEntry.ShowDialog(Me.m_ObjBaseForm)
                    ' The result is read before Dispose, and ClerkEntered is only taken for OK; a
                    ' timeout or cancel leaves objToClerk as Nothing.
                    Dim dlgRes As DialogResult = objClerkEntry.DialogResult
                    If dlgRes = Windows.Forms.DialogResult.OK Then
                        objToClerk = objClerkEntry.ClerkEntered
                    End If
                    objClerkEntry.Dispose()
                    objClerkEntry = Nothing

                    If dlgRes = Windows.Forms.DialogResult.OK Then
                        If Not objToClerk Is Nothing Then
                            ' Stores the source track first, releasing it from the source clerk
                            ' (ClerkID as lClerkToRelease) with bShowCantConnectError True.
                            ' Nothing is copied unless this store returns eOK.
                            Dim objStoreTrack As cTracking.cStoreTrackResult = Me.StoreTrack(objTracking, objJournal, objFromTrack, objFromClerk.ClerkID, False, False, False, False, False, False,
                                                                                             True, False, False, Nothing, Me.m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False,
                                                                                             Me.m_objBillLodege, mainModule.gblOptions.cThisECR, Me.m_objPosError, "MoveClerkTrackToClerk_Function", bUnattended, Me.m_objTabNotifications, mainModule.gblOptions.szAppPath,
                                                                                             objRearDisplay, objCCTVDevice, objSalesBroadcast, Me.GetCurrentSession)
                            Select Case objStoreTrack.m_eStatus

                                Case cTracking.cStoreTrackResult.eStoreTrackStatus.eOK
                                    ' The current clerk becomes the target before GetTrack, so the
                                    ' target's clerk track is fetched and held as that clerk.
                                    objCurrentClerk = objToClerk.Clone
                                    ' Fetches the clerk track whose offset is the target ClerkID,
                                    ' using the target's training and engineer flags.
                                    Dim objGetTrack As cTracking.cGetTrackResult = objTracking.GetTrack(objJournal, False, cTransaction.eTrackType.eClerkTrack, objToClerk.ClerkID, True, False, objToClerk.TrainingClerk,
                                                                                                        Me.m_objStatusBarTop, Me.m_objStatusBarBottom, -1, Me.m_ObjBaseForm, String.Empty, String.Empty, True, False, objToClerk.EngineerClerk,
                                                                                                        Nothing, objRearForm, Me.m_objBillLodege, Me.CurrentMode, objCurrentClerk, objTrans,
                                                                                                        mainModule.gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast,
                                                                                                        "MoveClerkTrackToClerk_Function", Me.GetCurrentSession, mainModule.gblOptions.szAppPath)
                                    objToTrans = objGetTrack.m_objTrans
                                    If Not objToTrans Is Nothing Then
                                        ' Copies the source items into the target transaction in
                                        ' memory before the source is removed, so a failed removal
                                        ' leaves the source track intact.
                                        objToTrans.CopyFromTrack(objJournal, Me.CurrencySymbol, objFromTrack, objToClerk, mainModule.gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, objRearForm)
                                        ' Removes the source track, passing the source clerk. The
                                        ' target is stored only if this removal returns eOK.
                                        objStoreTrack = RemoveTrack(objTracking, objFromTrack, True, Me.m_ObjBaseForm, -1L, objFromClerk, False, 0L, False, objJournal, Me.m_objBillLodege, Me.m_objPosError, mainModule.gblOptions.cThisECR, Me.m_objTabNotifications, mainModule.gblOptions.szAppPath, bUnattended, Me.GetCurrentSession)
                                        If objStoreTrack.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                            ' Stores the target track and releases it from the
                                            ' target clerk, as the first store did for the source.
                                            objStoreTrack = Me.StoreTrack(objTracking, objJournal, objToTrans, objToClerk.ClerkID, False, False, False, False, False, False,
                                                                          True, False, False, Nothing, Me.m_ObjBaseForm, False, objCurrentClerk, objRearForm, False, False,
                                                                          Me.m_objBillLodege, mainModule.gblOptions.cThisECR, Me.m_objPosError, "MoveClerkTrackToClerk_Function", bUnattended, Me.m_objTabNotifications, mainModule.gblOptions.szAppPath,
                                                                          objRearDisplay, objCCTVDevice, objSalesBroadcast, Me.GetCurrentSession)

                                            If objStoreTrack.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                                                ' Success: switch back to the source clerk, then
                                                ' reload that clerk's track by its original type and
                                                ' offset so the caller continues on a fresh source
                                                ' track.
                                                objCurrentClerk = objFromClerk.Clone
                                                objGetTrack = objTracking.GetTrack(objJournal, True, objFromTrack.TrackType, objFromTrack.Offset, True, False, objFromClerk.TrainingClerk,
                                                                                   Me.m_objStatusBarTop, Me.m_objStatusBarBottom, -1, Me.m_ObjBaseForm, String.Empty, String.Empty, True, False, objFromClerk.EngineerClerk,
                                                                                   Nothing, objRearForm, Me.m_objBillLodege, Me.CurrentMode, objCurrentClerk, objTrans,
                                                                                   mainModule.gblOptions.cThisECR, bUnattended, Nothing, objRearDisplay, objCCTVDevice, objSalesBroadcast,
                                                                                   "MoveClerkTrackToClerk_Function", Me.GetCurrentSession, mainModule.gblOptions.szAppPath)
                                                ' Hands the reloaded track back through the ByRef
                                                ' parameter.
                                                objTrans = objGetTrack.m_objTrans
                                            Else
                                                ' Target store failed after the source was removed.
                                                ' The clerk is restored and the tracking error
                                                ' returned.
                                                objCurrentClerk = objFromClerk.Clone
                                                objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                objRetStruct.szText = objStoreTrack.m_szError
                                            End If
                                        Else
                                            ' Removing the source failed. The clerk is restored
                                            ' and the tracking error returned.
                                            objCurrentClerk = objFromClerk.Clone
                                            objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objRetStruct.szText = objStoreTrack.m_szError
                                        End If
                                    Else
                                        ' GetTrack returned no transaction for the target; the
                                        ' clerk is restored but no error text is set.
                                        objCurrentClerk = objFromClerk.Clone
                                        objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    End If

                                ' The first store failed before the clerk was switched, so only
                                ' the error text is returned.
                                Case Else
                                    objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objRetStruct.szText = objStoreTrack.m_szError
                            End Select
                        Else
                            ' OK was pressed but no clerk was entered.
                            objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                    Else
                        ' Dialog cancelled or timed out.
                        objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If
                    ' Reached on every path after the tracking object was created, including all
                    ' failures.
                    objTracking.Disconnect()
                    objTracking = Nothing
                Else
                    ' Validation failures keep the function bar page by setting
                    ' bResetFunctionBarPage False.
                    objRetStruct.bResetFunctionBarPage = False
                    objRetStruct.szText = cUsrTxt.Txt("Track Must Be A Clerk")
                    objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            Else
                objRetStruct.bResetFunctionBarPage = False
                objRetStruct.szText = cUsrTxt.Txt("No Items In Transaction")
                objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        Else
            objRetStruct.bResetFunctionBarPage = False
            objRetStruct.szText = cUsrTxt.NoTransaction
            objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        Return objRetStruct
    End Function

    ''' <summary>
    ''' TransferClerkLock = 358
    ''' </summary>
    ''' <param name="objRec">The map record</param>
    ''' <param name="objKeyEventArgs">The Key event args with any cascade menu info</param>
    ''' <returns>Return Struct holding return string and success state</returns>
    ''' <remarks></remarks>
    Private Function TransferClerkLock_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                                ByRef objTrans As cTransaction) As KEYRETURN_STRUCT
        ' The dialog outcome is not inspected; the struct comes back with empty texts and iRetCode
        ' never assigned.
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty
        ' The dialog receives the current transaction directly.
        Dim objTransferClerk As New frmxFerClerkLock(objTrans)
        objTransferClerk.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        objTransferClerk.ShowDialog(Me.m_ObjBaseForm)
        objTransferClerk.Dispose()
        Return objRetStruct
    End Function

#End Region

#Region "Send All Sales"

    ''' <summary>
    ''' SendAllSalesToStockNet = 378
    ''' </summary>
    ''' <param name="objRec">The map record</param>
    ''' <param name="objKeyEventArgs">The Key event args with any cascade menu info</param>
    ''' <returns>Return Struct holding return string and success state</returns>
    ''' <remarks></remarks>
    Private Function SendAllSalesToStockNet_Function(objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        ' Needs a configured location code; otherwise nothing is shown and an error text is
        ' returned.
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty

        If cGlobalOptions.GetOption.LocationCode.Length > 0 Then
            Dim eRes As frmPopupBase.eButtonSelected = SafeShowMsgBox("Select Data", "Select Data Type", 30,
                                                            "Sales", "Journal", "Cancel",
                                                            String.Empty, frmPopupBase.eButtonSelected.eButton3)
            ' eSelType is not initialised, so Cancel (or any unlisted button) leaves it at the
            ' enum's zero value.
            Dim eSelType As frmSelectSalesHistory.eNumSalesType

            Select Case eRes
                Case frmPopupBase.eButtonSelected.eButton1
                    eSelType = frmSelectSalesHistory.eNumSalesType.eSales
                Case frmPopupBase.eButtonSelected.eButton2
                    eSelType = frmSelectSalesHistory.eNumSalesType.eJournal
            End Select

            ' The implicit Boolean test opens the history form only for a non-zero eSelType.
            ' Cancel therefore skips the form.
            If eSelType Then
                ' The form receives the engine's compression setting and the chosen data type, and
                ' is disposed after the modal call.
                Dim objSelHistory As New frmSelectSalesHistory(False, Me.CompressionEnabled, eSelType, False)
                objSelHistory.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                objSelHistory.ShowDialog(Me.m_ObjBaseForm)
                objSelHistory.Dispose()
            End If
        Else
            objRetStruct.bResetFunctionBarPage = False
            objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetStruct.szText = cUsrTxt.Txt("No Location Code Setup")
        End If

        Return objRetStruct
    End Function

#End Region

#End Region

#Region "Functions"

    ''' <summary>
    ''' Sends the transaction's item changes to the Kitchen Brains interface
    ''' </summary>
    ''' <param name="objTrans">The Transaction</param>
    ''' <param name="objCurrentClerk">The Clerk running the process</param>
    ''' <param name="bFinal">True when the transaction is being paid</param>
    ''' <param name="szDefaultClerkDescription">Server name used when there is no clerk</param>
    ''' <remarks></remarks>
    Private Sub HandleKitchenBrains(objTrans As cTransaction, objCurrentClerk As cClerkRec, bFinal As Boolean, szDefaultClerkDescription As String)
        ' Looks up the interface configuration on each call; an empty URL disables sending
        ' entirely.
        Dim objInterface As cInterfaces.cKitchenBrainsInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eKitchenBrains), cInterfaces.cKitchenBrainsInterface)
        If objInterface.URL.Length > 0 Then
            ' All PLU lines are used, including error-corrected ones. Corrected lines are excluded
            ' from totals below but still get their sent quantity stamped.
            Dim arrItems As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.ePlu)
            If arrItems.Count > 0 Then
                Dim eStage As cKitchenBrainsRequests.Stages = cKitchenBrainsRequests.Stages.Order_Taken
                Dim bSend As Boolean = False
                ' The scan stops at the first line flagged NeedKitchenBrainsSend; one changed line
                ' is enough to send the whole order.
                For Each objTransItem As cTransItem In arrItems
                    If objTransItem.NeedKitchenBrainsSend Then
                        bSend = True
                        cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.KitchenBrains, "Changes On Line: " & objTransItem.Quantity & " x " & objTransItem.Offset & "  - " & objTransItem.Description)
                        Exit For
                    End If
                Next
                If bSend Then
                    ' The first send for a transaction creates a new GUID event ID and uses the
                    ' ECR number as device ID. Later sends reuse both and move the stage to
                    ' Order_Modified, e.g. first change gives Order_Taken and a second change
                    ' gives Order_Modified.
                    If objTrans.KitchenBrainEventId.Length = 0 Then
                        objTrans.KitchenBrainEventId = Guid.NewGuid.ToString
                        objTrans.KitchenBrainDeviceId = CStr(mainModule.gblOptions.cThisECR.EcrNo)
                    Else
                        eStage = cKitchenBrainsRequests.Stages.Order_Modified
                    End If
                End If
                ' A final call always sends, with stage Payment, even if no line changed since the
                ' last send.
                If bFinal Then
                    eStage = cKitchenBrainsRequests.Stages.Payment
                    bSend = True
                End If
                If bSend Then
                    cLog.Log(mainModule.gblOptions.szAppPath, cLog.eLogType.KitchenBrains, "Sending For Transaction " & objTrans.TrackDescription)
                    Dim objEvent As New cKitchenBrainsRequests.ProductEventRec
                    ' ServerID is the XML-formatted clerk description. Without a clerk it ends as
                    ' szDefaultClerkDescription, or "Unknown" when that is empty.
                    If Not objCurrentClerk Is Nothing Then
                        objEvent.ServerID = cUtilities.FormatXML(objCurrentClerk.Description)
                    Else
                        objEvent.ServerID = CStr(999)
                        If String.IsNullOrEmpty(szDefaultClerkDescription) Then
                            objEvent.ServerID = "Unknown"
                        Else
                            objEvent.ServerID = szDefaultClerkDescription
                        End If
                    End If
                    objEvent.Currency = Me.BaseCurrency
                    objEvent.DeviceID = objTrans.KitchenBrainDeviceId
                    objEvent.EventID = objTrans.KitchenBrainEventId
                    objEvent.DateAndTime = Now
                    objEvent.PosSystemIdentifier = 1
                    objEvent.ProductEventType = cKitchenBrainsRequests.ProductEventTypes.Sold
                    objEvent.Stage = eStage
                    Dim objProduct As cKitchenBrainsRequests.ProductRec
                    ' Groups uncorrected lines by Offset so each product appears once. Example:
                    ' offset 12 as qty 1 at 3.00 plus qty 2 at 6.00 gives Qty 3, ItemTotal 9.00,
                    ' UnitCost 9.00 / 3 = 3.00.
                    Dim dicProducts As New Dictionary(Of Long, cKitchenBrainsRequests.ProductRec)
                    For Each objTransItem As cTransItem In arrItems
                        Dim iQty As Integer
                        If Not objTransItem.ErrorCorrected Then
                            If dicProducts.ContainsKey(objTransItem.Offset) Then
                                objProduct = dicProducts(objTransItem.Offset)
                            Else
                                objProduct = New cKitchenBrainsRequests.ProductRec
                                objProduct.ID = CStr(objTransItem.Offset)
                                objProduct.Name = cUtilities.FormatXML(objTransItem.Description)
                                dicProducts.Add(objTransItem.Offset, objProduct)
                            End If
                            objProduct.Qty += objTransItem.Quantity
                            objProduct.ItemTotal += objTransItem.TotalValue
                            ' Unit cost is recomputed from the running totals after each merged
                            ' line and rounded to 2 places.
                            objProduct.UnitCost = Math.Round(objProduct.ItemTotal / objProduct.Qty, 2)
                            ' Tax for the line's total uses the global inclusive-pricing,
                            ' seat-area and per-line-rounding flags, the ECR's default seat area
                            ' and the default tax rate. Each line's tax is rounded to 2 places
                            ' before it is added.
                            Dim objTaxRes As cTransItem.cCalcTaxValueResult = objTransItem.CalcTaxForValue(objTransItem.TotalValue, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eTaxInclusivePricing), mainModule.gblOptions.cThisECR.DefaultSeatArea,
                                                                                                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eSeatAreaTaxRates), cGlobalOptions.GetOption.m_iDefaultTaxRate,
                                                                                                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRoundTaxPerLine), 0, cGlobalOptions.GetOption.m_eTaxCalcSystem)
                            objProduct.TaxTotal += Math.Round(objTaxRes.m_dTotalTax, 2)
                        End If
                        ' Every line, corrected or not, records the quantity just sent; corrected
                        ' lines store it negated, e.g. qty 2 becomes -2.
                        iQty = objTransItem.Quantity
                        If objTransItem.ErrorCorrected Then
                            iQty = iQty * -1
                        End If
                        objTransItem.LastSentKitchenBrainQty = iQty
                    Next
                    ' Event totals are summed from the grouped products. SubTotal excludes tax,
                    ' e.g. ItemTotal 9.00 with TaxTotal 1.50 adds 7.50.
                    For Each objProduct In dicProducts.Values
                        objEvent.Products.Add(objProduct)
                        objEvent.Total += objProduct.ItemTotal
                        objEvent.SubTotal += objProduct.ItemTotal - objProduct.TaxTotal
                        objEvent.Tax += objProduct.TaxTotal
                    Next
                    ' Sent to the configured URL with the interface's timeout through
                    ' SendEvent.StartSend.
                    Dim objSendEvent As New cKitchenBrainsRequests.SendEvent(mainModule.gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, True)
                    objSendEvent.StartSend(objEvent)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' If there is a Pre-Auth Request on the track we need to pre-auth before we kick off the processes that are tied to this (KP's, Kitchen Brains, Etc..)
    ''' </summary>
    ''' <param name="objTrans">The Transaction</param>
    ''' <param name="objJournal">The Receipt Journal</param>
    ''' <param name="objCurrentClerk">The Clerk running the process</param>
    ''' <remarks></remarks>
    Private Sub HandlePreAuth(objTrans As cTransaction, objJournal As CustomControl.CustomJournal, objCurrentClerk As cClerkRec)
        ' Only uncorrected pre-auth lines count; with none, nothing happens.
        Dim arrPreAuthPlus As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePreAuth)
        If arrPreAuthPlus.Count > 0 Then
            Dim dblOtherPayments As Decimal = 0
            Dim dblPreAuthIncrement As Decimal = 0
            Dim objCreditCardDets As cCreditCardDetails = Nothing
            Dim eEftSystem As cEFTDevices.eEFTSystem = CType(0, cEFTDevices.eEFTSystem)
            ' Sums the values of all pre-auth lines as other payments. Card details are decoded
            ' from each line, so the last line's details are used. The largest PreAuthIncrement
            ' wins, and its MajorGroup selects the EFT system.
            For Each objTransItem As cTransItem In arrPreAuthPlus
                dblOtherPayments += objTransItem.TotalValue
                objCreditCardDets = New cCreditCardDetails
                objCreditCardDets.DedcodeString(objTransItem.StringData1)
                If objTransItem.PreAuthIncrement > dblPreAuthIncrement Then
                    dblPreAuthIncrement = objTransItem.PreAuthIncrement
                    eEftSystem = CType(objTransItem.MajorGroup, cEFTDevices.eEFTSystem)
                End If
            Next
            ' Needs decoded card details and a positive increment.
            If Not objCreditCardDets Is Nothing AndAlso dblPreAuthIncrement > 0 Then
                'Work out how much we need to Pre-Auth for
                Dim dblPreAuthAmount As Decimal = objTrans.TotalToPay - dblOtherPayments
                If dblPreAuthAmount > 0 Then
                    Dim objDeviceSel As cGetDeviceDetailsResult = GetDeviceDetails(eEftSystem, cEFTDevices.eEftMode.ePreAuth)
                    ' A missing or locked pre-auth device skips the request silently.
                    If Not objDeviceSel.m_objSelectedDevice Is Nothing AndAlso objDeviceSel.m_objSelectedDevice.DeviceLocked = False Then
                        ' The device is asked for the new amount plus the increment plus the
                        ' existing lines; with the figures above and increment 10 that is 30 + 10
                        ' + 20 = 60.
                        Dim dblTotal As Decimal = dblPreAuthAmount + dblPreAuthIncrement + dblOtherPayments
                        Dim objFrmChipAndPInProcess As New frmChipAndPinProcess(gblOptions.szAppPath, dblTotal, False, objTrans, cChipAndPin.enumChipPinMode.ePreAuth, 0, Nothing, objDeviceSel.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing,
                                                                               Me.CurrencySymbol, objCreditCardDets, False, gblOptions.objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
                        ' Unlike the other dialogs here, this one does not use the global dialog
                        ' timeout value.
                        objFrmChipAndPInProcess.AutoCloseTimeOut = 0
                        objFrmChipAndPInProcess.ShowDialog(m_ObjBaseForm)
                        Dim objChipPinRes As cChipPinResult = objFrmChipAndPInProcess.Result

                        ' Only an error-free result carrying a non-empty token is recorded.
                        If Not objChipPinRes Is Nothing AndAlso objChipPinRes.m_eErrorCode = cChipPinResult.eErrorCode.eNOError AndAlso objChipPinRes.Token.Length > 0 Then
                            ' The existing lines are subtracted before recording, so the new card
                            ' line holds 60 - 20 = 40 in the example, together with the increment.
                            objChipPinRes.m_dValue -= dblOtherPayments
                            objTrans.AddCreditCardDetails(objJournal, Me.CurrencySymbolFormatted, objCurrentClerk, objChipPinRes.MaskedCardNo, String.Empty,
                                                                 objChipPinRes.StartDate, objChipPinRes.CardExpiryDate, String.Empty, objChipPinRes.IssueNo, objChipPinRes.Token,
                                                                 objChipPinRes.m_dValue, gblOptions.cThisECR, Nothing, Nothing, 0, Nothing, False, objDeviceSel.m_objSelectedDevice.m_eEftSystem, dblPreAuthIncrement)
                        End If
                        objFrmChipAndPInProcess.Dispose()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the processed items of a sales write on to the Drinks Exchange
    ''' </summary>
    ''' <param name="objWriteSalesRes">The result of writing the sales</param>
    ''' <remarks></remarks>
    Private Sub ProcessWriteSalesResult(objWriteSalesRes As cTransaction.cWritePendingSalesResult)
        ' Every reference is checked before sending, so a store without a sales write, or an
        ' engine without m_objDrinksExchange, does nothing.
        If Not objWriteSalesRes Is Nothing AndAlso Not objWriteSalesRes.m_arrPlusProcessed Is Nothing AndAlso objWriteSalesRes.m_arrPlusProcessed.Count > 0 AndAlso Not m_objDrinksExchange Is Nothing Then
            m_objDrinksExchange.SendDrinksExchangeItems(objWriteSalesRes.m_arrPlusProcessed)
        End If
    End Sub

#End Region

End Class
