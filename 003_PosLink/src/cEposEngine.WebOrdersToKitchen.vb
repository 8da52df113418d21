' Turns paid web orders into kitchen printing, stock deduction and postings to outside systems,
' and opens the full-screen kitchen-order and web-order views plus an employee-info popup.
' DoStockDeductionForWebOrders and PrintWebOrdersToKP each query WebOrdersHeader or
' TrackingMaster, copy the matching rows into a list, close the recordset, then act on each list
' entry. Every web order is rebuilt as a cTransaction by MakeTransactionFromWebOrder and sent
' through cPrinting.SendToKPs or EndTransaction. Send progress is kept in status columns
' (AtreemoSendStatus, RoomsSendStatus, StockDeducted, OrderKPStatus), which both filter the
' queries and are updated after a send. ConstructFullScreenForm is the shared step that docks a
' form into the program panel.
Imports SoapApis.WebOrdersReference
Imports EposDatabase
Imports EposComms


Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Private Variables"
#End Region
#Region "HandleStockDeductionForWebOrders"
    ''' <summary>
    ''' Runs up to three passes over WebOrdersHeader on one cWebOrdersHead object: posting to the
    ''' AtreeMo interface, posting to Rooms, and stock deduction. Each pass is limited by its own
    ''' status column and by the MakeSqlRange DeliveryDate filter, which gets the current time as
    ''' both bounds. Each pass closes the recordset before the next Open.
    ''' </summary>
    Private Sub DoStockDeductionForWebOrders()
        Dim objDatabase As New cWebOrdersHead
        Dim objInterfaces As New cInterfaces
        Dim arrStockDeduction As New ArrayList
        Dim objWebOrder As cWebOrderRec
        Dim objECR As cECRRec
        Dim objExtraPPMethod As cExternalAppConfiguration.cExterNalAppConfigRec

        ' Every pass below uses this one ECR record, taken from CreateCopy of this terminal's
        ' record, with the PPNET external-app settings applied when such a configuration is found.
        objECR = gblOptions.cThisECR.CreateCopy()
        objExtraPPMethod = New cExternalAppConfiguration().FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.PPNET)
        Dim objAtreeMoInterface As cInterfaces.cAtreeMoInterface =
            objInterfaces.GetInterFace(cInterfaces.eInterfaceType.eAtreeMo)

        ' With no PPNET configuration, the ECR record is used as CreateCopy returned it.
        If objExtraPPMethod IsNot Nothing Then
            objExtraPPMethod.UpdateEcrRec(objECR)
        End If

        ' The AtreeMo pass runs only when URL, user name and password are all non-empty. If any
        ' one is blank, this pass is skipped without logging.
        If objAtreeMoInterface.URL.Length > 0 AndAlso
            objAtreeMoInterface.UserName.Length > 0 AndAlso
            objAtreeMoInterface.Password.Length > 0 Then
            Dim arrWebOrders As New ArrayList

            ' Orders with OrderStatus of at least 1 and AtreemoSendStatus 0 are read. The loop
            ' below filters them again.
            If objDatabase.Open("Select * From WebOrdersHeader Where OrderStatus>=" &
                                1 & " AND AtreemoSendStatus=" &
                                0 & " AND DeliveryDate " &
                                objDatabase.MakeSqlRange(Date.Now, Date.Now), False) Then
                Do While Not objDatabase.EOF
                    objWebOrder = New SoapApis.WebOrdersReference.cWebOrderRec
                    cWebOrdersAPI.InitRec(objWebOrder, objDatabase)

                    ' A row is queued only if OrderIsPaid accepts the rebuilt record, the order is
                    ' not cancelled, and the row's AtreemoSendStatus still equals NotSent.
                    If cWebOrdersAPI.OrderIsPaid(objWebOrder) AndAlso
                        objWebOrder.m_eCanceledStatus = eNumCanceledStatus.NotCanceled AndAlso
                        objDatabase.IntValue("AtreemoSendStatus") =
                        cWebOrdersHead.eAPIStatus.NotSent Then
                        arrWebOrders.Add(objWebOrder)
                    End If
                    objDatabase.MoveNext()
                Loop
            End If
            ' Close is called even when Open failed, so the next pass always starts from a closed
            ' object.
            objDatabase.Close()

            ' Sending starts only after the recordset is closed, so no send runs while the query
            ' is open.
            If arrWebOrders.Count > 0 Then
                For Each objWeborderToSend As cWebOrderRec In arrWebOrders
                    SendWebOrdersToAtreemo(objWeborderToSend, objECR, objAtreeMoInterface)
                Next
            End If
        End If

        ' The Rooms pass needs a non-room sales site id greater than zero, an enabled
        ' eNonRoomSalesPostedToRooms reason code for that site, and a room-site detail record for
        ' it. If any one is missing, the pass is skipped.
        If EposDatabase.cGlobalOptions.GetOption.m_lNonRoomSalesSiteId > 0 Then
            Dim objReasonCodes As cReasonCodesRec
            Dim objRoomSiteIdsDetail As cRoomSiteIdsDetailRec
            Dim arr As ArrayList

            ' The reason code is looked up by both its type and the configured site id, so a code
            ' set up for a different site does not enable this pass.
            objReasonCodes = New cReasonCodes().FindCache(EposDatabase.cReasonCodes.eReasonCodes.eNonRoomSalesPostedToRooms,
                                                      EposDatabase.cGlobalOptions.GetOption.m_lNonRoomSalesSiteId)

            If objReasonCodes IsNot Nothing Then
                If objReasonCodes.m_bDisabled = False Then
                    ' This detail record goes to every SendWebOrdersToRooms call in the pass.
                    objRoomSiteIdsDetail = New EposDatabase.cRoomSiteIdsDetail().FindCache(EposDatabase.cGlobalOptions.GetOption.m_lNonRoomSalesSiteId)
                    If objRoomSiteIdsDetail IsNot Nothing Then
                        arr = New ArrayList

                        ' Same selection as the AtreeMo pass, except that RoomsSendStatus is the
                        ' status column.
                        If objDatabase.Open("Select * From WebOrdersHeader Where OrderStatus>=" &
                                            1 & " AND RoomsSendStatus=" &
                                            0 & " AND DeliveryDate " &
                                            objDatabase.MakeSqlRange(Date.Now, Date.Now), False) Then
                            Do While Not objDatabase.EOF
                                objWebOrder = New SoapApis.WebOrdersReference.cWebOrderRec
                                cWebOrdersAPI.InitRec(objWebOrder, objDatabase)

                                ' A paid, uncancelled order whose RoomsSendStatus is NotSent is
                                ' queued. SendWebOrdersToRooms checks the header record again
                                ' before it posts.
                                If cWebOrdersAPI.OrderIsPaid(objWebOrder) AndAlso
                                    objWebOrder.m_eCanceledStatus = eNumCanceledStatus.NotCanceled AndAlso
                                    objDatabase.IntValue("RoomsSendStatus") =
                                    cWebOrdersHead.eAPIStatus.NotSent Then
                                    arr.Add(objWebOrder)
                                End If
                                objDatabase.MoveNext()
                            Loop
                        End If
                        objDatabase.Close()

                        If arr.Count > 0 Then
                            For Each objWeborderToSend As cWebOrderRec In arr
                                SendWebOrdersToRooms(objWeborderToSend, objECR, objRoomSiteIdsDetail)
                            Next
                        End If
                    End If
                End If
            End If

        End If

        ' The stock pass does not depend on any interface setting. It reads orders whose
        ' StockDeducted flag is 0.
        If objDatabase.Open("Select * From WebOrdersHeader Where OrderStatus>=" &
                            1 & " AND StockDeducted=" &
                            0 & " AND DeliveryDate " &
                            objDatabase.MakeSqlRange(Date.Now, Date.Now), False) Then
            Do While Not objDatabase.EOF
                objWebOrder = New SoapApis.WebOrdersReference.cWebOrderRec
                cWebOrdersAPI.InitRec(objWebOrder, objDatabase)

                ' The paid test here differs from the other passes: an order qualifies when its
                ' payments list exists at all, rather than through OrderIsPaid, provided it is not
                ' cancelled and StockDeducted is still False.
                If (objWebOrder.m_arrPayments IsNot Nothing) AndAlso
                    (objWebOrder.m_eCanceledStatus = eNumCanceledStatus.NotCanceled) AndAlso
                    (objDatabase.BoolValue("StockDeducted") = False) Then
                    arrStockDeduction.Add(objWebOrder)
                End If
                objDatabase.MoveNext()
            Loop
        End If
        objDatabase.Close()

        ' Each queued order is handed to DeductWebOrderStock with the same PPNET-adjusted ECR
        ' record.
        If arrStockDeduction.Count > 0 Then
            For Each objWeborderToDeduct As cWebOrderRec In arrStockDeduction
                DeductWebOrderStock(objWeborderToDeduct, objECR)
            Next
        End If
    End Sub
