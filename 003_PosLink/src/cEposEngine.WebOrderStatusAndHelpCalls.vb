' Handles web order follow-up work and several terminal function keys for the engine. Paid,
' uncancelled web orders are rebuilt as transactions and sent to Atreemo once, with the send state
' tracked in the local web order header so a later call skips them. Order and receipt-printed
' status changes go to the web orders service first and then to the local WebOrdersHeader row, and
' an unreachable service leaves a record in a status-change sales file. The function-key handlers
' share one pattern: build a KEYRETURN_STRUCT, run a modal form owned by m_ObjBaseForm, dispose it
' and return the struct. The help call keeps its open form in m_objHelpCall, which blocks a second
' request and lets CloseHelpCall end the wait from elsewhere.
Imports System.XML
Imports System.Windows.Forms
Imports System.Threading
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports SoapApis.LedgerReference
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cUtilities
Imports EposComms
Imports System.Drawing

Partial Public Class cEposEngine
    Inherits cEngineBase




    ''' <summary>
    ''' Sends one web order to Atreemo when the interface is configured and the order qualifies. It
    ''' returns without doing anything unless URL, UserName and Password are all non-empty, the
    ''' order converts to a transaction, the order is paid and a local header row exists for the
    ''' customer and order number.
    ''' </summary>
    Public Sub SendWebOrdersToAtreemo(ByRef objRec As SoapApis.WebOrdersReference.cWebOrderRec, _
                      ByVal objWebOrderTill As EposDatabase.cECRRec, ByVal objAtremmoInterfaceRec As cInterfaces.cAtreeMoInterface)
        If objAtremmoInterfaceRec.URL.Length > 0 AndAlso objAtremmoInterfaceRec.UserName.Length > 0 AndAlso objAtremmoInterfaceRec.Password.Length > 0 Then
            'Convert the web order into a transaction
            Dim objTrans As cTransaction = MakeTransactionFromWebOrder(objRec, False, Nothing, objWebOrderTill, cTransItem.eAddSource.Manual, gblOptions.szAppPath, cTransaction.eNumTransactionSource.WebOrders)
            If Not objTrans Is Nothing Then
                'This code is to check if web order has been sent to atreemo

                'Only send it if it has been paid
                If cWebOrdersAPI.OrderIsPaid(objRec) Then
                    Dim objWebHead As New cWebOrdersHead
                    Dim arrTemp As cWebOrdersHead.cWebOrderHeadRec = objWebHead.GetOrder(objRec.m_lCustomerID, objRec.m_lOrderNo)

                    Dim bSendOrderToAtreemo As Boolean = False
                    If Not arrTemp Is Nothing Then

                        Dim lTransNo As Long = arrTemp.m_lCurrentTransNo
                        Dim szTransGuid As String = arrTemp.m_szTransactionGuid

                        ' Only eNotSent with eNotCanceled leads to a send. eError is not retried,
                        ' and any status not listed leaves the flag False, so each order is
                        ' considered at most once.
                        Select Case arrTemp.m_eAtreemoSendStatus
                            Case cWebOrdersHead.eAPIStatus.eNotSent
                                'This order hasnt been sent to atreemo before
                                'Only send if it hasnt been cancelled
                                If arrTemp.m_eCanceledStatus = cWebOrdersHead.eNumCanceledStatus.eNotCanceled Then
                                    bSendOrderToAtreemo = True
                                End If

                            Case cWebOrdersHead.eAPIStatus.eSent
                                'This order has been sent to atreemo and successfully updated
                                'No need to send it again
                                bSendOrderToAtreemo = False

                            Case cWebOrdersHead.eAPIStatus.eError
                                'This order has been sent previously, but there was a problem
                                'No need to send it again
                                bSendOrderToAtreemo = False

                        End Select

                        If bSendOrderToAtreemo Then

                            ' A stored transaction number below 1, for example 0, counts as none.
                            ' A new one is generated so the Atreemo record and the local header
                            ' carry the same number.
                            If lTransNo < 1 Then
                                'Generate a transaction no if we dont already have one
                                lTransNo = objTrans.GenerateTransactionNo()
                            End If

                            ' A GUID already stored on the header is pushed into the rebuilt
                            ' transaction, so a resend would reuse the identity saved earlier
                            ' instead of the fresh GUID the new transaction carries.
                            If szTransGuid.Length = 0 Then
                                'Transaction does not have a guid
                                szTransGuid = objTrans.TransactionGUID
                            Else
                                'populate the transaction with the one we already have
                                objTrans.SetTransactionGUID(szTransGuid)

                            End If

                            Dim obj As New cAtreemoRequests(objWebOrderTill, gblOptions.szAppPath, _
                                objAtremmoInterfaceRec.URL, objAtremmoInterfaceRec.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, _
                                objAtremmoInterfaceRec.UserName, objAtremmoInterfaceRec.Password, gblOptions.szVersionString, objAtremmoInterfaceRec.LocationID)

                            ' The transaction is posted only when eSend_SplitCheck_DM is set.
                            ' eSendRemovedLines decides whether removed lines go with it.
                            If objAtremmoInterfaceRec.Flag1(cInterfaces.cAtreeMoInterface.eNumFlags.eSend_SplitCheck_DM) = True Then
                                obj.AddTransaction(objTrans, CStr(lTransNo), 0, szTransGuid, Nothing, Nothing, True, objAtremmoInterfaceRec.ReservationSupplierCode, _
                                                 objAtremmoInterfaceRec.Flag1(cInterfaces.cAtreeMoInterface.eNumFlags.eSendRemovedLines))
                            End If

                            ' Runs whether or not the flag above caused AddTransaction to be
                            ' called, so the header becomes eSent and this order will not be
                            ' picked up again.
                            objWebHead.UpdateAtreemoStatus(objRec.m_lCustomerID, objRec.m_lOrderNo, cWebOrdersHead.eAPIStatus.eSent, lTransNo, szTransGuid)

                            obj.Dispose()

                        End If

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works out whether a web order's stock lines need deducting and hands the result to
    ''' OnCompleteOrderProc. OnCompleteOrderProc is called in every case, with False and Nothing
    ''' when the decision is no.
    ''' </summary>
    Private Sub DeductWebOrderStock(ByRef objRec As SoapApis.WebOrdersReference.cWebOrderRec, _
                          ByVal objWebOrderTill As EposDatabase.cECRRec)
        Dim bDeductStock As Boolean = False
        Dim arr As ArrayList = Nothing
        'Convert the web order into a transaction
        Dim objTrans As cTransaction = MakeTransactionFromWebOrder(objRec, False, Nothing, objWebOrderTill, cTransItem.eAddSource.Manual, gblOptions.szAppPath, cTransaction.eNumTransactionSource.WebOrders)
        ' Deduction is considered only when the continuous stock web order option is on and the
        ' order converted to a transaction. The header then decides through NeedStockDeduction,
        ' and only stock lines that are not corrected are collected.
        If cGlobalOptions.GetOption.WebOrderFlag(cOptionsRec.eNumWebOrderFlags.mContinousStock) AndAlso Not objTrans Is Nothing Then
            Dim objWebHead As New cWebOrdersHead
            bDeductStock = objWebHead.NeedStockDeduction(objRec.m_lCustomerID, objRec.m_lOrderNo)
            If bDeductStock = True Then
                arr = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eStock)
            End If
        End If
        Me.OnCompleteOrderProc(bDeductStock, arr, objTrans, "DeductWebOrderStock", objWebOrderTill, "Web Order")
    End Sub

    ''' <summary>
    ''' Pushes a new order status to the web orders service and then writes it to the local header.
    ''' The ByRef record's status changes when the service succeeds or the local write succeeds. The
    ''' service result is returned and is Nothing when the call itself failed.
    ''' </summary>
    Public Function UpdateWebOrderStatus(ByRef objHeaderRec As SoapApis.WebOrdersReference.cWebOrderRec, _
                                         ByVal eNewOrderStatus As SoapApis.WebOrdersReference.eOrderStatus, _
                                         ByVal bShowError As Boolean) As SoapApis.WebOrdersReference.cUpdateTotalsResult
        Dim objApi As New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, _
                                        cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                        cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, _
                                        gblOptions.InstanceGUID, "UpdateWebOrderStatus", gblOptions.objProxyDetails)

        Dim objResult As SoapApis.WebOrdersReference.cUpdateTotalsResult
        ' The service receives the terminal's current clock split into day, month, year, hour,
        ' minute and second, not the business date.
        objResult = objApi.UpdateWebOrdersStatus(objHeaderRec.m_lOrderNo, eNewOrderStatus, Date.Now.Day, Date.Now.Month, Date.Now.Year, Date.Now.Hour, Date.Now.Minute, Date.Now.Second, False)
        If objResult IsNot Nothing Then
            If objResult.m_objError.m_bError = True Then
                'show error
                If bShowError = True Then
                    SafeShowMsgBox("Error", objResult.m_objError.m_szError, 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
            Else
                ' On a service error this assignment is skipped, but the local update below can
                ' still set the new status on the record.
                objHeaderRec.m_eNumOrderStatus = eNewOrderStatus
            End If
        Else
            'Failed to exec command
            If bShowError Then
                SafeShowMsgBox("Error", objApi.LastException, 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
            End If
        End If

        ' The service could not be reached, so the change is written to a status-change sales file
        ' with the STA suffix for later sending.
        If objResult Is Nothing Then
            Dim objFile As New cSalesFileWriter(cSalesFileWriter.eNumType.eWebOrderStatusChange, gblOptions.szAppPath, _
                gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "STA")
            If objFile.OpenFile() = True Then
                ' Each field is followed by ChrW(31), including the last one. The business date is
                ' written day, month, year, while the change time is written year, month, day,
                ' hour, minute, second. For order 1234 moving to status 3, the order part reads
                ' 1234, separator, 3, separator.
                Dim szLine As String = String.Empty
                szLine &= cGlobalOptions.GetOption.CompanyCode & ChrW(31)
                szLine &= cGlobalOptions.GetOption.LocationCode & ChrW(31)
                szLine &= gblOptions.cThisECR.EcrNo & ChrW(31)
                szLine &= gblOptions.cThisECR.BusinessDate.Day & ChrW(31)
                szLine &= gblOptions.cThisECR.BusinessDate.Month & ChrW(31)
                szLine &= gblOptions.cThisECR.BusinessDate.Year & ChrW(31)

                szLine &= objHeaderRec.m_lOrderNo & ChrW(31)
                szLine &= CInt(eNewOrderStatus) & ChrW(31)

                szLine &= Date.Now.Year & ChrW(31)
                szLine &= Date.Now.Month & ChrW(31)
                szLine &= Date.Now.Day & ChrW(31)
                szLine &= Date.Now.Hour & ChrW(31)
                szLine &= Date.Now.Minute & ChrW(31)
                szLine &= Date.Now.Second & ChrW(31)

                objFile.WriteLine(szLine)
                objFile.CloseFile()
            End If


        End If

        Dim objHead As cWebOrdersHead
        Dim bUpdated As Boolean
        objHead = New cWebOrdersHead()
        bUpdated = False
        ' Up to two attempts are made at the local update. A failed Open or Update leads to a
        ' second try. A missing row counts as done, because there is nothing local to change.
        For i As Integer = 1 To 2
            If objHead.Open("Select * From WebOrdersHeader Where Customer=" & objHeaderRec.m_lCustomerID & " AND OrderNo=" & objHeaderRec.m_lOrderNo, False) = True Then
                If objHead.EOF() = False Then
                    objHead.Edit()

                    objHead.SetFields("OrderStatus", eNewOrderStatus)
                    bUpdated = objHead.Update()
                Else
                    bUpdated = True
                End If
            End If
            objHead.Close()
            If bUpdated = True Then
                Exit For
            End If
        Next
        ' Reflects the local write, so the caller's record shows the new status even when the
        ' service rejected it or could not be reached.
        If bUpdated = True Then
            objHeaderRec.m_eNumOrderStatus = eNewOrderStatus
        End If

        objApi.Dispose() : objApi = Nothing
        Return objResult
    End Function

    ''' <summary>
    ''' Shared, so it can run without an engine instance. It sends the receipt-printed status to the
    ''' service and sets it on the record only when the service reports no error.
    ''' </summary>
    Public Shared Function UpdateReceiptPrintedStatus(ByRef objHeaderRec As SoapApis.WebOrdersReference.cWebOrderRec, _
                                                      ByVal eNewPrintedStatus As SoapApis.WebOrdersReference.ePrintOrderStatus) As SoapApis.WebOrdersReference.cUpdateTotalsResult
        Dim objApi As New cWebOrdersAPI(gblOptions.cThisECR, gblOptions.szAppPath, _
                              cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                              cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, _
                              gblOptions.InstanceGUID, "UpdateReceiptPrintedStatus", gblOptions.objProxyDetails)
        Dim objResult As SoapApis.WebOrdersReference.cUpdateTotalsResult
        objResult = objApi.UpdateReceiptPrintedStatus(objHeaderRec.m_lOrderNo, eNewPrintedStatus)
        If Not objResult Is Nothing Then
            If objResult.m_objError.m_bError = False Then
                objHeaderRec.m_eReceiptPrintedStatus = eNewPrintedStatus
            End If
        End If

        'Update locally
        Dim objWebData As New cWebOrdersHead
        If objWebData.Open("Select * From WebOrdersHeader Where Customer=" & objHeaderRec.m_lCustomerID & " AND OrderNo=" & objHeaderRec.m_lOrderNo, False) = True Then
            If objWebData.EOF = False Then
                objWebData.Edit()
                objWebData.SetFields("PrintOrderStatus", eNewPrintedStatus)
                objWebData.Update()
            End If
        End If
        objWebData.Close()
        objApi.Dispose() : objApi = Nothing
        Return objResult
    End Function

    ''' <summary>
    ''' Shows the clerk's messages and then carries out what the clerk did in the form: read
    ''' receipts are written to a file, deletions are broadcast to online terminals, and new
    ''' messages are queued for sending. The returned struct is left at its defaults.
    ''' </summary>
    Private Function ClerkMessages_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByVal objClerkRec As EposDatabase.cClerkRec, _
                                             ByVal bFromLogon As Boolean, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetStruct As New KEYRETURN_STRUCT

        Dim arrMessagesRead As ArrayList = Nothing
        Dim arrMessagesToSend As ArrayList = Nothing
        Dim arrDeleteMessages As ArrayList = Nothing

        ' The logon path skips this refresh and shows the messages as they already stand.
        If Not bFromLogon Then
            GetClerkMessages()
        End If

        Dim frm As New frmClerkMessages(objClerkRec.ClerkID)
        frm.Width = gblOptions.ScreenRect.Width - 80
        ' A value of 0 is passed, so the form is not given a timeout to close after.
        frm.AutoCloseTimeOut = 0 'seconds
        frm.ShowDialog(m_ObjBaseForm)

        'Need to know if the clerk has conumed any of the outstanding messages
        arrMessagesRead = frm.MessagesRead
        arrMessagesToSend = frm.MessagesToSend
        arrDeleteMessages = frm.DeletedMessages
        frm.Dispose() : frm = Nothing


        ' Each read message contributes one StockNetMessageReadLine to a clerk-message response
        ' file with the RED suffix. CloseFile is called even when OpenFile failed.
        If Not arrMessagesRead Is Nothing AndAlso arrMessagesRead.Count > 0 Then
            'Create a file of responses to be sent back
            Dim objFile As New cSalesFileWriter(cSalesFileWriter.eNumType.eClerkMessageResponse, gblOptions.szAppPath, _
                gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "RED")
            If objFile.OpenFile() = True Then
                For Each objMsg As cClerkMsgRec In arrMessagesRead
                    objFile.WriteLine(objMsg.StockNetMessageReadLine)
                Next
            End If
            objFile.CloseFile() : objFile = Nothing
        End If

        If Not arrDeleteMessages Is Nothing AndAlso arrDeleteMessages.Count > 0 Then

            Dim objIRC As New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
            For Each objMsg As cClerkMsgRec In arrDeleteMessages
            Next

            'Get all the online terminals
            Dim objIRCData As New cIRCFile
            Dim objThisEcr As New cECRRec
            ' Every online terminal found is asked to delete the same list. Disconnect runs after
            ' each one whether or not Connect succeeded, and a terminal that cannot be reached is
            ' skipped silently.
            If objIRCData.FindOnlineEcrs(-1, True) = True Then
                Do Until objIRCData.EOF
                    objThisEcr.InitFromIRCDatabase(objIRCData)
                    If objIRC.Connect(objThisEcr, False, 16000) = True Then
                        'Tell this terminal to delete msgs
                        objIRC.DeleteClerkMessages(arrDeleteMessages)
                    End If
                    objIRC.Disconnect()
                    objIRCData.MoveNext()
                Loop
            End If
            objIRCData.Close() : objIRCData = Nothing
        End If

        If Not arrMessagesToSend Is Nothing AndAlso arrMessagesToSend.Count > 0 Then
            ' New messages are queued by copying ClerkMessages\name.Txt to
            ' ClerkMessagesToSend\name.OUT. A missing source file is skipped, and a failed copy is
            ' caught per message, so the rest are still queued.
            For Each objMsg As cClerkMsgRec In arrMessagesToSend
                Try
                    If FileExists(gblOptions.szAppPath & "ClerkMessages\" & objMsg.m_szFileName & ".Txt") = True Then
                        CopyFile(gblOptions.szAppPath & "ClerkMessages\" & objMsg.m_szFileName & ".Txt", gblOptions.szAppPath & "ClerkMessagesToSend\" & objMsg.m_szFileName & ".OUT")
                    End If
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            Next
        End If
        Return objRetStruct
    End Function


    ''' <summary>
    ''' Maps a reservation type to fixed English text that is not passed through cUsrTxt. Any value
    ''' not listed, including new enum members, yields "Unknown".
    ''' </summary>
    Public Function ResStatusString(ByVal eStatus As cTransaction.eNumResType) As String
        Select Case eStatus
            Case cTransaction.eNumResType.eReservationAllocated
                Return "Allocated"
            Case cTransaction.eNumResType.eReservationNoShow
                Return "No Show"
            Case cTransaction.eNumResType.eReservationWalkin
                Return "Walkin"
            Case cTransaction.eNumResType.eReservationsUnallocated
                Return "Unallocated"
            Case cTransaction.eNumResType.eReservationArrived
                Return "Arrived"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Switches the user-interface language, either to the country configured on the function key
    ''' or to one picked from a list. The change itself runs in frmDialogProcess.
    ''' </summary>
    Private Function ChangeLanguage_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, _
                             ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                             ByRef objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, _
                             ByVal objCCTVDevice As cCCTVDevice, ByVal objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty

        Dim objFlag As New cChangeLanguage(objRec)
        'Does this language flag have a language code, if so run it OTF
        Dim eCountry As cUsrTxt.eCountrys = objFlag.m_eCountry


        ' The key has no country set, so the user picks one from the list. Cancelling, or closing
        ' with nothing selected, leaves eUnknown and nothing further happens.
        If eCountry = cUsrTxt.eCountrys.eUnknown Then
            'Get list of countries you can change to
            Dim objList As New frmListSelection
            objList.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", "Language")
            objList.ShowHeaders = True
            objList.ItemPadding(20)

            objList.Title = "Select Language"
            For Each objitem As CustomControl.RoundedListview.RoundedListViewItem In cUsrTxt.GetListItems(False)
                objList.AddItem(objitem)
            Next

            objList.ShowDialog(m_ObjBaseForm)
            If objList.DialogResult = Windows.Forms.DialogResult.OK AndAlso Not objList.SelectedItem Is Nothing Then
                ' The selected item's value is converted straight to the country enum, so the list
                ' items must carry the country number.
                eCountry = CInt(objList.SelectedItem)
            End If
            objList.Dispose() : objList = Nothing
        End If

        If eCountry <> cUsrTxt.eCountrys.eUnknown Then
            Dim frm As New frmDialogProcess(frmDialogProcess.eProcess.eChangeLanguage)
            frm.SetChangeLanguageAttributes(eCountry)
            frm.ShowDialog(m_ObjBaseForm)
            frm.Dispose() : frm = Nothing

            'Need to update the current setttings
            If Me.CurrentMode = EngineEnums.eMode.eSalesMode Then
                SafeInitMainKeyboard(MainKeyboard.KeyboardLevel, True, False, False, objTrans, MainKeyboard.CurrentPage)
                SafeInitJournalLayoutFonts()
                SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.eSalesMode, True, objTrans, False)

                UpdateBusinessDate()
                UpdateThisTerminal()
                UpdateMasterTerminal()
                UpdateReceiptStatus()
                UpdateSerial()
                UpdatePriceLevelStatus(objJournal, objTrans, True, objCurrentClerk, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                UpdateIRCLocation()
                If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.eTerminalPoints Then
                    InitButtonMatrix(NumericKeyboard, True)
                    NumericKeyboard.DrawKeyboard(False, 1, 1)
                End If
            End If
        End If

        Return objRetStruct
    End Function


    ''' <summary>
    ''' Broadcasts a help request over UDP as newline-separated fields: session GUID, prompt, title,
    ''' message-only flag, include-this-terminal flag and source.
    ''' </summary>
    Private Sub SendUDPHelpCall(ByVal szSessionGUID As String, ByVal szPrompt As String, _
                                ByVal szTitle As String, ByVal bMsgOnly As Boolean, _
                                ByVal bIncludeThisTerminal As Boolean, ByVal eSource As cTransItem.eAddSource)

        ' The message-only flag is sent as "1" or "0", but the include flag is concatenated
        ' directly as a Boolean and becomes "True" or "False". The source enum becomes its number,
        ' so a receiver has to parse both forms.
        Dim szMsgOnly As String
        If bMsgOnly = True Then
            szMsgOnly = "1"
        Else
            szMsgOnly = "0"
        End If

        'Build the udp message
        Dim szUdpLine As String = szSessionGUID & vbLf
        szUdpLine &= szPrompt & vbLf
        szUdpLine &= szTitle & vbLf
        szUdpLine &= szMsgOnly & vbLf
        szUdpLine &= bIncludeThisTerminal & vbLf
        szUdpLine &= eSource

        Dim objUDP As cUDPSender

        'Send the request
        objUDP = New cUDPSender(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.eHelpCall, szUdpLine, _
                    gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.mEnableUDPResponse), 11000, 12000)
        ' HelpCall_Function passes False here, so the requesting terminal does not receive its own
        ' call.
        objUDP.SendToAllTerminals = bIncludeThisTerminal 'set this to true to include this terminal
        objUDP.RunJobForTerminals(False, cLog.eLogType.eNone, False)

    End Sub


    ''' <summary>
    ''' Raises a help call and waits modally on frmHelpCall until it is acknowledged, cancelled or
    ''' closed through CloseHelpCall.
    ''' </summary>
    Private Function HelpCall_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty

        ' While a call form is open the field is non-Nothing, so another press does nothing until
        ' the current call ends.
        If Not m_objHelpCall Is Nothing Then
            'Dont let anyone else press the button
        Else

            m_objHelpCall = New frmHelpCall("", cUsrTxt.Txt("Help Requested"))
            m_objHelpCall.ButtonText(1, cUsrTxt.Txt("Cancel"))
            Me.SendUDPHelpCall(m_objHelpCall.SessionGUID, cUsrTxt.Txt("Request From Terminal #1", gblOptions.cThisECR.EcrNo), cUsrTxt.Txt("Assistance Required"), False, False, cTransItem.eAddSource.Manual)
            m_objHelpCall.ShowDialog(m_ObjBaseForm)
            ' Without an acknowledgement, a cancel job carrying only the session GUID is sent so
            ' other terminals can drop the request.
            If m_objHelpCall.HelpCallHasAck = False Then
                'No one ack the assist call, cancel it
                Dim szUdpLine As String = m_objHelpCall.SessionGUID & vbLf
                Me.RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.eHelpCallCancel, szUdpLine, _
                                                          gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.mEnableUDPResponse), False, False, cLog.eLogType.eNone)

            End If

            m_objHelpCall.Dispose()
            ' Clearing the field after Dispose is what allows the next help call and stops
            ' CloseHelpCall from touching a disposed form.
            m_objHelpCall = Nothing
        End If

        Return objRetStruct
    End Function


    ''' <summary>
    ''' Ends a pending help call from outside the modal wait by closing the form with OK. Whether a
    ''' cancel is then broadcast still depends on HelpCallHasAck.
    ''' </summary>
    Public Sub CloseHelpCall()
        If Not m_objHelpCall Is Nothing Then
            m_objHelpCall.CloseForm(DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' Fetches every ledger deposit for the terminal's business date from the server and shows them
    ''' in a selection form. The transaction's refund state is passed along, and it is False when
    ''' there is no transaction.
    ''' </summary>
    Private Function ViewDeposits_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal objTrans As cTransaction) As KEYRETURN_STRUCT
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty
        objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultOK

        'Get the server to show the ledger deposits
        Dim bRefund As Boolean = False
        If Not objTrans Is Nothing Then bRefund = objTrans.RefundFlags.IsRefund
        Dim objLedger As New cPosLinkLedgerDepositRequests(gblOptions.cThisECR, gblOptions.szAppPath, _
                    cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                    cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, _
                    gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objDeposits As cGetLedgerDepositListResult = objLedger.GetLedgerDepositList(gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, _
                                                                gblOptions.cThisECR.BusinessDate.Year, Date.Now.Hour, Date.Now.Minute, enumLedgerDepositListMode.eLookupAll)
        ' A Nothing result with an empty LastException is not treated as an error. The form still
        ' opens, with an empty list.
        If objDeposits Is Nothing Then
            If objLedger.LastException.Length > 0 Then
                objRetStruct.bResetFunctionBarPage = False
                objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetStruct.szText = cUsrTxt.Txt("Failed To Communicate To Server") & " " & objLedger.LastException
            End If

        ElseIf objDeposits.m_eErrorCode = 1 Then
            'Error return
            objRetStruct.bResetFunctionBarPage = False
            objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetStruct.szText = objDeposits.m_szMessage
        End If

        If objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            Dim frm As New frmStockNetSelectLedgerDeposit(0#, 1, gblOptions.cThisECR.BusinessDate.Day, _
                                                          gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, _
                                                          frmStockNetSelectLedgerDeposit.ePrintType.ePrintAllCurrent, bRefund)
            ' The scaled size is only ever widened. With a 1024 working area and an 800 scaled
            ' width the gap of 224 exceeds 60, so the width becomes 964. A scaled width of 1000
            ' leaves a gap of 24, so 1000 is kept.
            Dim objSize As Size = ScaleDimensions(frm.Size, WorkingArea, 0)
            If (WorkingArea.Width - objSize.Width) > 60 Then
                objSize.Width = WorkingArea.Width - 60
            End If
            frm.Size = objSize

            If Not objDeposits Is Nothing Then
                frm.InitList(objDeposits.m_arrRecords)
            Else
                frm.InitList(Nothing)
            End If
            frm.BringToFront()
            frm.ShowDialog(m_ObjBaseForm)
            frm.Dispose() : frm = Nothing
        End If

        objLedger.Dispose() : objLedger = Nothing

        Return objRetStruct
    End Function

    ''' <summary>
    ''' Opens the track-owner change form with the three permission flags from the function key, the
    ''' current clerk and session. The transaction is passed in two argument positions, and the
    ''' result is always ResultOK.
    ''' </summary>
    Private Function ChangeTrackOwner_Function(ByRef objTrans As cTransaction, ByRef objJournal As CustomControl.CustomJournal, ByVal objrec As cFunctionsRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty
        objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim objFlag As New cChangeTrackOwner(objrec)
        Dim frm As New frmChangeTrackOwner(objTrans, objFlag.GetFlag(cChangeTrackOwner.Flags.mChangeOnThisTerminal), _
                objFlag.GetFlag(cChangeTrackOwner.Flags.mChangeOnAnyTerminal), objFlag.GetFlag(cChangeTrackOwner.Flags.mCheckNoItemPunched), _
                objCurrentClerk, objTrans, Me.GetCurrentSession)
        frm.ShowDialog(m_ObjBaseForm)
        frm.Dispose() : frm = Nothing
        Return objRetStruct
    End Function

    ''' <summary>
    ''' Sets screen brightness from the level configured on the key. A level of 1 to 100 is applied
    ''' directly. Anything else, for example 0, 150 or -5, opens the brightness form instead.
    ''' </summary>
    Private Function Brightness_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objRetStruct As New KEYRETURN_STRUCT
        objRetStruct.szJournalText = String.Empty
        objRetStruct.szText = String.Empty
        objRetStruct.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim objFlag As New cBrightNess(objRec)
        Dim iLevel As Integer = 0
        If objFlag.m_iLevel > 0 AndAlso objFlag.m_iLevel <= 100 Then
            iLevel = objFlag.m_iLevel
        End If

        If iLevel > 0 Then
            SetBrightness(iLevel)
            m_iBrightnessLevel = iLevel
        Else
            Dim frm As New frmSetBrightness
            frm.ShowDialog(m_ObjBaseForm)
            ' The level chosen in the form is stored whatever the dialog result, and no
            ' SetBrightness call is made on this path.
            m_iBrightnessLevel = frm.BightnessLevel
            frm.Dispose() : frm = Nothing
        End If

        Return objRetStruct
    End Function

End Class
