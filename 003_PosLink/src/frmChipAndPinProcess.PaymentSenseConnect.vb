' Runs a card terminal transaction or terminal report through the cPaymentSenseRequests cloud
' service and turns the outcomes of several providers into the form's shared m_objResult, which
' carries error code, text, values and log category. The helpers that show dialogs check
' InvokeRequired and re-invoke themselves on the UI thread, because the processing can be called
' from another thread. The prompt helpers instead block their caller on a wait handle until the
' prompt is answered. HandlePaymentSenseConnectComms fetches terminals, picks one, chooses the
' transaction type from m_eMainMode, then hands the reply to HandlePSConnectResult, which ends in
' SetCardResult and closes the form. The Adyen path goes from HandleAdyenConnectResult through
' PrintAdyenConnectData, customer receipt then merchant receipt, to SetCardResult. SetLogId should
' run before any handler, since they log under m_eLogID and m_objResult.m_eLogID.
Imports EposDatabase

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Members"


#End Region

#Region "Payment Process Overrides"

#Region "NM Payment Sense"

    ''' <summary>
    ''' Picks one cloud terminal from a GetTerminals reply and returns it. A single record is
    ''' returned as is. Several records open a list for staff to choose from. Nothing is returned
    ''' when the list is cancelled or not confirmed, and m_objResult is then marked as an error with
    ''' empty text. With zero records the Length = 1 test fails and the list opens empty, so callers
    ''' check for at least one record first.
    ''' </summary>
    Private Function GetPaymentSenseTID(ByVal objTerminalRes As cPaymentSenseRequests.cGetTerminalsResult) As cPaymentSenseRequests.cTerminalRec

        Dim objTerminal As cPaymentSenseRequests.cTerminalRec = Nothing

        ' Off the UI thread, the same method is run again on the UI thread through a delegate, and
        ' its return value is passed back to the caller.
        If InvokeRequired = True Then
            Dim d As New DelegateGetPaymentSenseTID(AddressOf GetPaymentSenseTID)
            Try
                ' Invoke returns Object, so the result is cast back to the record type. If Invoke
                ' throws, the exception is dropped and Nothing is returned, which the caller
                ' treats as no terminal chosen.
                objTerminal = DirectCast(Invoke(d, New Object() {objTerminalRes}), cPaymentSenseRequests.cTerminalRec)
            Catch ex As Exception

            End Try
        Else
            SafeUpdateLabel("Paymentsense Cloud", "Getting Terminal List")
            ' A single terminal needs no choice, so no dialog is shown.
            If objTerminalRes.m_arrRecs.Length = 1 Then
                objTerminal = objTerminalRes.m_arrRecs(0)
            Else

                Dim objSel As New frmListSelection
                objSel.AddCol(1, "XXXXXXXXXXX", cUsrTxt.Txt("Terminal ID"))
                objSel.AddCol(2, "XXXXXXXXXXXX", cUsrTxt.Txt("Status"))
                objSel.SizeToCols(1)
                objSel.ShowHeaders = True
                objSel.Title = cUsrTxt.Txt("Select Device")

                For Each objT As cPaymentSenseRequests.cTerminalRec In objTerminalRes.m_arrRecs
                    Dim obji As New CustomControl.RoundedListview.RoundedListViewItem
                    obji.SetItem(1, 1, objT.m_sztid)
                    obji.SetItem(2, 1, objT.m_szStatus)
                    ' The whole record is stored on the row, so the selection can be read back as
                    ' the terminal record itself rather than as the displayed text.
                    obji.ItemData = objT
                    objSel.AddItem(obji)
                Next

                ' The list closes by itself after the configured dialog timeout, so an unattended
                ' till does not wait for ever. In that case the DialogResult is not OK and the
                ' error branch below runs.
                objSel.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                objSel.ShowDialog(Me)
                If objSel.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The chosen row's stored record becomes the terminal used for the
                    ' transaction.
                    objTerminal = objSel.SelectedItem()
                Else
                    ' The error code is set here with no text. The caller sees Nothing and closes
                    ' the form with Cancel, without showing a message.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = String.Empty
                End If
                ' The selection form is disposed on every path once its result has been read.
                objSel.Dispose()
                objSel = Nothing

            End If
        End If

        Return objTerminal

    End Function

    ''' <summary>
    ''' Same selection flow as GetPaymentSenseTID, but for a Dojo terminal list. One record is
    ''' returned directly, several are offered in a timed list, and a cancel marks m_objResult as an
    ''' error with empty text and returns Nothing.
    ''' </summary>
    Private Function GetDojoTID(ByVal objTerminalRes As cDojoApiRequests.GetTerminalsResult) As cDojoApiRequests.TerminalRec

        Dim objTerminal As cDojoApiRequests.TerminalRec = Nothing

        ' Marshals to the UI thread when called from another thread, returning whatever the
        ' UI-thread call chose.
        If InvokeRequired = True Then
            Dim d As New DelegateGetDoJoTID(AddressOf GetDojoTID)
            Try
                objTerminal = DirectCast(Invoke(d, New Object() {objTerminalRes}), cDojoApiRequests.TerminalRec)
            Catch ex As Exception

            End Try
        Else
            SafeUpdateLabel("Dojo", "Getting Terminal List")
            ' Only an exact count of one skips the list; an empty array opens an empty list.
            If objTerminalRes.m_arrRecs.Length = 1 Then
                objTerminal = objTerminalRes.m_arrRecs(0)
            Else

                Dim objSel As New frmListSelection
                objSel.AddCol(1, "XXXXXXXXXXX", cUsrTxt.Txt("Terminal ID"))
                objSel.AddCol(2, "XXXXXXXXXXXX", cUsrTxt.Txt("Status"))
                objSel.SizeToCols(1)
                objSel.ShowHeaders = True
                objSel.Title = cUsrTxt.Txt("Select Device")

                For Each objT As cDojoApiRequests.TerminalRec In objTerminalRes.m_arrRecs
                    Dim obji As New CustomControl.RoundedListview.RoundedListViewItem
                    obji.SetItem(1, 1, objT.m_sztid)
                    obji.SetItem(2, 1, objT.m_szStatus)
                    obji.ItemData = objT
                    objSel.AddItem(obji)
                Next

                objSel.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                objSel.ShowDialog(Me)
                If objSel.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The row's ItemData holds the TerminalRec added below, so the cast succeeds
                    ' for any selected row.
                    objTerminal = DirectCast(objSel.SelectedItem(), cDojoApiRequests.TerminalRec)
                Else
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = String.Empty
                End If
                objSel.Dispose()
                objSel = Nothing

            End If
        End If

        Return objTerminal

    End Function

    ''' <summary>
    ''' Chooses a GuestPay device from the applicable-devices reply. Rows show serial number and
    ''' name instead of terminal id and status. A single device is returned without a dialog, and a
    ''' cancelled list records an error and returns Nothing.
    ''' </summary>
    Private Function GetGuestPayDeviceTID(ByVal objTerminalRes As cGuestPayRequests.GetApplicableDevicesResult) As cGuestPayRequests.GuestPayDevice

        Dim objDevice As cGuestPayRequests.GuestPayDevice = Nothing

        If InvokeRequired = True Then
            Dim d As New DelegateGetGuestPayDeviceTID(AddressOf GetGuestPayDeviceTID)
            Try
                objDevice = DirectCast(Invoke(d, New Object() {objTerminalRes}), cGuestPayRequests.GuestPayDevice)
            Catch ex As Exception

            End Try
        Else
            SafeUpdateLabel("GuestPay", "Getting Applicable Devices List")
            ' The device collection is counted with Count rather than Length, and exactly one
            ' device is taken without asking.
            If objTerminalRes.m_arrGuestPayDevices.Count = 1 Then
                objDevice = objTerminalRes.m_arrGuestPayDevices(0)
            Else

                Dim objSel As New frmListSelection
                objSel.AddCol(1, "XXXXXXXXXXXXX", cUsrTxt.Txt("Terminal ID"))
                objSel.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Description"))
                objSel.ShowHeaders = True
                objSel.Title = cUsrTxt.Txt("Select Device")

                For Each objD As cGuestPayRequests.GuestPayDevice In objTerminalRes.m_arrGuestPayDevices
                    Dim obji As New CustomControl.RoundedListview.RoundedListViewItem
                    obji.SetItem(1, 1, objD.SerialNumber)
                    obji.SetItem(2, 1, objD.Name)
                    ' The device object travels with its row, so the selection returns it
                    ' directly.
                    obji.ItemData = objD
                    objSel.AddItem(obji)
                Next

                objSel.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                objSel.ShowDialog(Me)
                If objSel.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' Any result other than OK, including the auto-close on timeout, falls to the
                    ' error branch instead.
                    objDevice = DirectCast(objSel.SelectedItem(), cGuestPayRequests.GuestPayDevice)
                Else
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = String.Empty
                End If
                objSel.Dispose()
                objSel = Nothing

            End If
        End If

        Return objDevice

    End Function

    ''' <summary>
    ''' Finds the GuestPay transactions this refund can go back to and returns the one to refund
    ''' against. Nothing is returned when none is refundable or the choice is cancelled, and in both
    ''' cases m_objResult records the error. For each allowed refund media it asks the service for
    ''' the maximum refundable amount.
    ''' </summary>
    Private Function SelectRefundReference(ByVal objTrans As cTransaction, ByVal dValue As Decimal) As cGuestPayRequests.GuestPayMaxRefundAmount

        Dim objRefund As cGuestPayRequests.GuestPayMaxRefundAmount = Nothing

        If InvokeRequired = True Then
            ' Re-runs on the UI thread with both arguments when called from another thread.
            Dim d As New DelegateSelectRefundReference(AddressOf SelectRefundReference)
            Try
                objRefund = DirectCast(Invoke(d, New Object() {objTrans, dValue}), cGuestPayRequests.GuestPayMaxRefundAmount)
            Catch ex As Exception

            End Try
        Else
            Dim arrRefunds As New ArrayList
            ' Only the medias listed as allowed for the refund on the transaction are candidates.
            Dim arrMedias As ArrayList = objTrans.RefundFlags.AllowedMedias
            ' Keyed by reference, so each reference adds at most one entry. This also keeps
            ' Hashtable.Add from meeting a duplicate key.
            Dim objDone As New Hashtable

            SafeUpdateLabel("GuestPay", "Getting Available Refund Transactions")

            If arrMedias.Count > 0 Then
                For Each objMedia As cTransaction.cRefundMediaRec In arrMedias
                    ' A media qualifies when it is a credit card, uses this form's media number
                    ' m_lMediaNo, and its reference is not yet in the list. For example, medias
                    ' with references A, A and B put A in the list once, if A has a refundable
                    ' amount.
                    If objMedia.m_eMediaType = cMediaRec.eNumMediaTypes.eCreditCard AndAlso objMedia.m_lMediaNo = m_lMediaNo AndAlso objDone.ContainsKey(objMedia.m_szReference) = False Then
                        ' One service call per qualifying media record, made on the calling thread
                        ' while the status label shows progress.
                        Dim objMax As cGuestPayRequests.GetMaxRefundAmountResult = m_objGuestPay.GetMaxRefundAmount(objMedia.m_szReference)
                        ' Only references with a reply and a refundable amount above zero are
                        ' kept. A reference whose amount is zero is not put in objDone, so a later
                        ' media with that reference is queried again.
                        If objMax.m_objGuestPayMaxRefundAmount Is Nothing = False AndAlso objMax.m_objGuestPayMaxRefundAmount.Amount > 0 Then
                            arrRefunds.Add(objMax.m_objGuestPayMaxRefundAmount)
                            objDone.Add(objMedia.m_szReference, objMedia.m_szReference)
                        End If
                    End If
                Next
            End If

            If arrRefunds.Count > 0 Then
                ' One candidate is refunded against without asking. For example, if only reference
                ' A reports 5.00 refundable, A is returned and no list is shown.
                If arrRefunds.Count = 1 Then
                    objRefund = DirectCast(arrRefunds(0), cGuestPayRequests.GuestPayMaxRefundAmount)
                Else

                    Dim objSel As New frmListSelection
                    objSel.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Transaction Id"))
                    objSel.AddCol(2, "XXXXXX", cUsrTxt.Txt("Value"))
                    objSel.ShowHeaders = True
                    objSel.Title = cUsrTxt.Txt("Select Refund Reference")

                    ' objRefund doubles as the loop variable. After the loop it still holds the
                    ' last row's entry, so it is cleared below to make a cancelled list return
                    ' Nothing.
                    For Each objRefund In arrRefunds
                        Dim obji As New CustomControl.RoundedListview.RoundedListViewItem
                        obji.SetItem(1, 1, objRefund.TransactionId)
                        ' The Value column shows the maximum refundable amount formatted by
                        ' FormatVal, not the amount being refunded now.
                        obji.SetItem(2, 1, FormatVal(objRefund.Amount))
                        obji.ItemData = objRefund
                        objSel.AddItem(obji)
                    Next
                    objRefund = Nothing

                    objSel.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

                    objSel.ShowDialog(Me)
                    If objSel.DialogResult = Windows.Forms.DialogResult.OK Then
                        objRefund = DirectCast(objSel.SelectedItem(), cGuestPayRequests.GuestPayMaxRefundAmount)
                    Else
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = String.Empty
                    End If
                    objSel.Dispose()
                    objSel = Nothing

                End If
            Else
                ' No medias, or none with a positive refundable amount, ends with this error text
                ' and no dialog.
                objRefund = Nothing
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = "No References To Refund"
            End If
        End If

        Return objRefund

    End Function

    ''' <summary>
    ''' Sends one text message to a terminal at szIP on OCIUS_TRANS_PORT and returns the reply
    ''' packet result. szMsg is sent with CRLF appended, and the call waits up to iTimeOut for the
    ''' answer.
    ''' </summary>
    Private Function SendMessage(ByVal szMsg As String, ByVal iTimeOut As Integer, ByVal szIP As String, ByVal szMessage As String) As EposComms.cSimpleTCPClient.cGetPacketResult

        Dim objClient As New EposComms.cSimpleTCPClient

        ' A status label is shown only when a message is supplied; an empty szMessage sends
        ' silently.
        If szMessage.Length > 0 Then
            SafeUpdateLabel("Status", szMessage)
        End If

        Dim objReply As EposComms.cSimpleTCPClient.cGetPacketResult

        ' If the connection fails, no send is attempted and a new result is returned carrying
        ' eConnectFailed, so callers check the error code rather than getting an exception.
        If objClient.Connect(szIP, OCIUS_TRANS_PORT).m_bError = False Then
            objReply = objClient.SendAndGetReply(szMsg & vbCrLf, iTimeOut)
        Else
            objReply = New EposComms.cSimpleTCPClient.cGetPacketResult
            objReply.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.eConnectFailed
        End If

        ' The client is closed whether or not the connect succeeded, so each call uses its own
        ' short-lived connection.
        objClient.Close()
        objClient = Nothing

        Return objReply

    End Function

    ''' <summary>
    ''' Maps the configured EFT system to the log category its messages are written under, and
    ''' copies it onto the result. Several systems share the generic eEFT category, as does any
    ''' value not listed. For example, both eTeya and eTeyaConnect log as eTeya.
    ''' </summary>
    Private Sub SetLogId()

        Select Case m_eEFTType
            Case cEFTDevices.eEFTSystem.ePaymentSenseConnect
                m_eLogID = cLog.eLogType.ePaymentSense
            Case cEFTDevices.eEFTSystem.ePaymentSense
                m_eLogID = cLog.eLogType.ePaymentSense
            Case cEFTDevices.eEFTSystem.eGuestPay
                m_eLogID = cLog.eLogType.eGuestPay
            Case cEFTDevices.eEFTSystem.eTyro
                m_eLogID = cLog.eLogType.eTyro
            Case cEFTDevices.eEFTSystem.eVerifone
                m_eLogID = cLog.eLogType.eVerifone
            Case cEFTDevices.eEFTSystem.eAdyen
                m_eLogID = cLog.eLogType.eAdyen
            Case cEFTDevices.eEFTSystem.eOcius
                m_eLogID = cLog.eLogType.eOcius
            Case cEFTDevices.eEFTSystem.eElavon
                m_eLogID = cLog.eLogType.eElavon
            Case cEFTDevices.eEFTSystem.eZettle
                m_eLogID = cLog.eLogType.eZettle
            Case cEFTDevices.eEFTSystem.eSquare
                m_eLogID = cLog.eLogType.eSquare
            Case cEFTDevices.eEFTSystem.eDojo
                m_eLogID = cLog.eLogType.eDojo
            Case cEFTDevices.eEFTSystem.eManual
                m_eLogID = cLog.eLogType.eEFT
            Case cEFTDevices.eEFTSystem.eIntegratedPDQ
                m_eLogID = cLog.eLogType.eEFT
            Case cEFTDevices.eEFTSystem.eCommidea
                m_eLogID = cLog.eLogType.eEFT
            Case cEFTDevices.eEFTSystem.eStandalone
                m_eLogID = cLog.eLogType.eEFT
            Case cEFTDevices.eEFTSystem.eCardSave
                m_eLogID = cLog.eLogType.eEFT
            Case cEFTDevices.eEFTSystem.eChipDNA
                m_eLogID = cLog.eLogType.eEFT
            Case cEFTDevices.eEFTSystem.eTeya
                m_eLogID = cLog.eLogType.eTeya
            Case cEFTDevices.eEFTSystem.eSumUp
                m_eLogID = cLog.eLogType.eSumUp
            Case cEFTDevices.eEFTSystem.eTeyaConnect
                m_eLogID = cLog.eLogType.eTeya
            Case cEFTDevices.eEFTSystem.eWorldPay
                m_eLogID = cLog.eLogType.eEFT
            Case Else
                m_eLogID = cLog.eLogType.eEFT
        End Select

        ' SetCardResult logs under m_objResult.m_eLogID while the error paths log under m_eLogID,
        ' so both must hold the same value before a handler runs.
        m_objResult.m_eLogID = m_eLogID

    End Sub

    ''' <summary>
    ''' Drives one cloud terminal operation from configuration through to the result. It builds the
    ''' request object, gets the terminal list, picks a terminal, then runs the operation chosen by
    ''' m_eMainMode: verification, pre-auth, sale, refund, completion or report. Each failure leaves
    ''' m_objResult as eError with text on the label and an OK button, except a cancelled terminal
    ''' choice, which closes the form. Success closes the form through SetCardResult or after the
    ''' report.
    ''' </summary>
    Private Sub HandlePaymentSenseConnectComms()
        Dim eType As cPaymentSenseRequests.eTransType

        ' Connection settings (URL, timeout, API key, installer id) come from the configured cloud
        ' interface. Location, company code and version string are added to the request object,
        ' which is kept in m_objPaySenseConnectRequest.
        Dim objPaySenseConnect As cInterfaces.cPaymentSenseCloud = DirectCast(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePaySenseCloud), cInterfaces.cPaymentSenseCloud)
        m_objPaySenseConnectRequest = New cPaymentSenseRequests(m_objEcr, m_szAppPath, objPaySenseConnect.URL, objPaySenseConnect.TimeOut, objPaySenseConnect.APIKey, m_szLocation, cGlobalOptions.GetOption.CompanyCode, mainModule.gblOptions.szVersionString, objPaySenseConnect.InstallerId)

        ' The configured TerminalID is passed to the lookup. The failure text below reads as a
        ' list failure when it is empty and as a single-terminal failure otherwise.
        Dim objTerminalRes As cPaymentSenseRequests.cGetTerminalsResult = m_objPaySenseConnectRequest.GetTerminals(m_objDevice.TerminalID)
        If objTerminalRes.m_bError = False Then

            If objTerminalRes.m_arrRecs Is Nothing = False Then
                If objTerminalRes.m_arrRecs.Length > 0 Then

                    Dim objTerminal As cPaymentSenseRequests.cTerminalRec = Nothing

                    ' One terminal is used directly; the selection dialog is only reached with two
                    ' or more.
                    If objTerminalRes.m_arrRecs.Length = 1 Then
                        objTerminal = objTerminalRes.m_arrRecs(0)
                    Else

                        objTerminal = GetPaymentSenseTID(objTerminalRes)

                    End If

                    ' Nothing here means the selection was cancelled, timed out or could not be
                    ' shown.
                    If objTerminal Is Nothing = False Then

                        ' Cashback and tips are zeroed before any operation, so every
                        ' DoTransaction call in this method sends zero cashback.
                        m_dCashBackAmount = 0
                        m_dTipsAmount = 0

                        Select Case m_eMainMode
                            Case cChipAndPin.enumChipPinMode.eGetTokenVerificationOnly
                                ' Card verification and pre-auth are refused in refund mode with a
                                ' visible message. No request is sent.
                                If m_bIsRefund = False Then
                                    eType = cPaymentSenseRequests.eTransType.eAccountVerification

                                    SafeUpdateLabel("Paymentsense Cloud", "Starting Transaction")

                                    Dim objT As cPaymentSenseRequests.cDoTransactionResult = m_objPaySenseConnectRequest.DoTransaction(objTerminal.m_sztid, m_dAmountToProcess, m_dCashBackAmount, eType, objTerminal.m_szCurrency, m_bCNP)
                                    HandlePSConnectResult(objT)
                                Else
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = cUsrTxt.Txt("Not Allowed In Refund Mode")
                                    SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud"), m_objResult.ErrorText)
                                    SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
                                End If

                            Case cChipAndPin.enumChipPinMode.eGetTokenWithValue
                                If m_bIsRefund = False Then
                                    eType = cPaymentSenseRequests.eTransType.ePreAuth

                                    SafeUpdateLabel("Paymentsense Cloud", "Starting Transaction")

                                    Dim objT As cPaymentSenseRequests.cDoTransactionResult = m_objPaySenseConnectRequest.DoTransaction(objTerminal.m_sztid, m_dAmountToProcess, m_dCashBackAmount, eType, objTerminal.m_szCurrency, m_bCNP)
                                    HandlePSConnectResult(objT)
                                Else
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = cUsrTxt.Txt("Not Allowed In Refund Mode")
                                    SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud"), m_objResult.ErrorText)
                                    SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
                                End If

                            Case cChipAndPin.enumChipPinMode.eTransaction
                                ' Defaults mean a plain sale or refund sends an empty token and
                                ' zero authorised value.
                                Dim szToken As String = ""
                                Dim dAuthVal As Double = 0

                                If m_objGotCardDetails Is Nothing = False Then
                                    szToken = m_objGotCardDetails.Token
                                    dAuthVal = m_objGotCardDetails.AuthVal
                                    ' Card details from an earlier step with a token make this a
                                    ' completion of that pre-auth, using its authorised value.
                                    ' Completion is refused for refunds, and setting the error
                                    ' code stops the send below.
                                    If szToken.Length > 0 Then
                                        eType = cPaymentSenseRequests.eTransType.eCompletion
                                        If IsRefundType = True Then
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Not Allowed In Refund Mode")
                                            SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud"), m_objResult.ErrorText)
                                            SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
                                        End If
                                    End If
                                End If

                                ' Sending only goes ahead while the error code is still eNone.
                                ' This relies on m_objResult entering this method with no error
                                ' recorded.
                                If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNone Then

                                    ' When no completion was set up, the transaction becomes a
                                    ' refund or a sale according to IsRefundType.
                                    If eType = cPaymentSenseRequests.eTransType.UnKnown Then
                                        If IsRefundType = True Then
                                            eType = cPaymentSenseRequests.eTransType.eRefund
                                        Else
                                            eType = cPaymentSenseRequests.eTransType.eSale
                                        End If
                                    End If

                                    ' POS prompts run only for card-present sales. Refunds,
                                    ' completions and card-not-present sales skip them.
                                    If eType = cPaymentSenseRequests.eTransType.eSale AndAlso m_bCNP = False Then
                                        DoPosPrompts()
                                    End If

                                    SafeClearOciusButtons()

                                    SafeUpdateLabel("Paymentsense Cloud", "Starting Transaction")

                                    ' The terminal's own currency is used. Token and authorised
                                    ' value are only non-empty for a completion.
                                    Dim objT As cPaymentSenseRequests.cDoTransactionResult = m_objPaySenseConnectRequest.DoTransaction(objTerminal.m_sztid, m_dAmountToProcess, m_dCashBackAmount, eType, objTerminal.m_szCurrency, m_bCNP, szToken, dAuthVal)

                                    HandlePSConnectResult(objT)

                                End If

                            Case cChipAndPin.enumChipPinMode.eEFTReport

                                Dim szType As String = String.Empty

                                ' Maps the requested report to the text type the service expects.
                                ' Any other value leaves szType empty and ends in the Unknown
                                ' Report error.
                                Select Case m_ePaySenseReports
                                    Case ePaySenseReports.eBanking
                                        szType = "BANKING"
                                    Case ePaySenseReports.eEod
                                        szType = "END_OF_DAY"
                                    Case ePaySenseReports.eXbal
                                        szType = "X_BALANCE"
                                    Case ePaySenseReports.eZbal
                                        szType = "Z_BALANCE"
                                End Select


                                If szType.Length > 0 Then
                                    SafeUpdateLabel("Paymentsense Cloud", "Starting Report")

                                    Dim objT As cPaymentSenseRequests.cDoReportResult

                                    objT = m_objPaySenseConnectRequest.DoReport(objTerminal.m_sztid, szType)

                                    If objT.m_bError = False Then
                                        ' Only the result COMPLETED counts as success. Any other
                                        ' result string is shown as the error text.
                                        If objT.m_szreportResult = "COMPLETED" Then

                                            ' Without a report view, nothing is drawn or spooled,
                                            ' but the report is still announced as complete and
                                            ' the form closes with OK.
                                            If m_objReportView Is Nothing = False Then
                                                Dim ReportFont As String = cGlobalOptions.GetOption.m_ReportFontName
                                                m_objReportView.ClearReport()

                                                Dim szLine() As String
                                                Dim objCols() As Boolean
                                                Dim szChar As Single

                                                ' The measured width of this sample string, in
                                                ' regular style, is used as the single column width
                                                ' for every body line of the report.
                                                szChar = m_objReportView.GetCharWidth("XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", objFontStyle:=System.Drawing.FontStyle.Regular)

                                                szLine = {"Payment Sense Report"}
                                                ' The heading uses a fixed width of 400 at size 10
                                                ' in bold; body lines switch to szChar width at size
                                                ' 8.
                                                m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 400, , 10, ReportFont))
                                                m_objReportView.AddLine(szLine, , 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eBold)

                                                ' Each receipt line is drawn according to its type.
                                                ' TEXT prints its value, LINE_SEPARATOR_DOUBLE draws
                                                ' a bold underline, TICKET_FEED adds a blank line,
                                                ' and any other type is skipped.
                                                For Each objL As cPaymentSenseRequests.cReceiptLine In objT.m_arrReportLines
                                                    Select Case objL.m_szType
                                                        Case "TEXT"
                                                            szLine = {objL.m_szValue}
                                                            m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, szChar, , 8, ReportFont))
                                                            m_objReportView.AddLine(szLine, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal)
                                                        Case "LINE_SEPARATOR_DOUBLE"
                                                            objCols = {True}
                                                            m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, szChar, , 8, ReportFont))
                                                            m_objReportView.AddUnderLine(objCols, ReportFont, 8, System.Drawing.FontStyle.Bold, True)
                                                        Case "TICKET_FEED"
                                                            szLine = {String.Empty}
                                                            m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, szChar, , 8, ReportFont))
                                                            m_objReportView.AddLine(szLine, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal)
                                                    End Select
                                                Next

                                                ' The view is repainted and then turned into a print
                                                ' document for the current clerk. It is saved to the
                                                ' spooler as an EFT report under the type name the
                                                ' service returned.
                                                m_objReportView.SafeInvalidate()
                                                Dim objP As New cPrintDocument
                                                cPrinting.CreatePrintDoc(objP, m_objReportView, m_objClerk)
                                                objP.SaveToSpooler(m_szAppPath, mainModule.gblOptions.cThisECR, cPrintDocument.eSpooledReportType.eEFTReport, objT.m_szReportType, m_objClerk)
                                            End If

                                            SafeUpdateLabel("Paymentsense Cloud", cUsrTxt.Txt("Report Complete"))

                                            CloseForm(Windows.Forms.DialogResult.OK)

                                        Else
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objT.m_szreportResult
                                            SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud"), m_objResult.ErrorText)
                                            SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
                                        End If
                                    Else
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = objT.m_szError
                                        SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud Error"), m_objResult.ErrorText)
                                        SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
                                    End If
                                Else
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = "Unknown Report"
                                    SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud Error"), m_objResult.ErrorText)
                                    SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
                                End If

                            Case Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Not Supported"
                                SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud Error"), m_objResult.ErrorText)
                                SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)

                        End Select
                    Else
                        ' No terminal was chosen, so the form closes with Cancel and no message.
                        ' Any error text from the selection stays empty.
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        CloseForm(Windows.Forms.DialogResult.Cancel)
                    End If

                Else
                    ' Reached when the reply has no error flag but carries no records, or a
                    ' Nothing record array.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError

                    If m_objDevice.TerminalID.Length = 0 Then
                        m_objResult.ErrorText = "Failed To Get PDQ Terminal List"
                    Else
                        m_objResult.ErrorText = "Failed To Get PDQ Terminal"
                    End If
                    SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud Error"), m_objResult.ErrorText)
                    SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
                End If
            Else
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError

                If m_objDevice.TerminalID.Length = 0 Then
                    m_objResult.ErrorText = "Failed To Get PDQ Terminal List"
                Else
                    m_objResult.ErrorText = "Failed To Get PDQ Terminal"
                End If
                SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud Error"), m_objResult.ErrorText)
                SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
            End If

        Else
            ' The service reported a failure, and its own error text is shown.
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = objTerminalRes.m_szError
            SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud Error"), m_objResult.ErrorText)
            SafeShowOKButton(frmOkCancel.eButtonsShown.eOKOnly)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Shows the numeric keypad and returns its result once the entry is finished. A fresh result
    ''' object, sized from the form and keypad, is created before the keypad appears. Wait holds the
    ''' caller until the entry completes, and the display label is then hidden.
    ''' </summary>
    Private Function ShowKeyPadPrompt(ByVal iDp As Integer, ByVal iMaxEntryLength As Integer, ByVal iMaxValue As Integer, ByVal szTitle As String, ByVal iTimeOut As Integer) As KeyPadDialogResult
        m_objKeyPadResult = New KeyPadDialogResult(Me.Size, KeyPadControl1.Size)
        SafeShowKeypad(iDp, iMaxEntryLength, iMaxValue, szTitle, iTimeOut)
        m_objKeyPadResult.Wait()
        SafeSetControlVisible(lblDisplay, False)

        Return m_objKeyPadResult
    End Function

    Private Function ShowButtonPrompt(ByVal szTitle As String, ByVal szLabelText As String, ByVal iTimeOut As Integer, ByVal eDefaultButton As eButtonSelected, ByVal ParamArray arrButtons() As String) As eButtonSelected
        ' The event is created before the prompt is shown, so an answer that arrives straight away
        ' still finds the handle to signal.
        m_objButtonPromptWait = New Threading.AutoResetEvent(False)
        SafeShowButtonPrompt(szTitle, szLabelText, iTimeOut, eDefaultButton, arrButtons)
        ' Waits with no timeout of its own until the event is set. The answer is then read from
        ' m_eSelectedButtonPrompt, so that field must be written before the event is set.
        m_objButtonPromptWait.WaitOne()
        ' The handle is closed and cleared once the prompt is answered, so each prompt uses its
        ' own event.
        m_objButtonPromptWait.Close()
        m_objButtonPromptWait = Nothing

        Return m_eSelectedButtonPrompt
    End Function

    Private Function ShowAlphaPrompt(ByVal szTitle As String, ByVal szLabelText As String, ByVal iTimeOut As Integer, ByVal iMaxValueLength As Integer) As String
        ' Cleared first so that a prompt ending without an entry returns an empty string rather
        ' than an earlier answer.
        m_szSelectedReturnValue = ""
        ' Shares m_objButtonPromptWait with ShowButtonPrompt, so only one of these prompts can be
        ' waiting at a time; a second would replace the handle the first is waiting on.
        m_objButtonPromptWait = New Threading.AutoResetEvent(False)
        SafeShowAlphaPrompt(szTitle, szLabelText, iTimeOut, iMaxValueLength)
        m_objButtonPromptWait.WaitOne()
        m_objButtonPromptWait.Close()
        m_objButtonPromptWait = Nothing
        ' After the entry, the second title line is cleared and the form is moved back to its
        ' original location.
        Title2 = ""
        SafeSetOrigLocation()
        Return m_szSelectedReturnValue
    End Function

    ''' <summary>
    ''' A Paymentsense Cloud outcome: an error or a declined card is shown with an OK button, a
    ''' timed out transaction asks staff to check the PDQ, and a successful one fills the result
    ''' and closes the form.
    ''' </summary>
    Private Sub HandlePSConnectResult(ByVal objRes As cPaymentSenseRequests.cDoTransactionResult)
        ' A timeout is tested before the error flag, so a timed-out transaction offers the
        ' check-transaction button even if m_bError is set. m_objResult is left untouched in that
        ' case.
        If objRes.m_szTransactionResult = "TIMED_OUT" Then
            SafeShowCheckTransactionButton()
        ElseIf objRes.m_bError OrElse objRes.m_szTransactionResult <> "SUCCESSFUL" Then
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            ' The service's error text is preferred. When it is empty, the transaction result
            ' string itself becomes the message.
            m_objResult.ErrorText = If(objRes.m_szError.Length > 0, objRes.m_szError, objRes.m_szTransactionResult)
            SafeUpdateLabel(cUsrTxt.Txt("Paymentsense Cloud"), m_objResult.ErrorText)
            SafeShowOKButton(20)
            cLog.Log(m_szAppPath, m_eLogID, "Paymentsense Error: " & m_objResult.ErrorText)
        Else
            ' A SUCCESSFUL result records the amounts, auth code, transaction id, card scheme and
            ' masked card number, and SetCardResult closes the form.
            SetCardResult(objRes.m_damountTotal, objRes.m_damountCashback, objRes.m_damountGratuity, objRes.m_szauthCode, objRes.m_szTransactionId, objRes.CardSchemeName, objRes.m_szprimaryAccountNumber)
        End If
    End Sub

    ''' <summary>
    ''' A Dojo outcome: captured (or, for a pre-auth, authorised) with a successful payment fills
    ''' the result, the payment intent's id becoming the token, and closes the form; anything else
    ''' is shown with an OK button.
    ''' </summary>
    Private Sub HandleDojoResult(ByVal objRes As cDojoApiRequests.DoTransactionResult)
        Dim bOK As Boolean = False
        ' The reply must have no error, a payment intent and a terminal session. The session
        ' status must be Captured or Authorized, and the payment details message must be
        ' SUCCESSFUL.
        If Not objRes.m_bError AndAlso objRes.m_objPaymentIntent IsNot Nothing AndAlso objRes.m_objTerminalSession IsNot Nothing Then
            Select Case objRes.m_objTerminalSession.m_eStatus
                Case cDojoApiRequests.StatusRec.enumStatus.Captured, cDojoApiRequests.StatusRec.enumStatus.Authorized
                    bOK = objRes.m_objPaymentIntent.m_objPaymentDetailds.m_szMessage = "SUCCESSFUL"
            End Select
        End If
        If bOK Then
            With objRes.m_objPaymentIntent
                ' The token is stored before SetCardResult, because that method closes the form.
                m_objResult.Token = .m_szId
                SetCardResult(CDbl(.m_objTotalAmount.m_dAmount), CDbl(.m_objCashBackAmount.m_dAmount), CDbl(.m_objTipsAmount.m_dAmount), .m_objPaymentDetailds.m_szAuthCode, .m_objPaymentDetailds.m_szTransactionId, .m_objPaymentDetailds.m_szcardtype, .m_objPaymentDetailds.m_szcardnumber)
            End With
        Else
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = objRes.m_szError
            ' With no error text, the session status name becomes the message. For example, a
            ' Captured session whose message is not SUCCESSFUL shows Captured.
            If m_objResult.ErrorText.Length = 0 AndAlso objRes.m_objTerminalSession IsNot Nothing Then m_objResult.ErrorText = objRes.m_objTerminalSession.m_eStatus.ToString()
            SafeUpdateLabel(cUsrTxt.Txt("Dojo Error"), m_objResult.ErrorText)
            SafeShowOKButton(20)
            cLog.Log(m_szAppPath, m_eLogID, "Dojo Error: " & m_objResult.ErrorText)
        End If
    End Sub

    ''' <summary>
    ''' An Adyen outcome: an error is shown with an OK button; a payment goes on to its customer
    ''' receipt, asked for when the device prompts for it.
    ''' </summary>
    Private Sub HandleAdyenConnectResult(ByVal objRes As cAdyenRequests.cDoTransactionResult)
        ' The response is kept in m_AdyenObjResp for every outcome, including errors.
        m_AdyenObjResp = objRes
        If objRes.m_bError Then
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = objRes.m_szError
            SafeUpdateLabel(cUsrTxt.Txt("Adyen Cloud Error"), m_objResult.ErrorText)
            SafeShowOKButton(20)
            cLog.Log(m_szAppPath, m_eLogID, "Adyen Error: " & m_objResult.ErrorText)
        ElseIf m_objDevice.PromptForEFTCustomerReceipt Then
            SafeShowPrintCustomerReceipt("Adyen", eEnumButtonAction.ePrintCustomerReceipt)
        Else
            PrintAdyenConnectData(objRes, cAdyenRequests.enumReceiptType.eTransactionResult, cAdyenRequests.enumReceiptType.eCustomer)
        End If
    End Sub

    ''' <summary>
    ''' Prints an Adyen receipt (eReceipt: customer or merchant, enon for none) and moves on from
    ''' the stage just answered: after the customer receipt (eTransactionResult) comes the merchant
    ''' one, asked for when the device prompts for it; after the merchant one (eCustomer) the
    ''' payment is recorded and the form closes.
    ''' </summary>
    Private Sub PrintAdyenConnectData(ByVal objRes As cAdyenRequests.cDoTransactionResult, ByVal eStage As cAdyenRequests.enumReceiptType, ByVal eReceipt As cAdyenRequests.enumReceiptType)
        Dim arrLines As cAdyenRequests.cReceiptLine() = Nothing
        ' A receipt type other than customer or merchant selects no lines, so nothing prints but
        ' the stage logic below still runs. The printed flags are set when the type is chosen,
        ' even if the response carries no lines for it.
        Select Case eReceipt
            Case cAdyenRequests.enumReceiptType.eCustomer
                arrLines = objRes.m_arrCustomerReceiptLines
                m_bCustomerReceiptPrinted = True
            Case cAdyenRequests.enumReceiptType.eMerchant
                arrLines = objRes.m_arrMerchantReceiptLines
                m_bMerchantReceiptPrinted = True
        End Select
        If arrLines IsNot Nothing Then
            Dim objDoc As New cPrintDocument
            objDoc.DocDesc = "Adyen EFT Receipt"
            objDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
            objDoc.SendLogo = False
            For Each objReceiptLine As cAdyenRequests.cReceiptLine In arrLines
                Dim objLine As New cPrintDocLine
                ' Title and value are joined into one left-justified line, keeping each receipt
                ' line's width, height, bold and underline settings.
                objLine.AddLine(objReceiptLine.m_szTitle & objReceiptLine.m_szValue, cPrintDocLine.enumJustify.eLeft, objReceiptLine.m_bdblWidth, objReceiptLine.m_bdbldblHeight, objReceiptLine.m_bBold, False, objReceiptLine.m_bUnderline, cPrintDocLine.eTemplateLineType.eNone)
                objDoc.AddLine = objLine
            Next
            objDoc.PrintOnThread(m_szAppPath, gblOptions.cThisECR)
        End If

        ' Worked example with neither prompt enabled: the first call (eTransactionResult,
        ' eCustomer) prints the customer copy. It then calls itself with (eCustomer, eMerchant),
        ' which prints the merchant copy and, since the stage is no longer eTransactionResult,
        ' records the payment once.
        If eStage = cAdyenRequests.enumReceiptType.eTransactionResult Then
            If m_objDevice.PromptForEFTMerchantReceipt Then
                SafeShowPrintMerchantReceipt("Adyen", eEnumButtonAction.ePrintMerchantReceipt)
            Else
                PrintAdyenConnectData(objRes, cAdyenRequests.enumReceiptType.eCustomer, cAdyenRequests.enumReceiptType.eMerchant)
            End If
        Else
            SetCardResult(objRes.m_damountTotal, objRes.m_damountCashback, objRes.m_damountGratuity, objRes.m_szauthCode, objRes.m_szTransactionId, objRes.CardSchemeName, objRes.m_szCardNo)
        End If
    End Sub

    ''' <summary>
    ''' Records a card payment the terminal took (dTotal authorised, cashback and gratuity in it)
    ''' in the result, negative for a refund, and closes the form.
    ''' </summary>
    Private Sub SetCardResult(ByVal dTotal As Double, ByVal dCashBack As Double, ByVal dGratuity As Double, ByVal szAuthCode As String, ByVal szTransRef As String, ByVal szCardType As String, ByVal szMaskedCardNo As String)
        ' A refund makes every stored amount negative and a sale makes it positive, whatever sign
        ' the terminal sent. For example, 12.50 on a refund is stored as -12.50, and -12.50 on a
        ' sale as 12.50.
        Dim iSign As Integer = If(IsRefundType, -1, 1)
        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
        m_objResult.ErrorText = "OK"
        m_objResult.m_dValue = Math.Abs(dTotal) * iSign
        ' The authorised value is always set equal to the recorded value, including its sign.
        m_objResult.m_dAuthedValue = m_objResult.m_dValue
        m_objResult.m_dCashBackTotal = Math.Abs(dCashBack) * iSign
        m_objResult.m_dGratuityTotal = Math.Abs(dGratuity) * iSign
        m_objResult.AuthCode = szAuthCode
        m_objResult.TransRef = szTransRef
        m_objResult.CardType = szCardType
        m_objResult.MaskedCardNo = szMaskedCardNo
        ' The receipt-printed flags are copied onto the result alongside the card details.
        m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
        m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
        m_objResult.EFTType = m_eEFTType
        ' Logged under the result's log category, which SetLogId must already have set.
        cLog.Log(m_szAppPath, m_objResult.m_eLogID, "Payment OK CardType = " & szCardType & " Value = " & m_objResult.m_dValue)
        SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Transaction Complete") & ": " & FormatVal(m_objResult.m_dValue))
        ' Closing with OK ends the transaction, so callers must store anything else, such as the
        ' Dojo token, before calling this method.
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Shows a message box with up to four buttons and returns the button chosen. A timeout selects
    ''' eDefaultButton.
    ''' </summary>
    Private Function SafeShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal szButton1Txt As String, ByVal szButton2Txt As String, ByVal szButton3Txt As String, ByVal szButton4Txt As String, ByVal eDefaultButton As eButtonSelected) As eButtonSelected
        If Me.InvokeRequired Then
            Dim eRet As eButtonSelected = eDefaultButton
            Try
                ' From another thread, the call is marshalled through the InvokeShowMsgBox
                ' delegate with the same arguments. If Invoke throws, the exception is logged at
                ' debug level and the default button is returned.
                eRet = CType(Me.Invoke(InvokeShowMsgBox, szTitle, szMessage, iTimeOut, szButton1Txt, szButton2Txt, szButton3Txt, szButton4Txt, eDefaultButton), eButtonSelected)
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In SafeShowMsgBox EX: " & ex.Message, cLog.SeverityLevel.eDebug)
            End Try
            Return eRet
        End If

        Dim objMsgBox As New frmMsgBox(szTitle, szMessage)
        ' Only non-empty texts are applied, so an empty string leaves that button as frmMsgBox
        ' sets it up.
        If szButton1Txt.Length > 0 Then objMsgBox.ButtonText(1, szButton1Txt)
        If szButton2Txt.Length > 0 Then objMsgBox.ButtonText(2, szButton2Txt)
        If szButton3Txt.Length > 0 Then objMsgBox.ButtonText(3, szButton3Txt)
        If szButton4Txt.Length > 0 Then objMsgBox.ButtonText(4, szButton4Txt)
        objMsgBox.SetAutoCloseTimeOut(iTimeOut, eDefaultButton)
        ' Kept on top so the box stays in front of other windows while it waits.
        objMsgBox.TopMost = True
        objMsgBox.ShowDialog(Me)
        ' The selection is read before the box is disposed.
        Dim eSelected As eButtonSelected = objMsgBox.ButtonSelected
        objMsgBox.Dispose()
        Return eSelected
    End Function

#End Region

#Region "Form Controls"

#End Region


End Class