#End Region
#Region "PrintWebOrdersToKP"
    ''' <summary>
    ''' Works in two stages. First, when any of the three web-order KP flags is set, paid orders for
    ''' the DeliveryDate range that have not been accepted, rejected or completed are sent to the
    ''' kitchen printers. Second, TrackingMaster records whose print time has passed are
    ''' deserialized and sent, and those that succeed are marked OrderKPStatus 2.
    ''' </summary>
    Private Sub PrintWebOrdersToKP()
        Dim objKPResult As cPrinting.cSendToKPsResult

        ' The three KP flags are combined with Or, so any single one enables the first stage. The
        ' TrackingMaster stage below runs whatever these flags are.
        If (cGlobalOptions.GetOption.WebOrderFlag(cOptionsRec.eNumWebOrderFlags.eWebOrderKP) _
            Or cGlobalOptions.GetOption.WebOrderFlag(cOptionsRec.eNumWebOrderFlags.eWebOrderKP1) _
            Or cGlobalOptions.GetOption.WebOrderFlag(cOptionsRec.eNumWebOrderFlags.eWebOrderKP2)) Then
            Dim objWebOrders As New cWebOrdersHead
            Dim objWeborderRec As cWebOrderRec
            Dim arrWebOrders As New ArrayList
            Dim bWaitingTimeIgnore, bKpNotInstantlyPrinted As Boolean
            ' When the eWebOrderNotKP flag is set, every qualifying order is queued straight away,
            ' with no check of order type or cooking time.
            bKpNotInstantlyPrinted = cGlobalOptions.GetOption.WebOrderFlag(cOptionsRec.eNumWebOrderFlags.eWebOrderNotKP)
            ' Only rows whose OrderStatus equals Paid exactly are read, unlike the
            ' greater-or-equal test in the stock pass. If Open fails, the error is logged and no
            ' web order is printed in this stage.
            If (objWebOrders.Open("Select * From WebOrdersHeader Where OrderStatus=" & cWebOrdersHead.eAPIOrderStatus.Paid & " AND DeliveryDate " & objWebOrders.MakeSqlRange(Date.Now, Date.Now), False)) Then
                Do While (objWebOrders.EOF = False)

                    objWeborderRec = New cWebOrderRec()
                    cWebOrdersAPI.InitRec(objWeborderRec, objWebOrders)
                    ' Cancelled orders and orders already marked eReady are skipped.
                    If objWeborderRec.m_eCanceledStatus = eNumCanceledStatus.NotCanceled AndAlso
                        objWeborderRec.m_eNumOrderStatus <> SoapApis.WebOrdersReference.eOrderStatus.eReady Then
                        ' The flag starts True and is cleared for accepted, rejected or completed
                        ' orders. Only orders in any other accept status can be queued for
                        ' printing.
                        bWaitingTimeIgnore = True
                        Select Case objWeborderRec.m_eAcceptStatus
                            Case eNumAcceptStatus.eOrderAccepted : bWaitingTimeIgnore = False
                            Case eNumAcceptStatus.eOrderRejected : bWaitingTimeIgnore = False
                            Case eNumAcceptStatus.eOrderComplete : bWaitingTimeIgnore = False
                        End Select

                        If (bWaitingTimeIgnore) Then
                            If (bKpNotInstantlyPrinted) Then
                                arrWebOrders.Add(objWeborderRec)
                            Else
                                ' Without the not-instantly flag, eat-in orders print at once.
                                ' Every other order type waits for its cooking time.
                                If objWeborderRec.m_eNumOrderType = SoapApis.WebOrdersReference.eOrderType.eEatIn Then
                                    arrWebOrders.Add(objWeborderRec)
                                Else
                                    'Check if Cooking mins have expired
                                    Dim objCalCookingTime As cWebOrdersAPI.cCalcCookingMinsResult
                                    ' CalcCookingMins gives the time the order may print. If it
                                    ' returns 12:30, a pass at 12:29 skips the order and a pass at
                                    ' 12:30 or later queues it.
                                    objCalCookingTime = cWebOrdersAPI.CalcCookingMins(objWeborderRec)

                                    If Date.Now >= objCalCookingTime.m_dtTime Then
                                        arrWebOrders.Add(objWeborderRec)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    objWebOrders.MoveNext()
                    ' Checked after MoveNext, so when the engine stops, the loop ends after the
                    ' current row. Orders already queued are still sent below.
                    If m_bRunning = False Then
                        Exit Do
                    End If
                Loop
            Else
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "Failed To Open WebOrdersHeader: " & objWebOrders.GetLastError.Description)
            End If
            ' The list is sent after Close. SendWebOrderToKP is called with bResend False, so
            ' orders already at eSentToKP are not printed again.
            objWebOrders.Close()

            If (arrWebOrders.Count > 0) Then
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "KP Print - Got " & arrWebOrders.Count & " To Send To KPS For Web")
                For Each objWeborderRec In arrWebOrders
                    SendWebOrderToKP(objWeborderRec, "cHandleKeys.PrintWebOrdersToKP", Nothing, False)
                Next
            End If

        End If

        ' Second stage: replays transactions saved to disk for tracking-master orders whose print
        ' time has come.
        Dim objTrackingMaster As New EposDatabase.cTrackingMaster
        Dim objURN As EposDatabase.cTransaction
        Dim szTrackMasterPath As String = String.Empty
        Dim arrMasterIDs As New ArrayList
        Dim objECR As EposDatabase.cECRRec
        Dim objExtraPPMethod As EposDatabase.cExternalAppConfiguration.cExterNalAppConfigRec

        ' Built the same way as in DoStockDeductionForWebOrders: this terminal's ECR record with
        ' PPNET settings applied. Its ReceiptPrinter and settings drive SendToKPs.
        objECR = gblOptions.cThisECR.CreateCopy()
        objExtraPPMethod = New cExternalAppConfiguration().FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.PPNET)

        If objExtraPPMethod IsNot Nothing Then
            objExtraPPMethod.UpdateEcrRec(objECR)
        End If

        ' Selects rows with OrderPrintTime at or before now, IsBackup 0, OrderKPStatus 1 and OnEcr
        ' 0. Rows with OrderKPStatus 2 never come back, which is what makes the update at the end
        ' final.
        If objTrackingMaster.Open("Select * From TrackingMaster" &
                                  " Where OrderPrintTime <= " & objTrackingMaster.MakeSqlDateTime(Date.Now, False) & " And IsBackup=0 AND " &
                                  "OrderKPStatus=1 AND " & "OnEcr=0", False) Then
            If objTrackingMaster.EOF = False Then
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "In KP Print For Tracking Master")
                Do While (objTrackingMaster.EOF = False)
                    Dim objTrackingMasterRec As EposDatabase.cTrackMasterRec = New EposDatabase.cTrackMasterRec

                    ' The record is filled from the current recordset row so that GetTrackPath can
                    ' find the transaction file under the application path.
                    Call objTrackingMasterRec.InitFromDatabase(objTrackingMaster)

                    ' An empty path skips the row without logging or any status change, so the row
                    ' is read again on the next pass.
                    szTrackMasterPath = objTrackingMasterRec.GetTrackPath(gblOptions.szAppPath)
                    If szTrackMasterPath.Length > 0 Then
                        ' If the file cannot be deserialized, "No Transaction" is logged and the
                        ' row keeps status 1.
                        objURN = EposDatabase.cTransaction.Deserialize(szTrackMasterPath, False, Nothing)
                        If objURN IsNot Nothing Then
                            Dim bSaveOrder As Boolean
                            ' Sent with eDoNofK and no clerk or caption. Unlike SendWebOrderToKP,
                            ' no web-order record is rebuilt; the saved transaction itself is
                            ' printed.
                            objKPResult = cPrinting.SendToKPs(Nothing, objURN, True, cPrinting.eKPLocalSendOptions.eDoNofK, objECR.ReceiptPrinter, False, False,
                                                            gblOptions.szAppPath, objECR, Nothing, String.Empty, False)
                            If (objKPResult IsNot Nothing) AndAlso (objKPResult.m_arrKPResults IsNot Nothing) Then

                                ' Each per-printer result is logged with the printer used, the
                                ' original printer, the redirect method and any error. The
                                ' decision below uses only the totals.
                                For Each objKPR As cPrinting.cSendToKPsResult.cKPResult In objKPResult.m_arrKPResults
                                    If objKPR IsNot Nothing Then
                                        EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "KP Print Result PhOrder: " & objURN.WebOrderNo & " Prn: " & _
                                        objKPR.m_lPrinterUsed & " Orig: " & objKPR.m_lOriginalPrinter & " Redir: " & _
                                        objKPR.m_eRedirectMethodUsed & " Err: " & objKPR.m_szError & " bErr: " & _
                                        objKPR.m_bError)
                                    End If
                                Next

                            End If

                            ' An order that printed, or had nothing flagged to send, is marked as
                            ' printed (status 2). A print that reached neither a kitchen printer nor
                            ' a kitchen video is logged and keeps status 1, so the next pass of this
                            ' routine tries it again.
                            bSaveOrder = False

                            If (objKPResult.AnyThingSent) Then
                                If (objKPResult.m_iKPDocPrinted) > 0 Then
                                    bSaveOrder = True
                                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "KP Print OK Order: " & objURN.WebOrderNo)
                                Else
                                    bSaveOrder = objKPResult.m_iKVDocPrinted > 0
                                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "KP Print Fail Order: " & objURN.WebOrderNo & " " & objKPResult.m_szError)
                                End If
                            Else
                                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "(PrintWebOrdersToKP) KP Print Not Sent as no items flagged to send Order: " & objURN.WebOrderNo)
                                bSaveOrder = True
                            End If

                            ' Both the saved file and the TrackingMaster row get status 2. The row
                            ' ID is only collected here and written after the recordset is closed.
                            If bSaveOrder Then
                                objURN.OrderKPStatus = 2
                                Call objURN.Serialize(szTrackMasterPath, Nothing)
                                ' ID is read from the recordset row still current, so it belongs
                                ' to the same record as the file just saved.
                                arrMasterIDs.Add(objTrackingMaster.LongValue("ID"))
                            End If
                        Else
                            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "KP Print No Transaction")
                        End If
                    End If
                    objTrackingMaster.MoveNext()
                    If m_bRunning = False Then
                        Exit Do
                    End If
                Loop
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "Out KP Print For Tracking Master")
            End If
        Else
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "Failed To Open TrackMaster: " & objTrackingMaster.GetLastError.Description)
        End If
        ' The database updates run only after this Close, one UPDATE per collected ID.
        objTrackingMaster.Close()

        'Update Tracking Master
        If arrMasterIDs.Count > 0 Then
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "Updating TrackMaster Records: " & arrMasterIDs.Count)
            ' A failed UPDATE is logged and the loop goes on. That row stays at status 1 in the
            ' table while its file already holds 2.
            For Each lMasterID As Long In arrMasterIDs
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "Updating TrackMaster ID: " & lMasterID)
                If objTrackingMaster.Execute("Update TrackingMaster Set OrderKPStatus=2 Where ID=" & lMasterID, True) = False Then
                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eWebOrdersEngine, "TrackMaster Execute Failed: " & objTrackingMaster.GetLastError.Description)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Sends one web order to the kitchen printers, as a transaction made from the order on this
    ''' terminal with the KP app's settings. An order already sent to the KP is sent again only
    ''' when bResend is set; m_bSendit tells whether a send was made at all and m_bSentAnything
    ''' whether any item went.
    ''' </summary>
    Public Function SendWebOrderToKP(ByVal objRec As cWebOrderRec, ByVal szFromFunction As String, ByVal objCurrentClerk As cClerkRec, ByVal bResend As Boolean) As cSendWebOrderToKPResult
        ' m_bError is set only for a missing order, a failed transaction build, or a send that
        ' reached the kitchen but printed no KP document.
        Dim objResult As New cSendWebOrderToKPResult
        If objRec Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("No Order")
            Return objResult
        End If

        ' With bResend False, an order whose status is eSentToKP returns at once, with m_bSendit
        ' False and no error.
        objResult.m_bSendit = bResend OrElse objRec.m_eNumOrderStatus <> eOrderStatus.eSentToKP
        If objResult.m_bSendit = False Then Return objResult

        Dim objECR As cECRRec = gblOptions.cThisECR.CreateCopy
        ' The ECR record used here takes the KP app's external configuration (eKPApp), while the
        ' batch passes above use PPNET.
        Dim objAppConfiguration As cExternalAppConfiguration.cExterNalAppConfigRec = (New cExternalAppConfiguration).FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.eKPApp)
        If objAppConfiguration IsNot Nothing Then
            objAppConfiguration.UpdateEcrRec(objECR)
        End If

        ' The order is rebuilt as a web-order-sourced transaction each time. Nothing here writes
        ' the order status back, so callers that need eSentToKP must record it themselves.
        Dim objTrans As cTransaction = MakeTransactionFromWebOrder(objRec, False, Nothing, objECR, cTransItem.eAddSource.eNone, gblOptions.szAppPath, cTransaction.eNumTransactionSource.eWebOrder)
        If objTrans Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Failed To Make Transaction")
            Return objResult
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eWebOrdersEngine, "SendWebOrderToKP Order: " & objRec.m_lOrderNo & " From: " & szFromFunction & " Resend: " & CStr(bResend))
        Dim objKPResult As cPrinting.cSendToKPsResult = cPrinting.SendToKPs(Nothing, objTrans, True, cPrinting.eKPLocalSendOptions.eDoNofK, objECR.ReceiptPrinter, False, False,
                                                                          gblOptions.szAppPath, objECR, objCurrentClerk, cUsrTxt.Txt("Web Order"), False)
        If objKPResult IsNot Nothing Then
            objResult.m_bSentAnything = objKPResult.AnyThingSent
            ' Sending nothing is not treated as an error; only AnyThingSent with zero KP documents
            ' is. If SendToKPs gives no message, the fallback text "KP Print Failed" is used so
            ' the caller always has a reason.
            If objKPResult.AnyThingSent AndAlso objKPResult.m_iKPDocPrinted < 1 Then
                objResult.m_bError = True
                objResult.m_szError = objKPResult.m_szError
                If objResult.m_szError Is Nothing OrElse objResult.m_szError.Length = 0 Then objResult.m_szError = cUsrTxt.Txt("KP Print Failed")
            End If
        End If
        Return objResult
    End Function
