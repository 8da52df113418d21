' Runs card and cash payments for a bill against a payment terminal at m_szClientIP and asks the
' customer yes/no questions on it. DoTransactionProc loads the bill's transaction and builds a T
' record. For card payments it sends the record over a socket opened by ConnectSocket and reads
' replies in a loop, passing each decoded reply to HandleTRecData until that routine clears the
' continue flag, the deadline passes, the session is aborted or the socket drops. A successful
' result is handed to listeners through OnTransactionResult. LockTransaction claims a bill through
' SetTransLock, which serialises its database read-check-write on m_TrackUpdateLock, then raises
' OnTransactionLock. The confirmation, continue and print-receipt prompts each send an INPUT
' message through SendNpasMessage2 and map the reply to cancel, yes or no.
Imports EposDatabase
Imports EposComms


Partial Public Class cVerifoneEngageHosp

   Partial Public Class cSession

      ''' <summary>
      ''' Copies one decoded reply into objResult and decides whether the read loop in
      ''' DoTransactionProc should stop. Terminal records finish the transaction, with success or
      ''' error. Non-terminal records only capture interim authorisation data.
      ''' </summary>
      Private Sub HandleTRecData(ByVal objTRecord As cOciusTRecord, ByRef objResult As cChipPinResult, ByRef bContineTrans As Boolean)
         If objTRecord.IsTerminate Then
            objTRecord.GotFinalResult = True
            ' When the terminal record is flagged as suspect, only a negative result ends the
            ' loop. A suspect record with a zero or positive result leaves bContineTrans
            ' untouched, so the caller keeps reading, even though GotFinalResult is already set.
            If objTRecord.SuspectTRecordResponse = False Then


               If objTRecord.OKTransactionResult Then
                  cLog.Log(m_szAppPath, m_eLogID, "Good Transaction  Res: " & objTRecord.TransactionResult)
                  objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                  objResult.ErrorText = String.Empty
                  ' m_dValue takes the sign of the operation: a refund with SaleValue 12.50 is
                  ' reported as -12.50. The authorised value, gratuity, cash back and donation are
                  ' negated the same way below.
                  objResult.m_dValue = objTRecord.SaleValue
                  If objTRecord.IsRefund Then
                     objResult.m_dValue = objResult.m_dValue * -1
                  End If
                  objResult.m_dAuthedValue = objTRecord.SaleValue
                  objResult.TransRef = objTRecord.MerchantReferenceNumberInvoice
                  objResult.m_dGratuityTotal = objTRecord.GratuityValue
                  objResult.m_dCashBackTotal = objTRecord.CashBackValue
                  objResult.m_dCharityDonationValue = objTRecord.CharityDonationValue
                  objResult.Token = objTRecord.TokenID
                  objResult.CardNumberHash = objTRecord.CardNumberHash
                  objResult.SuspectVersion = objTRecord.SuspectIntegrationVersion
                  objResult.CardType = objTRecord.CardType
                  objResult.StartDate = objTRecord.StartDate
                  objResult.CardExpiryDate = objTRecord.CardExpiryDate
                  objResult.AuthCode = objTRecord.AuthCode
                  objResult.MaskedCardNo = objTRecord.CardNumber
                  objResult.IssueNo = objTRecord.IssueNo
                  ' The receipt-printed flags come from session state, not from the terminal
                  ' record.
                  objResult.CustomerEFTPrinted = m_bCustomerReceiptPrinted
                  objResult.MerchantEftPrinted = m_bMerchantReceiptPrinted
                  objResult.EFTType = cEFTDevices.eEFTSystem.eVerifoneEngage

                  If objTRecord.IsRefund Then
                     objResult.m_dAuthedValue = objResult.m_dAuthedValue * -1
                     objResult.m_dGratuityTotal = objResult.m_dGratuityTotal * -1
                     objResult.m_dCashBackTotal = objResult.m_dCashBackTotal * -1
                     objResult.m_dCharityDonationValue = objResult.m_dCharityDonationValue * -1
                  End If

                  cLog.Log(m_szAppPath, m_eLogID, "About To Close")
                  ' Clearing the flag is the only way a successful record ends the loop in
                  ' DoTransactionProc.
                  bContineTrans = False
               Else
                  cLog.Log(m_szAppPath, m_eLogID, "Error Transaction Status = " & objTRecord.TransactionResult & " Error = " & objTRecord.TransactionError)

                  ' An empty error text is only logged; the result is still marked as an error,
                  ' with that empty text.
                  If objTRecord.TransactionError.Length <= 0 Then
                     cLog.Log(m_szAppPath, m_eLogID, "Error Transaction Status = " & objTRecord.TransactionResult & " No Error To Display ??")
                  End If

                  objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                  objResult.ErrorText = objTRecord.TransactionError
                  bContineTrans = False
               End If
            Else
               If objTRecord.TransactionResult < 0 Then
                  objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                  objResult.ErrorText = objTRecord.TransactionError
                  bContineTrans = False
                  ' A result of -83 also sets m_bInvalidTRecord on top of the ordinary error.
                  If objTRecord.TransactionResult = -83 Then
                     objResult.m_bInvalidTRecord = True
                  End If
               End If
            End If

         Else
            ' Progress records never change the error code or bContineTrans. A result of 6 that
            ' carries an auth code stores the authorised figures (but not m_dValue).
            ' DoTransactionProc can then report them as a success if the deadline passes or the
            ' session is aborted before a terminal record arrives.
            Select Case objTRecord.TransactionResult
               Case 2
               Case 6
                  If objTRecord.AuthCode.Length > 0 Then
                     objResult.m_dAuthedValue = objTRecord.SaleValue
                     objResult.Token = objTRecord.TokenID
                     objResult.CardNumberHash = objTRecord.CardNumberHash
                     objResult.TransRef = objTRecord.MerchantReferenceNumberInvoice
                     objResult.m_dGratuityTotal = objTRecord.GratuityValue
                     objResult.m_dCashBackTotal = objTRecord.CashBackValue
                     objResult.m_dCharityDonationValue = objTRecord.CharityDonationValue
                     objResult.SuspectVersion = objTRecord.SuspectIntegrationVersion
                     objResult.CardType = objTRecord.CardType
                     objResult.StartDate = objTRecord.StartDate
                     objResult.CardExpiryDate = objTRecord.CardExpiryDate
                     objResult.AuthCode = objTRecord.AuthCode
                     objResult.MaskedCardNo = objTRecord.CardNumber
                     objResult.IssueNo = objTRecord.IssueNo
                     objResult.CustomerEFTPrinted = m_bCustomerReceiptPrinted
                     objResult.MerchantEftPrinted = m_bMerchantReceiptPrinted
                     objResult.EFTType = cEFTDevices.eEFTSystem.eVerifoneEngage

                     If objTRecord.IsRefund Then
                        objResult.m_dAuthedValue = objResult.m_dAuthedValue * -1
                        objResult.m_dGratuityTotal = objResult.m_dGratuityTotal * -1
                        objResult.m_dCashBackTotal = objResult.m_dCashBackTotal * -1
                        objResult.m_dCharityDonationValue = objResult.m_dCharityDonationValue * -1
                     End If
                  End If

               ' Any other progress result leaves objResult unchanged.
               Case Else
                  If objTRecord.TransactionError.Length > 0 Then
                  End If
            End Select
         End If
      End Sub

      ''' <summary>
      ''' Connects to the terminal on port 25000 and, 50 ms later, reads and logs any bytes already
      ''' waiting. This way leftover unsolicited data is not taken as the reply to the request sent
      ''' next. The connect result is returned whatever the drain returned.
      ''' </summary>
      Private Function ConnectSocket(ByRef objTransactionClient As cSimpleTCPClient) As cSimpleTCPClient.ConnectResult
         Dim objResult As cSimpleTCPClient.ConnectResult
         objResult = objTransactionClient.Connect(m_szClientIP, 25000)
         If objResult.m_bError = False Then
            Threading.Thread.Sleep(50)
            If objTransactionClient.Available > 0 Then
               cLog.Log(m_szAppPath, m_eLogID, "In ConnectSocket Warning " & objTransactionClient.Available & " Bytes Available")
               Dim objGetBufferData As cSimpleTCPClient.cGetPacketResult = objTransactionClient.GetPacket(5, 0, 10)
               cLog.Log(m_szAppPath, m_eLogID, "In ConnectSocket Got Buffer Data " & objGetBufferData.DataNoCR & " Status: " & objGetBufferData.m_eErrorCode)
            End If
         End If
         Return objResult
      End Function

      ''' <summary>
      ''' Opens its own short-lived connection, separate from any transaction socket, and waits 800
      ''' ms for the terminal to push a message. It returns True only when a message is read without
      ''' error and its decoded Message is exactly "SERVICE NOT ALLOWED". A failed connect, no
      ''' waiting data or a read error all give False. The client is closed in every case.
      ''' </summary>
      Private Function CheckServiceNotAllowed() As Boolean
         Dim objClient As cSimpleTCPClient
         Dim bServiceNotAllowed As Boolean

         objClient = New cSimpleTCPClient
         bServiceNotAllowed = False
         If objClient.Connect(m_szClientIP, 25000).m_bError = False Then
            Threading.Thread.Sleep(800)
            If objClient.Available > 0 Then
               cLog.Log(m_szAppPath, m_eLogID, "In ConnectSocket Warning " & objClient.Available & " Bytes Available")
               Dim objGetBufferData As cSimpleTCPClient.cGetPacketResult = objClient.GetPacket(5, 0, 10)
               cLog.Log(m_szAppPath, m_eLogID, "In ConnectSocket Got Buffer Data " & objGetBufferData.DataNoCR & " Status: " & objGetBufferData.m_eErrorCode)
               If objGetBufferData.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNoError Then
                  Dim objRes As VerifoneErrorRec = New VerifoneErrorRec
                  objRes.Decode(objGetBufferData.DataNoCR)
                  If objRes.Message = "SERVICE NOT ALLOWED" Then
                     bServiceNotAllowed = True
                  End If
               End If
            End If
         End If
         objClient.Close()
         Return bServiceNotAllowed
      End Function


      ''' <summary>
      ''' Performs one payment for the bill and returns a cChipPinResult. The error code set there,
      ''' or left as constructed for cash, decides whether OnTransactionResult is raised and the
      ''' receipt text copied back.
      ''' </summary>
      Private Function DoTransactionProc(ByVal objBillRec As BillItemRec.BillRec, ByVal dValue As Decimal, ByVal dGratuity As Decimal, ByVal bCNP As Boolean, ByVal ePaymentTypeOptions As ePaymentTypeOptions, ByVal bIgnoreSuppressFlags As Boolean) As cChipPinResult
         Dim objPacketArgs As PacketArgs
         Dim objResult As cChipPinResult
         Dim objTransaction As cTransaction
         Dim objTRecord As cOciusTRecord
         Dim bContineTrans As Boolean
         Dim szInputMessage As String
         Dim objTransactionClient As cSimpleTCPClient
         Dim objGetBufferData As cSimpleTCPClient.cGetPacketResult
         Dim iunSolicitedIPCount As Integer

         objResult = New cChipPinResult

         ' If the bill file cannot be deserialised, nothing is sent and the result is returned as
         ' an error.
         objTransaction = cTransaction.Deserialize(objBillRec.m_szFileName, False, objResult.ErrorText)

         If objTransaction Is Nothing = False Then

            objTRecord = New cOciusTRecord

            iunSolicitedIPCount = 0

            objTRecord.m_AccountNumber = gblOptions.cThisECR.OciusAccountNo
            objTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eNoSpecialHandling
            objTRecord.m_dTransactionValue = dValue
            objTRecord.m_AccountID = gblOptions.cThisECR.OciusAccountID
            ' The merchant reference is built from the business date, location and ECR number. For
            ' cash it becomes TransRef directly.
            objTRecord.MerchantReferenceNumberInvoice = objTransaction.GenerateVerifoneSeqNo(m_dtBusDate, m_szLocation, m_iThisEcrNo)
            objTRecord.m_dGratuity = CDbl(dGratuity)
            objTRecord.SuppressCharitableDonation = True
            objTRecord.SuppressGratuityPrompt = True
            ' Both suppress flags are set on every request; bIgnoreSuppressFlags is only passed
            ' through to the record.
            objTRecord.IgnoreSupressFlags = bIgnoreSuppressFlags
            objTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eDoNotRegister


            ' Card-not-present replaces the default modifier rather than adding to it.
            If bCNP Then
               objTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eCNPTelephoneOrder
            End If

            Select Case ePaymentTypeOptions
               Case ePaymentTypeOptions.eCard

                  objGetBufferData = Nothing

                  objTransactionClient = New cSimpleTCPClient

                  cLog.Log(m_szAppPath, m_eLogID, "In DoTransactionMsg")

                  If ConnectSocket(objTransactionClient).m_bError = False Then
                     szInputMessage = objTRecord.SendString
                     ' The T record goes out terminated by CRLF; only a positive byte count from
                     ' Send is treated as sent.
                     If objTransactionClient.Send(szInputMessage & vbCrLf) > 0 Then
                        cLog.Log(m_szAppPath, m_eLogID, "Sent T Record: " & szInputMessage)

                        bContineTrans = True

                        ' Before any reply arrives the deadline is 30. Each received reply moves
                        ' it to 120, and a detected service-not-allowed state moves it to 60.
                        SetTransTimeout(30)

                        objTransactionClient.CheckConnectedWithPoll = True
                        ' Each pass waits for one packet. The loop ends through Exit Do on
                        ' disconnect, deadline or abort, or when HandleTRecData clears
                        ' bContineTrans.
                        Do While bContineTrans = True
                           objGetBufferData = objTransactionClient.GetPacket(10, 0, 10)

                           If objGetBufferData.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.eNoError Then
                              cLog.Log(m_szAppPath, m_eLogID, "GOT T Record: " & objGetBufferData.DataNoCR & " Error Code: " & objGetBufferData.m_eErrorCode)
                           Else
                              cLog.Log(m_szAppPath, m_eLogID, "Waiting For T Record Error Code: " & objGetBufferData.m_eErrorCode)
                           End If

                           ' Packet error codes other than the three handled here are ignored, and
                           ' the loop simply reads again.
                           Select Case objGetBufferData.m_eErrorCode
                              Case cSimpleTCPClient.eErrorCode.eDisconnected
                                 objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                 objResult.ErrorText = "Disconnected"
                                 cLog.Log(m_szAppPath, m_eLogID, "DoTransactionMsg Disconnected")
                                 Exit Do
                              Case cSimpleTCPClient.eErrorCode.eTimeout
                                 ' The probe only runs once at least one reply has been received,
                                 ' the session is not aborted and the deadline has passed. Because
                                 ' the deadline test below runs after it, a deadline reset by
                                 ' SetTransTimeout(60) lets the loop keep waiting instead of
                                 ' ending.
                                 If iunSolicitedIPCount > 0 AndAlso m_bAbortSession = False AndAlso Date.Compare(Date.Now, m_dtTransactionTimeOut) > 0 Then
                                    If CheckServiceNotAllowed() Then
                                       SetTransTimeout(60)
                                    End If
                                 End If

                                 ' Example: the last reply came at time T with the deadline reset
                                 ' to T plus 120 seconds; the first read timeout after that moment
                                 ' ends the loop.
                                 If Date.Compare(Date.Now, m_dtTransactionTimeOut) > 0 Then
                                    ' A last record with result 6 and an auth code is treated as
                                    ' success with whatever HandleTRecData captured from it, not as a timeout.
                                    If objTRecord.TransactionResult = 6 AndAlso objTRecord.AuthCode.Length > 0 Then
                                       cLog.Log(m_szAppPath, m_eLogID, "DoTransactionMsg Timeout - But Using Last 6 Message")
                                       objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                       objResult.ErrorText = ""
                                       Exit Do
                                    Else
                                       objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                       objResult.ErrorText = "Timeout"
                                       cLog.Log(m_szAppPath, m_eLogID, "DoTransactionMsg Timeout")
                                       Exit Do
                                    End If
                                 End If
                                 ' An abort is only noticed when a read times out, so it takes
                                 ' effect at the next empty GetPacket. It follows the same rule of
                                 ' accepting a captured result of 6 with an auth code.
                                 If m_bAbortSession Then
                                    If objTRecord.TransactionResult = 6 AndAlso objTRecord.AuthCode.Length > 0 Then
                                       cLog.Log(m_szAppPath, m_eLogID, "DoTransactionMsg Timeout - But Using Last 6 Message")
                                       objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                       objResult.ErrorText = ""
                                       Exit Do
                                    Else
                                       objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                       objResult.ErrorText = "Timeout"
                                       cLog.Log(m_szAppPath, m_eLogID, "DoTransactionMsg Timeout")
                                       Exit Do
                                    End If
                                 End If
                              Case cSimpleTCPClient.eErrorCode.eNoError
                                 ' The counter is incremented for every packet received; its only
                                 ' use is gating the service-not-allowed probe.
                                 iunSolicitedIPCount += 1
                                 SetTransTimeout(120)
                                 cLog.Log(m_szAppPath, m_eLogID, "DoTransactionMsg Data: " & objGetBufferData.DataNoCR)
                                 ' DecodeReply overwrites objTRecord each time, so the timeout and
                                 ' abort checks above always see the most recent reply.
                                 objTRecord.DecodeReply(objGetBufferData.DataNoCR)
                                 HandleTRecData(objTRecord, objResult, bContineTrans)
                           End Select
                        Loop

                        If objTransactionClient Is Nothing = False Then
                           If objTransactionClient.ConnectedWithPoll Then
                              cLog.Log(m_szAppPath, m_eLogID, "DoTransactionProc Socket Still Connected")
                           End If
                        End If
                        ' The socket is closed on every exit from the loop, whatever state it is
                        ' in.
                        CloseClient(objTransactionClient)
                     Else
                        objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        objResult.ErrorText = "Failed To Send Data"
                        cLog.Log(m_szAppPath, m_eLogID, objResult.ErrorText)
                        CloseClient(objTransactionClient)
                     End If
                  Else
                     objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                     objResult.ErrorText = "Failed To Connect To Transaction Port"
                     cLog.Log(m_szAppPath, m_eLogID, objResult.ErrorText)
                  End If

               ' Cash never contacts the terminal. The card fields come from a T record that was
               ' never sent or decoded, CardType is forced to "CASH", and the authorised value is
               ' payment plus gratuity, for example 20.00 + 2.50 = 22.50.
               Case ePaymentTypeOptions.eCash
                  objResult.TransRef = objTRecord.MerchantReferenceNumberInvoice
                  objResult.m_dGratuityTotal = dGratuity
                  objResult.m_dCashBackTotal = objTRecord.CashBackValue
                  objResult.m_dCharityDonationValue = objTRecord.CharityDonationValue
                  objResult.Token = objTRecord.TokenID
                  objResult.CardNumberHash = objTRecord.CardNumberHash
                  objResult.SuspectVersion = objTRecord.SuspectIntegrationVersion
                  objResult.CardType = "CASH"
                  objResult.StartDate = objTRecord.StartDate
                  objResult.CardExpiryDate = objTRecord.CardExpiryDate
                  objResult.AuthCode = objTRecord.AuthCode
                  objResult.MaskedCardNo = objTRecord.CardNumber
                  objResult.IssueNo = objTRecord.IssueNo
                  objResult.CustomerEFTPrinted = m_bCustomerReceiptPrinted
                  objResult.MerchantEftPrinted = m_bMerchantReceiptPrinted
                  objResult.EFTType = cEFTDevices.eEFTSystem.eVerifoneEngage
                  objResult.m_dAuthedValue = dValue + dGratuity
            End Select

            ' An error code of 0 counts as success here. Handlers of OnTransactionResult can fill
            ' m_szReceiptText, which is copied into the result.
            If objResult.m_eErrorCode = 0 Then
               objPacketArgs = New cVerifoneEngageHosp.cSession.PacketArgs
               objPacketArgs.m_objTransactionResult = objResult
               objPacketArgs.m_objBillRec = objBillRec
               objPacketArgs.m_szClientIP = Me.ClientIP
               objPacketArgs.m_ePaymentType = ePaymentTypeOptions

               RaiseEvent OnTransactionResult(Me, objPacketArgs)
               objResult.m_szReceiptText = objPacketArgs.m_szReceiptText

               If objPacketArgs.m_bSaleComplete Then
                  Threading.Thread.Sleep(0)
               End If

            End If
            cLog.Log(m_szAppPath, m_eLogID, "Out DoTransactionMsg")
         Else
            cLog.Log(m_szAppPath, m_eLogID, "Out DoTransactionMsg = null transaction")
            objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
         End If

         Return objResult
      End Function


      ''' <summary>
      ''' Locks (iLockedOnEcr nonzero) or unlocks (iLockedOnEcr 0) the tracking row by writing
      ''' EFTLockedByEcr. It returns True only when a write was attempted and Update succeeded. An
      ''' ID of 0 returns False without touching the database. A lock succeeds only on a row
      ''' currently holding 0, so locking a row already holding 3 fails even for ECR 3. An unlock
      ''' writes only when the row holds a nonzero value.
      ''' </summary>
      Private Function SetTransLock(ByVal lTrackMasterRecID As Long, ByVal iLockedOnEcr As Integer) As Boolean
         Dim objRecordset As cTrackingMaster
         Dim bSuccess As Boolean
         Dim objMasterData As cTrackMasterRec

         bSuccess = False

         If lTrackMasterRecID Then
            ' The SyncLock makes the read, check and update one step for every session in this
            ' process sharing m_TrackUpdateLock.
            SyncLock m_TrackUpdateLock
               cLog.Log(m_szAppPath, m_eLogID, Me.ClientIP & " SetTransLock Transaction ID: " & lTrackMasterRecID & " LockedOnEcr: " & iLockedOnEcr)

               objRecordset = New cTrackingMaster

               objMasterData = Nothing
               If objRecordset.Open("Select * From " & objRecordset.TableName & " Where ID=" & lTrackMasterRecID, False) Then
                  If objRecordset.EOF = False Then
                     objMasterData = New cTrackMasterRec
                     objMasterData.InitFromDatabase(objRecordset)
                     If iLockedOnEcr = 0 Then
                        ' Any nonzero stored value counts as locked.
                        If objRecordset.IntValue("EFTLockedByEcr") Then
                           cLog.Log(m_szAppPath, m_eLogID, Me.ClientIP & " UnLocking " & objMasterData.TrackDescription & " LockedOnEcr: " & iLockedOnEcr)
                           objRecordset.Edit()
                           objRecordset.SetFields("EFTLockedByEcr", iLockedOnEcr)
                           bSuccess = objRecordset.Update()
                        End If
                     Else
                        If objRecordset.IntValue("EFTLockedByEcr") = 0 Then
                           cLog.Log(m_szAppPath, m_eLogID, Me.ClientIP & " Locking " & objMasterData.TrackDescription & " LockedOnEcr: " & iLockedOnEcr)
                           objRecordset.Edit()
                           objRecordset.SetFields("EFTLockedByEcr", iLockedOnEcr)
                           bSuccess = objRecordset.Update()
                        End If
                     End If
                  End If
               Else
                  cLog.Log(m_szAppPath, m_eLogID, Me.ClientIP & " Query Failed: Select * From " & objRecordset.TableName & " Where ID=" & lTrackMasterRecID)
               End If
               objRecordset.Close()
            End SyncLock
         End If
         Return bSuccess
      End Function

      ''' <summary>
      ''' Fixed input timeout passed to every prompt built in this class.
      ''' </summary>
      ReadOnly Property MaxInputTime() As Integer
         Get
            Return 40
         End Get
      End Property

      ''' <summary>
      ''' Loads the bill's transaction and claims it for iEftNo. With no bill, the result is
      ''' returned as constructed. If the lock is refused, m_szError is "Transaction In Use" and the
      ''' bill's m_lID is set to 0.
      ''' </summary>
      Private Function LockTransaction(ByVal objBillRec As BillItemRec.BillRec, ByVal iEftNo As Integer) As LockTransactionResult
         Dim objResult As LockTransactionResult
         Dim objPacketArgs As PacketArgs
         Dim dPayment As Decimal

         objResult = New LockTransactionResult
         If objBillRec Is Nothing = False Then
            objResult.m_objTrans = cTransaction.Deserialize(objBillRec.m_szFileName, False, String.Empty)

            If objResult.m_objTrans Is Nothing = False Then
               If SetTransLock(objBillRec.m_lID, iEftNo) Then
                  objPacketArgs = New PacketArgs
                  objResult.m_objTrans.TransactionPos = objBillRec.m_iTransPos
                  objPacketArgs.m_objTransaction = objResult.m_objTrans
                  objPacketArgs.m_objBillRec = objBillRec
                  objPacketArgs.m_szClientIP = Me.ClientIP
                  ' Handlers run before the total is read. m_dTotalToPay is taken from whatever
                  ' transaction the event args hold after the event returns.
                  RaiseEvent OnTransactionLock(Me, objPacketArgs)
                  objResult.m_bLocked = True
                  objResult.m_lID = objBillRec.m_lID
                  dPayment = objPacketArgs.m_objTransaction.TotalToPay(False)
                  objBillRec.m_dTotalToPay = dPayment
               Else
                  objResult.m_szError = "Transaction In Use"
                  objBillRec.m_lID = 0
               End If
            Else
               objResult.m_szError = "Transaction Not Found"
            End If
         End If
         Return objResult
      End Function

      ''' <summary>
      ''' Shows a payment summary on the terminal and waits up to 160 for an answer. Cancel takes
      ''' precedence over the confirmed flag, and a reply that is neither gives eNo. Send failures
      ''' are returned with the error text and the connect-error flag.
      ''' </summary>
      Private Function DoConfirmationProc(ByVal objBillRec As BillItemRec.BillRec, ByVal dPaymentValue As Decimal, ByVal dGratuityValue As Decimal, ByVal dTotalPaidValue As Decimal) As ConfirmationResult
         Dim objResult As ConfirmationResult
         Dim szInputMessage As String
         Dim objVerifoneMessage As cVerifoneInputMessage
         Dim objNpasResponse As NpasResponse

         objResult = New ConfirmationResult

         objVerifoneMessage = New cVerifoneInputMessage(objBillRec.SaleText, Me.MaxInputTime)
         objVerifoneMessage.AddConfirmationEntry(objBillRec.m_szDescription & " Summary", 0)
         objVerifoneMessage.AddConfirmationEntry("Amount : " & cUtilities.FormatNumber(dPaymentValue, 2) & m_szCurrencyCode & vbLf, 0)
         ' Any nonzero gratuity adds two lines. For example, payment 20.00 with gratuity 2.50
         ' shows Gratuity 2.50 and Total 22.50.
         If dGratuityValue Then
            objVerifoneMessage.AddConfirmationEntry("Gratuity : " & cUtilities.FormatNumber(dGratuityValue, 2) & m_szCurrencyCode & vbLf, 0)
            objVerifoneMessage.AddConfirmationEntry("Total : " & cUtilities.FormatNumber(dPaymentValue + dGratuityValue, 2) & m_szCurrencyCode & vbLf, 0)

         End If
         objNpasResponse = SendNpasMessage2("INPUT", objVerifoneMessage.JSONString, 160)
         If objNpasResponse.m_bError = False Then
            If objNpasResponse.m_objResponseRec.IsCancel Then
               objResult.m_eResult = eResultCode.eCancel
            ElseIf objNpasResponse.m_objResponseRec.ConfirmedFlag Then
               objResult.m_eResult = eResultCode.eYes
            Else
               objResult.m_eResult = eResultCode.eNo
            End If
         Else
            objResult.m_bError = True
            objResult.m_szError = objNpasResponse.m_szError
            objResult.m_bConnectError = objNpasResponse.m_bConnectError
         End If
         Return objResult
      End Function

      ''' <summary>
      ''' Asks on the terminal whether to print a customer receipt, waiting up to 160. The reply
      ''' maps to cancel, yes or no in the same order as the confirmation prompt.
      ''' </summary>
      Private Function DoPrintReceiptQuestionProc(ByVal objBillRec As BillItemRec.BillRec) As ConfirmationResult
         Dim objResult As ConfirmationResult
         Dim szInputMessage As String
         Dim objVerifoneMessage As cVerifoneInputMessage
         Dim objResponse As VerifoneErrorRec

         Dim objNpasResponse As NpasResponse

         objResult = New ConfirmationResult

         objVerifoneMessage = New cVerifoneInputMessage(objBillRec.SaleText, Me.MaxInputTime)
         objVerifoneMessage.AddConfirmationEntry("Print Receipt", 0)
         objVerifoneMessage.AddConfirmationEntry("Print Customer Receipt", 0)

         objNpasResponse = SendNpasMessage2("INPUT", objVerifoneMessage.JSONString, 160)
         If objNpasResponse.m_bError = False Then
            If objNpasResponse.m_objResponseRec.IsCancel Then
               objResult.m_eResult = eResultCode.eCancel
            ElseIf objNpasResponse.m_objResponseRec.ConfirmedFlag Then
               objResult.m_eResult = eResultCode.eYes
            Else
               objResult.m_eResult = eResultCode.eNo
            End If
         Else
            objResult.m_bError = True
            objResult.m_szError = objNpasResponse.m_szError
         End If

         Return objResult
      End Function

      ''' <summary>
      ''' Turns receipt text into terminal print lines. It splits on LF and skips lines that are
      ''' empty once CR is removed. From the rest it removes the character with code 163, commas, CR
      ''' and LF, and ends each line with CR. Example: "A,B" CRLF, LF, "C" gives "AB" CR "C" CR.
      ''' </summary>
      Private Function SendBillText(ByRef objClientSocket As EposComms.cSimpleTCPClient, ByRef szPrintText As String) As String
         Dim sCheckLine As String
         Dim sPrintString As String
         Dim iLoop As Integer
         Dim sArray() As String

         sPrintString = ""

         sArray = szPrintText.Split(ChrW(10))
         For Each sCheckLine In sArray
            If sCheckLine.Replace(vbCr, "").Length > 0 Then
               sCheckLine = sCheckLine.Replace(Chr(163), "")
               sCheckLine = sCheckLine.Replace(vbLf, "")
               sCheckLine = sCheckLine.Replace(vbCr, "")
               sCheckLine = sCheckLine.Replace(",", "")
               sPrintString = sPrintString & sCheckLine & vbCr
            End If
         Next
         Return sPrintString
      End Function

      ''' <summary>
      ''' The print command, "P,," followed by the cleaned text, is built before connecting. It is
      ''' sent once with a reply wait of 40, and the client is closed whether or not the connect
      ''' succeeded.
      ''' </summary>
      Public Sub PrintCustomerReceipt(ByVal objBillRec As BillItemRec.BillRec, ByVal szData As String)
         Dim objClient As cSimpleTCPClient
         Dim szPrintCommand As String
         Dim objResponse As cSimpleTCPClient.cGetPacketResult
         Dim objErrorRes As VerifoneErrorRec

         objClient = New cSimpleTCPClient
         szPrintCommand = "P,," & SendBillText(objClient, szData)


         If ConnectSocket(objClient).m_bError = False Then
            objResponse = objClient.SendAndGetReply(szPrintCommand & vbCrLf, 40)
            If objResponse.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNoError Then
               objErrorRes = New VerifoneErrorRec
               objErrorRes.Decode(objResponse.DataNoCR)
            End If
         End If

         objClient.Close()

         objClient = Nothing
      End Sub

      ''' <summary>
      ''' Asks the customer whether to continue, showing the amount still outstanding after
      ''' dTotalPaidValue as computed by the bill, and waits up to 60. The reply maps to cancel, yes
      ''' or no as in the other prompts.
      ''' </summary>
      Private Function DoContinueTransactionProc(ByVal objBillRec As BillItemRec.BillRec, ByVal dPaymentValue As Decimal, ByVal dGratuityValue As Decimal, ByVal dTotalPaidValue As Decimal) As ConfirmationResult
         Dim objResult As ConfirmationResult
         Dim szInputMessage As String
         Dim dOutstanding As Decimal
         Dim objVerifoneMessage As cVerifoneInputMessage
         Dim objNpasResponse As NpasResponse

         objResult = New ConfirmationResult
         dOutstanding = objBillRec.OutStanding(dTotalPaidValue)

         objVerifoneMessage = New cVerifoneInputMessage(objBillRec.SaleText, Me.MaxInputTime)
         objVerifoneMessage.AddConfirmationEntry("Continue Transaction", 0)
         objVerifoneMessage.AddConfirmationEntry("Amount : " & cUtilities.FormatNumber(dOutstanding, 2) & m_szCurrencyCode, 18)

         objNpasResponse = SendNpasMessage2("INPUT", objVerifoneMessage.JSONString, 60)

         If objNpasResponse.m_bError = False Then
            If objNpasResponse.m_objResponseRec.IsCancel Then
               objResult.m_eResult = eResultCode.eCancel
            ElseIf objNpasResponse.m_objResponseRec.ConfirmedFlag Then
               objResult.m_eResult = eResultCode.eYes
            Else
               objResult.m_eResult = eResultCode.eNo
            End If
         Else
            objResult.m_bError = True
            objResult.m_szError = objNpasResponse.m_szError
         End If

         Return objResult
      End Function
   End Class
End Class