#End Region
#Region "ConstructFullScreenForm"
    ''' <summary>
    ''' Docks objForm into the program panel as the current split-bill form and shows it through
    ''' ShowSplitBillScreen. On an exception, objRet carries ResultError with the exception message
    ''' and no form is shown.
    ''' </summary>
    Private Sub ConstructFullScreenForm(ByRef objRet As KEYRETURN_STRUCT,
                                        ByVal eMode As EngineEnums.eContainterForm,
                                        ByVal objForm As System.Windows.Forms.Form,
                                        ByRef objTrans As cTransaction)
        ' Only the assignment is inside Try. If it throws, the form reference is cleared, so the
        ' block below does nothing.
        Try

            Me.m_objCurrentSplitBillForm = objForm

        Catch exp As Exception
            Me.m_objCurrentSplitBillForm = Nothing

            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRet.szText = exp.Message
        End Try


        If (Me.m_objCurrentSplitBillForm IsNot Nothing) Then
            Me.m_objCurrentSplitBillForm.Top = 0
            Me.m_objCurrentSplitBillForm.Left = 0
            ' A WinForms Form must have TopLevel False before it can be added to another control's
            ' Controls collection. The size is copied from the panel so the form fills it from the
            ' origin.
            Me.m_objCurrentSplitBillForm.TopLevel = False
            Me.m_objCurrentSplitBillForm.Size = Me.m_objProgPanel.Size

            ' The current mode is saved as the return mode before the new mode is set, so the
            ' split-bill object knows which mode to go back to.
            Me.m_objCurrentSplitBill.m_eReturnMode = Me.CurrentMode
            Me.m_objCurrentSplitBill.m_eMode = eMode

            ' The wait cursor is shown while the form is added and shown, and cleared afterwards.
            Me.m_ObjBaseForm.SafeShowWaitCursor(True)
            ' The Contains check stops the same form instance from being added to the panel twice
            ' when it is shown again.
            If (Me.m_objProgPanel.Controls.Contains(Me.m_objCurrentSplitBillForm) = False) Then
                Me.m_objProgPanel.Controls.Add(Me.m_objCurrentSplitBillForm)
            End If
            Me.m_objCurrentSplitBillForm.Show()
            Call Me.ShowSplitBillScreen(objTrans)

            Me.m_ObjBaseForm.SafeShowWaitCursor(False)
        End If

    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Shows the employee linked to the transaction. If none is linked, it first runs the employee
    ''' lookup in eNoUpdate mode and uses the key return from that lookup. It then shows balances in
    ''' a message box, with an optional print.
    ''' </summary>
    Private Function EmployeeInfo_Function(ByVal objRec As EposDatabase.cFunctionsRec,
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                    ByRef objTrans As cTransaction,
                                    ByVal objJournal As CustomControl.CustomJournal,
                                    ByRef objCurrentClerk As cClerkRec,
                                    ByVal objRearform As CustomControl.frmRearScreen,
                                    ByVal bunattended As Boolean,
                                    ByRef objRearDisplay As cRearDisplay,
                                    ByRef objCCTVDevice As cCCTVDevice,
                                    ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT

        Dim objRetKey As New KEYRETURN_STRUCT
        Dim objTransItem As cTransItem

        objRetKey.szText = String.Empty


        ' An existing eEmployeeID line means the lookup step is skipped completely.
        objTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eEmployeeID)

        If (objTransItem Is Nothing) Then
            Dim objEmployeeInfo As cGetEmployeeInfoProcResult
            ' Need To Scan In The Employee Card

            objEmployeeInfo = GetEmployeeInfoProc(gblOptions.cThisECR, objJournal, objTrans, String.Empty, objCurrentClerk, EposDatabase.FunctionFlags.cEmployeeRewards.eEmployeeSearchType.eNoUpdate,
                                                  objRearform, objKeyEventArgs, False, bunattended, objRearDisplay, objCCTVDevice, objSalesBroadcast)
            ' The lookup's key return replaces objRetKey, so a cancelled or failed lookup skips
            ' the popup and goes back to the caller as it stands.
            objTransItem = objEmployeeInfo.m_objTransItem
            objRetKey = objEmployeeInfo.m_objKeyRet

        End If


        ' The popup appears only when the return code is OK. An OK code with no employee line
        ' becomes the "Employee Not Linked To Transaction" error.
        If (objRetKey.iRetCode = EngineEnums.eNumRetCode.OK) Then
            If (objTransItem IsNot Nothing) Then
                Dim szText2, szPrintTitle As String
                Dim bPoints, bValues, bAllergens, bCustomers, bJobs, bNotes, bSpendLimits, bPendingPoints, bPendingValues, bPointsNotShown As Boolean
                Dim bDeductBalancePoints, bDeductBalanceValues As Boolean
                Dim bOverOnes, bFuturePoints, bFutureValues As Boolean
                Dim objSpendLimit As cTransaction.cEmployeeSpendLimit
                Dim arrSpendLimit As ArrayList
                Dim eMsgBoxResult As frmPopupBase.eButtonSelected
                Dim bOverrideChequeAccount As Boolean
                bDeductBalancePoints = False
                bDeductBalanceValues = False

                szPrintTitle = String.Empty
                ' The second button is labelled "Print" only when this terminal has a receipt
                ' printer above zero. Otherwise its title is empty.
                If (gblOptions.cThisECR.ReceiptPrinter > 0) Then
                    szPrintTitle = EposDatabase.cUsrTxt.Txt("Print")
                End If

                ' ItemFlag1 is unpacked into these booleans in the order given. Of them, only
                ' bFuturePoints and bFutureValues change the text below.
                cRecordset.ConvertDecimalToFlag(objTransItem.ItemFlag1, bFutureValues, bFuturePoints,
                                                bPoints, bValues, bAllergens, bCustomers, bJobs, bNotes, bSpendLimits, bPendingPoints, bPendingValues, bPointsNotShown, bDeductBalancePoints, bDeductBalanceValues, bOverrideChequeAccount, bOverOnes)

                szText2 = String.Empty
                If (szText2.Length > 0) Then szText2 = szText2 & Chr(13) & Chr(10)
                ' The text starts with the employee description and adds one line per figure. For
                ' example, description "Staff", points label "Pts" with balance 120, and value
                ' label "Cash" with balance 5 give "Staff", "Pts Balance: 120", "Cash Balance:
                ' 5.00".
                szText2 = szText2 & objTransItem.Description
                If (szText2.Length > 0) Then szText2 = szText2 & Chr(13) & Chr(10)

                arrSpendLimit = New ArrayList
                ' EmployeeSpendLimits holds records split by character 30. Each non-empty part is
                ' decoded into a cEmployeeSpendLimit, so "A" & ChrW(30) & ChrW(30) & "B" gives two
                ' entries.
                If objTransItem.EmployeeSpendLimits.Length > 0 Then
                    Dim arr As String()
                    arr = objTransItem.EmployeeSpendLimits.Split(ChrW(30))
                    For Each s As String In arr
                        If s IsNot Nothing Then
                            If s.Length > 0 Then
                                objSpendLimit = New cTransaction.cEmployeeSpendLimit
                                objSpendLimit.DecodeDataString(s)
                                arrSpendLimit.Add(objSpendLimit)
                            End If
                        End If
                    Next

                End If

                ' The "Available" lines for points and values appear only when the matching future
                ' flag is set. Value amounts are formatted to two decimals; points are not.
                szText2 = szText2 & objTransItem.PointsDescription & " Balance: " & objTransItem.OpeningBalance
                If (bFuturePoints = True) Then
                    If (szText2.Length > 0) Then szText2 = szText2 & Chr(13) & Chr(10)
                    szText2 = szText2 & objTransItem.PointsDescription & " Available: " & objTransItem.BonusPoints
                End If
                If (szText2.Length > 0) Then szText2 = szText2 & Chr(13) & Chr(10)
                szText2 = szText2 & objTransItem.ValueDescription & " Balance: " & cUtilities.FormatNumber(objTransItem.CardBalance, 2)
                If (bFutureValues = True) Then
                    If (szText2.Length > 0) Then szText2 = szText2 & Chr(13) & Chr(10)
                    szText2 = szText2 & objTransItem.ValueDescription & " Available: " & cUtilities.FormatNumber(objTransItem.TotalValue, 2)
                End If
                ' When unattended, no box is shown and the result is taken as button 1, so nothing
                ' is printed.
                If (bunattended = False) Then
                    eMsgBoxResult = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Employee Info"), szText2, 30, EposDatabase.cUsrTxt.Txt("OK"), szPrintTitle, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                Else
                    eMsgBoxResult = frmPopupBase.eButtonSelected.eButton1
                End If

                ' Button 2 is the Print button. It prints to this terminal's receipt printer.
                If (eMsgBoxResult = frmPopupBase.eButtonSelected.eButton2) Then
                    Call cPrinting.PrintEmployeeInfo(Nothing, objTransItem, gblOptions.cThisECR.ReceiptPrinter, objCurrentClerk, gblOptions.cThisECR)
                End If

            Else
                objRetKey.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetKey.szText = EposDatabase.cUsrTxt.Txt("Employee Not Linked To Transaction")
            End If

        End If

        EmployeeInfo_Function = objRetKey
    End Function

    ''' <summary>
    ''' Opens the kitchen-orders screen full size. The function record's flags give the order type
    ''' and seating area the form shows.
    ''' </summary>
    Private Function ViewKitchenOrders_Function(ByVal objRec As EposDatabase.cFunctionsRec,
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                    ByRef objTrans As cTransaction) As KEYRETURN_STRUCT

        Dim objRetKey As New KEYRETURN_STRUCT

        objRetKey.szText = String.Empty


        Dim objFlags As EposDatabase.FunctionFlags.cViewKitchenOrders
        objFlags = New EposDatabase.FunctionFlags.cViewKitchenOrders(objRec)

        Dim objForm As New frmShowKitchenOrders(gblOptions.szAppPath, gblOptions.cThisECR, Me, objFlags.m_eOrderType, objFlags.m_lSeatingArea)

        ' Any docking error is reported through objRetKey, which is returned as it stands.
        Me.ConstructFullScreenForm(objRetKey, EngineEnums.eContainterForm.eShowKitchenOrders, objForm, objTrans)

        ViewKitchenOrders_Function = objRetKey
    End Function

    ''' <summary>
    ''' Fetches today's paid web orders from the web service and shows them in the full-screen
    ''' web-orders form. A missing user name, a missing password or a poll type of NONE each return
    ''' ResultError with its own message and make no call.
    ''' </summary>
    Private Function ShowWebOrders_Function(ByVal objRec As EposDatabase.cFunctionsRec,
                                    ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                    ByRef objTrans As cTransaction) As KEYRETURN_STRUCT

        Dim objRetKey As New KEYRETURN_STRUCT

        objRetKey.szText = String.Empty

        If (EposDatabase.cGlobalOptions.GetOption.WebServiceUserName.Length > 0) Then
            If Not String.IsNullOrEmpty(EposDatabase.cGlobalOptions.GetOption.WebServicePassword) Then
                If (EposDatabase.cGlobalOptions.GetOption.WebOrdersPollType) <> EposDatabase.cOptionsRec.eWebOrdersType.eNONE Then

                    Dim objFlags As EposDatabase.FunctionFlags.cShowWebOrders
                    objFlags = New EposDatabase.FunctionFlags.cShowWebOrders(objRec)

                    Dim objAPI As cWebOrdersAPI
                    Dim objWebResult As cGetWebOrdersResult
                    Dim eOrderType As eOrderType
                    objAPI = New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath,
                                               EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode,
                                               EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword,
                                               gblOptions.InstanceGUID, "ShowWebOrders_Function", gblOptions.objProxyDetails)

                    ' Delivery and Collection map to the matching order type. Any other poll type
                    ' requests both.
                    Select Case EposDatabase.cGlobalOptions.GetOption.WebOrdersPollType
                        Case EposDatabase.cOptionsRec.eWebOrdersType.eDelivery : eOrderType = SoapApis.WebOrdersReference.eOrderType.eDelivery
                        Case EposDatabase.cOptionsRec.eWebOrdersType.eCollection : eOrderType = SoapApis.WebOrdersReference.eOrderType.eCollection
                        Case Else : eOrderType = SoapApis.WebOrdersReference.eOrderType.eBoth
                    End Select

                    ' Only orders with status ePaid are requested, for the current date.
                    objWebResult = objAPI.GetWebOrders(Date.Now, 0, eOrderType, SoapApis.WebOrdersReference.eOrderStatus.ePaid, -1, True, True)

                    ' A Nothing result reports the API's LastException text. A result carrying an
                    ' error reports its m_szError instead.
                    If (objWebResult IsNot Nothing) Then
                        If (objWebResult.m_objError.m_bError = False) Then
                            Dim objForm As New frmWebOrders(objWebResult, m_iWebOrdersQty, eOrderType, objFlags.GetFlag(EposDatabase.FunctionFlags.cShowWebOrders.Flags.eFlagBit0),
                                                            RecieptOn, Me, objFlags.GetFlag(EposDatabase.FunctionFlags.cShowWebOrders.Flags.eFlagBit1),
                                                            objFlags.GetFlag(EposDatabase.FunctionFlags.cShowWebOrders.Flags.eFlagBit2), objFlags.GetFlag(EposDatabase.FunctionFlags.cShowWebOrders.Flags.eFlagBit3),
                                                            InterNetOK, Me)

                            Me.ConstructFullScreenForm(objRetKey, EngineEnums.eContainterForm.eShowWebOrders, objForm, objTrans)
                        Else
                            objRetKey.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRetKey.szText = objWebResult.m_objError.m_szError
                        End If
                    Else
                        objRetKey.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetKey.szText = objAPI.LastException
                    End If
                    ' The API object is disposed on both the success and the error path, after the
                    ' form has been built from the result.
                    objAPI.Dispose()
                    objAPI = Nothing
                Else
                    objRetKey.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetKey.szText = EposDatabase.cUsrTxt.Txt("Not Set To Poll Web Orders")
                End If
            Else
                objRetKey.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetKey.szText = EposDatabase.cUsrTxt.Txt("No WebService Password")
            End If
        Else
            objRetKey.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetKey.szText = EposDatabase.cUsrTxt.Txt("No WebService UserName")
        End If


        ShowWebOrders_Function = objRetKey
    End Function
#End Region
#Region "SendWebOrdersToRooms"
    ''' <summary>
    ''' Posts one paid web order to Rooms by ending it as a transaction on objWebOrderTill and then
    ''' recording RoomsSendStatus Sent with the transaction number and GUID used.
    ''' </summary>
    Public Sub SendWebOrdersToRooms(ByRef objRec As cWebOrderRec,
                                    ByVal objWebOrderTill As cECRRec,
                                    ByVal objRoomSiteIdsDetailRec As cRoomSiteIdsDetailRec)
        Dim objTrans As cTransaction

        ' The transaction is built before any status check. If it cannot be built or the order is
        ' unpaid, the method returns without touching the header record.
        objTrans = MakeTransactionFromWebOrder(objRec, False, Nothing, objWebOrderTill, cTransItem.eAddSource.eNone,
                                               gblOptions.szAppPath, cTransaction.eNumTransactionSource.eWebOrder)

        If objTrans IsNot Nothing AndAlso cWebOrdersAPI.OrderIsPaid(objRec) Then
            Dim objWebOrdersHead As New cWebOrdersHead
            Dim objHeadRec As cWebOrdersHead.cWebOrderHeadRec
            Dim bSend As Boolean = False

            ' The stored header record decides the send, not the status on objRec. An order the
            ' header does not have is skipped.
            objHeadRec = objWebOrdersHead.GetOrder(objRec.m_lCustomerID, objRec.m_lOrderNo)
            If objHeadRec IsNot Nothing Then
                Dim lTransNo As Long = objHeadRec.m_lCurrentTransNo
                Dim szTransGuid As String = objHeadRec.m_szTransactionGuid

                ' Only NotSent and not cancelled leads to a send. Sent, Failed and any other
                ' status leave bSend False, so a failed order is not retried here.
                Select Case objHeadRec.m_eRoomsSendStatus
                    Case cWebOrdersHead.eAPIStatus.NotSent
                        If objHeadRec.m_eCanceledStatus = cWebOrdersHead.eNumCanceledStatus.NotCanceled Then
                            bSend = True
                        End If
                    Case cWebOrdersHead.eAPIStatus.Sent : bSend = False
                    Case cWebOrdersHead.eAPIStatus.Failed : bSend = False
                End Select

                If bSend Then
                    ' A transaction number or GUID already stored on the header is reused. A new
                    ' number is generated only when the stored one is below 1, and the
                    ' transaction's own GUID is kept only when none is stored.
                    If lTransNo < 1 Then
                        lTransNo = objTrans.GenerateTransactionNo()
                    End If
                    If szTransGuid.Length = 0 Then
                        szTransGuid = objTrans.TransactionGUID
                    Else
                        objTrans.SetTransactionGUID(szTransGuid)
                    End If

                    ' The transaction is ended under the clerk record found by number 999999996.
                    Dim objClerk As cClerkRec = Nothing
                    If objClerk Is Nothing Then
                        objClerk = New cClerk().FindCache(999999996)
                    End If

                    ' The business date comes from this terminal's ECR, while the till record
                    ' passed in goes to EndTransaction as the terminal, together with the chosen
                    ' transaction number.
                    objTrans.EndTransaction(Nothing, "", objClerk, objWebOrderTill, Nothing, gblOptions.cThisECR.BusinessDate,
                                            Nothing, Nothing, Nothing, False, gblOptions.szAppPath, False, False, lTransNo, False, 0,
                                            True, False, False, 0, cTransItem.eAddSource.eNone)
                    ' After this update the RoomsSendStatus check in DoStockDeductionForWebOrders
                    ' no longer passes for this order, so it is posted only once.
                    objWebOrdersHead.UpdateRoomsSendStatus(objRec.m_lCustomerID, objRec.m_lOrderNo, cWebOrdersHead.eAPIStatus.Sent, lTransNo, szTransGuid)
                End If
            End If
        End If
    End Sub
#End Region


End Class
