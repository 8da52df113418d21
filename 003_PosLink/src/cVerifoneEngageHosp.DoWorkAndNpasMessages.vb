' DoWork runs one payment session: after looking up the device record and connecting a progress
' client on port 25001, it drives a stage loop through logon, bill selection and locking, full or
' part payment, optional gratuity, payment type, confirmation, processing and continuing with any
' balance. Stages hand values to each other through locals and objTotals, and the bill lock is
' released on completion or on any return to logon. It ends with a summary, an optional receipt
' and a Cancel sent to the device. SendNpasMessage and SendNpasMessage2 send one base64 command
' per new socket and decode the reply, updating m_iDeviceID; SendMessage sends raw text.
Imports System.Net.Sockets
Imports EposComms
Imports EposDatabase

Partial Public Class cVerifoneEngageHosp

  Partial Public Class cSession

    Private Sub DoWork()
      Dim objLinkBuff As New ciLinkDataBuffer(m_szAppPath)
      Dim bOk As Boolean
      Dim key As String = String.Empty

      m_lThreadID = Threading.Thread.CurrentThread.ManagedThreadId

      If (m_Client IsNot Nothing) Then
        m_Client.NoDelay = True

        Try
          ' The remote endpoint text becomes the prefix of the opening log lines; if m_Client is
          ' Nothing or the endpoint can't be read, key stays empty and those lines carry no
          ' prefix.
          key = m_Client.Client.RemoteEndPoint.ToString

        Catch ex As Exception
          key = String.Empty
        End Try
      End If

      ' key is read above, before CloseThisClient is called.
      CloseThisClient()
      Dim db As New cEFTDevices
      ' A missing device record is logged but does not stop the session: later stages test
      ' m_objEFTDeviceRec for Nothing, which skips the user-ID check and the gratuity prompt.
      m_objEFTDeviceRec = db.FindDevice(cEFTDevices.eEFTSystem.eCASHE, m_szClientIP)
      If (m_objEFTDeviceRec Is Nothing) Then
        cLog.Log(m_szAppPath, m_eLogID, key + " IP Not Found in EFT Devices For IP : " + m_szClientIP)
      End If

      cLog.Log(m_szAppPath, m_eLogID, key + " Started new session Client iP: " + m_szClientIP)

      ' The progress client is created only when none exists yet, otherwise the existing one is
      ' reused.
      If (m_objProgressClient Is Nothing) Then m_objProgressClient = New cTCP(False, m_szAppPath, cLog.eLogType.BackOffice)

      ' If port 25001 cannot be reached, the whole stage loop is skipped and OnDisconnectError is
      ' raised, yet the Cancel message and Close below still run.
      If (m_objProgressClient.Connect(25001, m_szClientIP, 5)) Then
        RaiseEvent OnSessionStart(Me, New PacketArgs With {.m_szClientIP = m_szClientIP})
        m_objProgressClient.StartEventWatcher()

        ' These locals carry state between stages: objTransaction is the bill being paid, while
        ' dTransactionPayment, dGratuityValue and ePaymentType are filled by earlier stages and
        ' read by eConfimBillAmount and eProcessTransaction.
        Dim objTransaction As cSession.BillItemRec.BillRec = Nothing
        Dim eOldStage As cSession.eStage
        Dim eNewStage As cSession.eStage
        Dim ePayInFullOption As cSession.ePayInFullOption = cSession.ePayInFullOption.eNone
        Dim eGratuityOption As cSession.eGratuityOptions = cSession.eGratuityOptions.eNone
        Dim dGratuityValue As Decimal = 0
        Dim ePaymentType As ePaymentTypeOptions = ePaymentTypeOptions.eNone

        Dim dTransactionPayment As Decimal
        Dim bPartFilled As Boolean
        Dim szReceiptText As String = String.Empty

        'Next stage
        eNewStage = cSession.eStage.eLogonDevice
        ' eOldStage is set once here and never reassigned, so it always holds eLogonDevice; every
        ' later "eNewStage = eOldStage" restarts from logon rather than retrying the stage that
        ' failed.
        eOldStage = eNewStage
        dTransactionPayment = 0

        ' objTotals accumulates each successful payment on the current bill, so the outstanding
        ' balance shrinks across repeated passes through eTransactionPayPrompt.
        Dim objTotals As New TotalsRec

        ' The loop ends when a stage sets eNone (logon failed or no bill chosen) or when eComplete
        ' exits; any stage that leaves eNewStage unchanged runs again on the next pass.
        While (eNewStage <> cSession.eStage.eNone)
          ' An abort set from outside is checked on every pass and routed through eComplete, so
          ' the bill lock is released before the loop exits.
          If (m_bAbortSession) Then eNewStage = cSession.eStage.eComplete

          ' Because eOldStage is always eLogonDevice, this block runs at the start of each logon
          ' pass: it clears the per-payment values and, if a bill was held, resets the totals and
          ' unlocks it, so a restart never carries part payments or a lock forward.
          If (eNewStage = eOldStage) Then
            dGratuityValue = 0
            dTransactionPayment = 0
            szReceiptText = String.Empty
            eGratuityOption = cSession.eGratuityOptions.eNone
            ePayInFullOption = cSession.ePayInFullOption.eNone

            If (objTransaction IsNot Nothing) Then 'If it finished with a transaction when it returns release that
              objTotals.Reset()

              'unlock current transaction
              If (objTransaction.m_lID > 0) Then
                SetTransLock(objTransaction.m_lID, 0)
              End If

              objTransaction = Nothing
            End If
          End If

          Select Case eNewStage
            Case cSession.eStage.eLogonDevice
              Dim objResult As REQINFOResult

              ' Each pass signs in afresh: an earlier pass's logon does not carry over.
              bOk = False
              'send the REQINFO command to check the logged on status on the cash drawer
              objResult = DoReqInfoCommand()
              ' A REQINFO error ends the session; a reply starting with "IN;" in any case counts
              ' as already signed in, and any other reply runs DoLogonProc.
              If (objResult.IsError) = False Then
                If (objResult.Message.ToUpper.StartsWith("IN;")) Then
                  bOk = True
                  If (m_objEFTDeviceRec IsNot Nothing) Then
                    ' The signed-in name is compared only when the device record names a user.
                    ' Example: reply "IN;USER2" against UserID "USER1" logs off and logs on again;
                    ' "IN;" splits into two parts with an empty name and is accepted as is; a
                    ' reply with a second semicolon skips the check.
                    If (m_objEFTDeviceRec.UserID.Length > 0) Then 'check user id
                      Dim szSplit As String() = objResult.Message.Split(";")

                      If szSplit.Length = 2 Then
                        Dim szUserName As String = szSplit(1)

                        If (szUserName.Length > 0) Then
                          If (m_objEFTDeviceRec.UserID <> szUserName) Then 'different user to device?
                            Dim objSaleMgrResult As LogonResult = DoLogoffProc()

                            ' If logoff does not succeed, bOk stays True and the session continues
                            ' under the user already signed in.
                            If (objSaleMgrResult.Code = eResultCode.eSuccess) Then
                              bOk = False
                              Dim objTCPLogonResult As DoLogonResult = DoLogonProc()
                              If (objTCPLogonResult.m_bError = False) Then
                                ' A cancelled logon leaves bOk False, which sends the loop to
                                ' eNone and ends the session with no error shown.
                                If Not objTCPLogonResult.m_bCancel Then
                                  bOk = objTCPLogonResult.m_bLoggedon
                                End If
                              Else
                                DisplayError("Error", objTCPLogonResult.m_szError)
                              End If
                            End If
                          End If 'different user to device?
                        End If
                      End If

                    End If
                  End If

                Else
                  Dim objTCPLogonResult As DoLogonResult = DoLogonProc()

                  If (objTCPLogonResult.m_bError = False) Then
                    If objTCPLogonResult.m_bCancel = False Then
                      bOk = objTCPLogonResult.m_bLoggedon
                    End If
                  Else
                    DisplayError("Error", objTCPLogonResult.m_szError)
                  End If

                End If


                If bOk Then
                  eNewStage = cSession.eStage.eSelectTransaction
                Else
                  eNewStage = cSession.eStage.eNone
                End If
              Else
                eNewStage = cSession.eStage.eComplete
              End If

            Case cSession.eStage.eSelectTransaction
              ' When no bill is selected the session ends through eNone.
              objTransaction = SelectTransactionProc()

              If (objTransaction Is Nothing) = False Then
                eNewStage = cSession.eStage.eLockTransaction
              Else
                eNewStage = cSession.eStage.eNone
              End If

            Case cSession.eStage.eLockTransaction
              Dim objRec As LockTransactionResult

              ' m_iDeviceID is the device ID taken from the last decoded reply in SendNpasMessage
              ' or SendNpasMessage2. A failed lock shows its error and restarts from logon.
              objRec = LockTransaction(objTransaction, m_iDeviceID)
              If (objRec.m_bLocked = False) Then
                DisplayError("Error", objRec.m_szError)
                eNewStage = eOldStage
              Else
                eNewStage = cSession.eStage.eTransactionPayPrompt
              End If

            Case cSession.eStage.eTransactionPayPrompt
              Dim dTransactionTotal As Decimal
              Dim objResult As cVerifoneEngageHosp.cSession.DisplayListResult

              dTransactionPayment = 0
              ' The amount offered is what remains after earlier payments. Example: a 50.00 bill
              ' with 20.00 already in objTotals.m_dPayments shows "Pay 30.00" followed by the
              ' currency code.
              dTransactionTotal = objTransaction.m_dTotalToPay - objTotals.m_dPayments

              Dim menu_ArrayList As New ArrayList

              menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("Pay " & cUtilities.FormatNumber(dTransactionTotal, 2) & m_szCurrencyCode, cVerifoneEngageHosp.cSession.ePayInFullOption.ePayInFull))
              menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("Partial Payment", cVerifoneEngageHosp.cSession.ePayInFullOption.ePartPay))

              objResult = DisplayList("Select Full/Partial Payment", menu_ArrayList)

              If (objResult.m_bError = False) Then
                If (objResult.m_objSelected IsNot Nothing) Then
                  ' The chosen entry's value is the enum stored in its MenuEntryOption, turned
                  ' back into the enum through CInt; an unexpected value restarts from logon.
                  ePayInFullOption = CInt(objResult.m_objSelected)

                  Select Case ePayInFullOption
                    Case cSession.ePayInFullOption.ePayInFull
                      dTransactionPayment = dTransactionTotal
                      eNewStage = cSession.eStage.ePromptForGratuity

                    Case cSession.ePayInFullOption.ePartPay
                      eNewStage = cSession.eStage.eEnterPaymentAmount

                    Case Else
                      eNewStage = eOldStage
                  End Select

                Else
                  eNewStage = eOldStage
                End If
              Else
                ' Every prompt stage splits errors the same way: a connection error ends the
                ' session, while any other error is displayed and restarts from logon.
                If objResult.m_bConnectError Then
                  eNewStage = cSession.eStage.eComplete
                Else
                  eNewStage = eOldStage
                  DisplayError("Error", objResult.m_szError)
                End If
              End If

            Case cSession.eStage.eEnterPaymentAmount
              Dim objResult As DisplayInputDecimalResult
              Dim dToBePaid As Decimal

              dTransactionPayment = 0
              ' The limit is the outstanding balance after payments so far. For a refund the limit
              ' is negated, and an accepted entry is negated again before it is stored, so the
              ' typed amount is checked against the negated balance and the stored payment has the
              ' opposite sign to the typed amount.
              dToBePaid = objTransaction.OutStanding(objTotals.m_dPayments)

              If objTransaction.m_bRefund Then dToBePaid = dToBePaid * -1

              objResult = DisplayInputDecimal("Enter Payment Amount", MaxInputTime)

              If (objResult.m_bError = False) Then
                If objResult.m_bIsCancel = False Then
                  ' An amount over the limit shows an error and leaves the stage unchanged, so the
                  ' amount is asked for again.
                  If (objResult.m_dValue > dToBePaid) Then
                    DisplayError("Error", "Value Cannot Exceed " & cUtilities.FormatNumber(dToBePaid, 2))
                  Else
                    dTransactionPayment = objResult.m_dValue
                    eNewStage = cSession.eStage.ePromptForGratuity

                    If objTransaction.m_bRefund Then
                      dTransactionPayment = dTransactionPayment * -1
                    End If

                  End If
                Else
                  ' Cancelling the amount entry returns to the full or partial payment menu.
                  eNewStage = cSession.eStage.eTransactionPayPrompt
                End If
              Else
                If objResult.m_bConnectError Then
                  eNewStage = cSession.eStage.eComplete
                Else
                  DisplayError("Error", objResult.m_szError)
                  eNewStage = eOldStage
                End If
              End If

            Case cSession.eStage.ePromptForGratuity
              Dim bPromptForGratuity As Boolean = False

              dGratuityValue = 0

              If (m_objEFTDeviceRec IsNot Nothing) Then
                bPromptForGratuity = m_objEFTDeviceRec.m_bPromptForGratuityOnPED
              End If

              ' The gratuity menu is shown only when the device record enables it and the payment
              ' is positive, so refunds, zero payments and sessions without a device record go
              ' straight to payment type.
              If bPromptForGratuity Then
                If (dTransactionPayment > 0) Then 'gratuity option

                  Dim menu_ArrayList As New ArrayList

                  menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("No Gratuity", cVerifoneEngageHosp.cSession.eGratuityOptions.eNone))

                  menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("5 %", cVerifoneEngageHosp.cSession.eGratuityOptions.e5Perc))
                  menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("10 %", cVerifoneEngageHosp.cSession.eGratuityOptions.e10Perc))
                  menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("12.5 %", cVerifoneEngageHosp.cSession.eGratuityOptions.e12HalfPerc))
                  menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("15 %", cVerifoneEngageHosp.cSession.eGratuityOptions.e15Perc))

                  menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("Enter Amount", cVerifoneEngageHosp.cSession.eGratuityOptions.eManualEntry))

                  Dim objResult As cVerifoneEngageHosp.cSession.DisplayListResult

                  objResult = DisplayList("Select Gratuity", menu_ArrayList)

                  ' Cancel is tested before the selection; cancelling returns to the pay menu with
                  ' no gratuity set.
                  If (objResult.m_bIsCancel) Then
                    'Back to main menu
                    eNewStage = cSession.eStage.eTransactionPayPrompt
                  Else
                    If (objResult.m_objSelected IsNot Nothing) Then
                      eGratuityOption = CInt(objResult.m_objSelected)

                      Dim dPercent As Decimal = 0
                      Dim dValue As Decimal = 0

                      ' dPercent is one percent of the payment and each option multiplies it.
                      ' Example: a 40.00 payment gives dPercent 0.40, so 12.5 % yields 5.00 and 15
                      ' % yields 6.00, each passed through cUtilities.RoundUp to 2 places.
                      If dTransactionPayment <> 0 Then dPercent = dTransactionPayment / 100

                      Select Case eGratuityOption
                        Case cSession.eGratuityOptions.e5Perc
                          dValue = dPercent * 5
                          dGratuityValue = cUtilities.RoundUp(dValue, 2)
                          eNewStage = cSession.eStage.eSelectPaymentType

                        Case cSession.eGratuityOptions.e10Perc
                          dValue = dPercent * 10
                          dGratuityValue = cUtilities.RoundUp(dValue, 2)
                          eNewStage = cSession.eStage.eSelectPaymentType

                        Case cSession.eGratuityOptions.e12HalfPerc
                          dValue = dPercent * 12.5
                          dGratuityValue = cUtilities.RoundUp(dValue, 2)
                          eNewStage = cSession.eStage.eSelectPaymentType

                        Case cSession.eGratuityOptions.e15Perc
                          dValue = dPercent * 15
                          dGratuityValue = cUtilities.RoundUp(dValue, 2)
                          eNewStage = cSession.eStage.eSelectPaymentType

                        ' A typed gratuity is taken in its own stage before payment type is
                        ' chosen.
                        Case cSession.eGratuityOptions.eManualEntry
                          eNewStage = cSession.eStage.eEnterGratuityValue

                        Case cSession.eGratuityOptions.eNone
                          eNewStage = cSession.eStage.eSelectPaymentType
                      End Select

                    Else
                      'set new state back to old state
                      If objResult.m_bConnectError Then
                        eNewStage = cSession.eStage.eComplete
                      Else
                        eNewStage = eOldStage
                        DisplayError("Error", objResult.m_szError)
                      End If

                    End If
                  End If
                Else

                  eNewStage = cSession.eStage.eSelectPaymentType

                End If

              Else
                eNewStage = cSession.eStage.eSelectPaymentType

              End If

            Case cSession.eStage.eEnterGratuityValue
              Dim objResult As DisplayInputDecimalResult

              objResult = DisplayInputDecimal("Enter Gratuity Amount", MaxInputTime)

              If (objResult.m_bError = False) Then
                If objResult.m_bIsCancel = False Then
                  dGratuityValue = objResult.m_dValue

                  eNewStage = cSession.eStage.eSelectPaymentType
                Else
                  dGratuityValue = 0
                  ' Cancelling the typed gratuity clears it and shows the gratuity menu again.
                  eNewStage = cSession.eStage.ePromptForGratuity
                End If
              Else
                If objResult.m_bConnectError Then
                  eNewStage = cSession.eStage.eComplete
                Else
                  DisplayError("Error", objResult.m_szError)
                  eNewStage = eOldStage
                End If
              End If

            Case cSession.eStage.eConfimBillAmount
              Dim objResult As ConfirmationResult

              ' The confirmation sees the payment, gratuity and payments so far; Yes goes to
              ' processing, No back to the pay menu, Cancel restarts from logon, and any other
              ' result leaves the stage unchanged so confirmation is asked again.
              objResult = DoConfirmationProc(objTransaction, dTransactionPayment, dGratuityValue, objTotals.m_dPayments)

              If (objResult.m_bError = False) Then
                Select Case objResult.m_eResult
                  Case eResultCode.eYes
                    eNewStage = cSession.eStage.eProcessTransaction

                  Case eResultCode.eNo
                    eNewStage = cSession.eStage.eTransactionPayPrompt

                  Case eResultCode.eCancel
                    eNewStage = eOldStage

                End Select
              Else
                If objResult.m_bConnectError Then
                  eNewStage = cSession.eStage.eComplete
                Else
                  DisplayError("Error", objResult.m_szError)
                  eNewStage = eOldStage
                End If
              End If

            Case cSession.eStage.eSelectPaymentType
              ' The Card or Cash menu appears only when a cash media number is set; otherwise card
              ' is chosen without asking.
              If (m_iCashMediaNo > 0) Then 'Payment type cash ?

                Dim menu_ArrayList As New ArrayList

                menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("Card", cVerifoneEngageHosp.cSession.ePaymentTypeOptions.eCard))
                menu_ArrayList.Add(New cVerifoneEngageHosp.cVerifoneInputMessage.MenuEntryOption("Cash", cVerifoneEngageHosp.cSession.ePaymentTypeOptions.eCash))

                Dim objResult As cVerifoneEngageHosp.cSession.DisplayListResult

                objResult = DisplayList("Select Payment Method", menu_ArrayList)

                ' This stage judges success by the selection alone, not by m_bError. A selection
                ' of eNone leaves the stage unchanged, so the menu is shown again.
                If (objResult.m_objSelected IsNot Nothing) Then
                  ePaymentType = CInt(objResult.m_objSelected)

                  If ePaymentType <> cSession.ePaymentTypeOptions.eNone Then
                    eNewStage = cSession.eStage.eConfimBillAmount
                  End If
                Else
                  If objResult.m_bConnectError Then
                    eNewStage = cSession.eStage.eComplete
                  Else
                    eNewStage = eOldStage
                    DisplayError("Error", objResult.m_szError)
                  End If

                End If


              Else
                ePaymentType = cSession.ePaymentTypeOptions.eCard
                eNewStage = cSession.eStage.eConfimBillAmount
              End If

            Case cSession.eStage.eProcessTransaction
              Dim bAbandoned As Boolean = False
              Dim objCountedResult As cChipPinResult

              ' When the first attempt reports an invalid T record, DoTransactionProc runs once
              ' more with its last argument True, and the second result is used whether or not it
              ' succeeds.
              objCountedResult = DoTransactionProc(objTransaction, dTransactionPayment, dGratuityValue, bPartFilled, ePaymentType, False)

              If (objCountedResult.m_bInvalidTRecord) Then
                objCountedResult = DoTransactionProc(objTransaction, dTransactionPayment, dGratuityValue, bPartFilled, ePaymentType, True)
              End If

              ' Only a successful result adds to the totals: SaleOnlyValue goes to payments, which
              ' drive the outstanding balance, while gratuity, cash back and charity donation are
              ' kept apart. szReceiptText keeps only the latest successful receipt.
              If objCountedResult.m_eErrorCode = eResultCode.eSuccess Then
                objTotals.m_dPayments += objCountedResult.SaleOnlyValue
                objTotals.m_dGratuity += objCountedResult.m_dGratuityTotal
                objTotals.m_dCashBack += objCountedResult.m_dCashBackTotal
                objTotals.m_dCharityDonation += objCountedResult.m_dCharityDonationValue
                szReceiptText = objCountedResult.m_szReceiptText
              Else

                ' No error is shown while aborting. If showing the error itself hits a connection
                ' error, the bill is abandoned and the session completes.
                If (m_bAbortSession = False) Then
                  Dim objDisplayErrorResult As NpasResponse

                  objDisplayErrorResult = DisplayError("Transaction Error", objCountedResult.ErrorText)
                  If (objDisplayErrorResult.m_bError) Then

                    If objDisplayErrorResult.m_bConnectError Then
                      'set this transaction to complete
                      eNewStage = cSession.eStage.eComplete
                      bAbandoned = True
                    End If

                  End If

                End If

              End If

              If bAbandoned = False Then
                ' A failed transaction that is not abandoned still reaches this check; the bill
                ' completes once the outstanding balance after recorded payments is zero, and
                ' otherwise the user is asked whether to continue.
                If (objTransaction.OutStanding(objTotals.m_dPayments) = 0) Then
                  eNewStage = cSession.eStage.eComplete
                Else
                  eNewStage = cSession.eStage.eContinueTransaction
                End If
              End If

            Case cSession.eStage.eContinueTransaction
              Dim objResult As ConfirmationResult
              Dim dToBepaid As Decimal = objTransaction.OutStanding(objTotals.m_dPayments)

              If objTransaction.m_bRefund Then dToBepaid = dToBepaid * -1

              ' Yes returns to the pay menu for the remaining balance, No completes with the bill
              ' part paid, and Cancel restarts from logon, which resets objTotals and unlocks the
              ' bill.
              objResult = DoContinueTransactionProc(objTransaction, dTransactionPayment, dGratuityValue, objTotals.m_dPayments)
              If (objResult.m_bError = False) Then
                Select Case objResult.m_eResult
                  Case eResultCode.eYes
                    dTransactionPayment = dToBepaid
                    eNewStage = cSession.eStage.eTransactionPayPrompt

                  Case eResultCode.eNo
                    eNewStage = cSession.eStage.eComplete

                  Case eResultCode.eCancel
                    eNewStage = eOldStage

                End Select
              Else
                If objResult.m_bConnectError Then
                  eNewStage = cSession.eStage.eComplete
                Else
                  DisplayError("Error", objResult.m_szError)
                  eNewStage = eOldStage
                End If
              End If

            Case cSession.eStage.eComplete
              ' The lock is released before leaving the loop, but objTransaction itself is kept so
              ' the summary below can use it.
              If objTransaction IsNot Nothing Then
                If (objTransaction.m_lID > 0) Then
                  SetTransLock(objTransaction.m_lID, 0)
                End If
              End If
              Exit While
          End Select

        End While
        ' The summary runs only when not aborting and the totals are not zero. Full payment means
        ' recorded payments equal m_dTotalToPay; otherwise a partial message is shown instead.
        If m_bAbortSession = False Then
          If (objTotals.Total <> 0) Then
            If (objTransaction IsNot Nothing) Then
              If (objTotals.m_dPayments = objTransaction.m_dTotalToPay) Then
                Dim objResult As NpasResponse
                objResult = DisplayInfo(objTransaction.SaleText & " Complete", "Total Paid: " & cUtilities.FormatNumber(objTotals.Total, 2))

                If objResult.m_bError = False Then
                  'ask about receipt if needed

                  If szReceiptText.Length > 0 Then
                    Dim objPrintQuestionResult As ConfirmationResult

                    ' The receipt question is asked only after the summary displays without error
                    ' and the last successful transaction returned receipt text.
                    objPrintQuestionResult = DoPrintReceiptQuestionProc(objTransaction)

                    If (objPrintQuestionResult.m_bError = False) Then
                      Select Case objPrintQuestionResult.m_eResult
                        Case eResultCode.eCancel
                        Case eResultCode.eNo
                        Case eResultCode.eYes
                          PrintCustomerReceipt(objTransaction, szReceiptText)
                      End Select
                    Else
                      DisplayError("Print Error", objPrintQuestionResult.m_szError)
                    End If
                  End If

                End If


              Else
                DisplayInfo(objTransaction.SaleText & " Partial Complete", "Total Paid: " & cUtilities.FormatNumber(objTotals.Total, 2))
              End If
            Else
              DisplayInfo("Sale Complete", "Total Paid: " & cUtilities.FormatNumber(objTotals.m_dPayments, 2))
            End If

          End If
        End If

      Else
        cLog.Log(m_szAppPath, m_eLogID, "Failed To Connect To Status Port Device Will Need Rebooting " + m_szClientIP)
        RaiseEvent OnDisconnectError(Me, New PacketArgs With {.m_szClientIP = m_szClientIP})
      End If

      Dim objCancelResult As NpasResponse

      ' A Cancel goes to the device at every session end with a 5 second timeout, before
      ' Close(False).
      objCancelResult = SendNpasMessage("Cancel", "", 5)

      Close(False)

      ' On a connection error the device is treated as offline and Cancel is retried each second
      ' with a 2 second timeout until it answers without a connection error or the session is
      ' aborted.
      If (objCancelResult.m_bConnectError) Then
        'looks like device offline
        While m_bAbortSession = False
          If (SendNpasMessage("Cancel", "", 2).m_bConnectError = False) Then Exit While

          If (m_bAbortSession = False) Then
            System.Threading.Thread.Sleep(1000)
          End If
        End While

      End If

      Dim args As New PacketArgs

      ' OnSessionEnd gets an empty PacketArgs, unlike OnSessionStart, which carries the client IP.
      RaiseEvent OnSessionEnd(Me, args)

      cLog.Log(m_szAppPath, m_eLogID, "====== End Of This Session ======")
    End Sub

    ''' <summary>
    ''' Sends one command on a new connection and keeps waiting through timeouts while
    ''' CheckServiceNotAllowed returns True; a failed connect sets m_bConnectError, which DoWork's
    ''' stages use to end the session.
    ''' </summary>
    Private Function SendNpasMessage2(ByVal szCommand As String, ByVal szData As String, ByVal iTimeOut As Integer) As cVerifoneEngageHosp.cSession.NpasResponse
      Dim objResponse As New cVerifoneEngageHosp.cSession.NpasResponse
      Dim objClient As New cSimpleTCPClient

      If szData.Length > 0 Then
        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Msg2: " & szCommand & " Data: " & szData)
      Else
        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Msg2: " & szCommand)
      End If

      If (ConnectSocket(objClient).m_bError = False) Then

        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Msg2 Connected To: " & m_szClientIP)
        'Send Base64 text
        Dim szBase64 As String
        Dim szSend As String

        szBase64 = cUtilities.ConvertToBase64String(szData)

        If (szBase64.Length > 0) Then
          ' The message is the upper-cased command, a comma and the base64 data, ending in CRLF;
          ' when the base64 text is empty only the command and CRLF are sent.
          szSend = szCommand.ToUpper + "," + szBase64 + vbCrLf
        Else
          szSend = szCommand.ToUpper + vbCrLf
        End If

        If (objClient.Send(szSend) > 0) Then
          Dim bSending As Boolean = True

          While bSending
            Dim objPacketResult As cSimpleTCPClient.cGetPacketResult

            ' Each pass reads one packet framed by the client's start and end markers, waiting up
            ' to iTimeOut.
            objPacketResult = objClient.GetPacket(iTimeOut, objClient.StartMarker, objClient.EndMarker)

            Select Case objPacketResult.m_eErrorCode
              Case cSimpleTCPClient.eErrorCode.eNone
                'reply like : NpasResponse,BEFDPA==
                cLog.Log(m_szAppPath, m_eLogID, "Send Npas Got Reply: " & objPacketResult.DataNoCR)

                Dim objCommsSplit As String() = objPacketResult.DataNoCR.Split(",")

                ' A valid reply has exactly one comma, as in "NpasResponse,<base64>", and base64
                ' itself holds no comma. Its decoded text fills the response record and the
                ' header's device ID replaces m_iDeviceID; any other shape goes to DecodeError as
                ' raw text and is flagged as an error.
                If objCommsSplit.Length = 2 Then
                  Dim szTest As String = cUtilities.ConvertFromBase64String(objCommsSplit(1))

                  cLog.Log(m_szAppPath, m_eLogID, "Npas Decoded Reply: " & szTest)

                  objResponse.m_objResponseRec.Decode(szTest)
                  m_iDeviceID = objResponse.m_objResponseRec.MessageHeader.DeviceID

                Else
                  objResponse.m_objResponseRec.DecodeError(objPacketResult.DataNoCR)
                  objResponse.m_bError = True
                  If (objResponse.m_objResponseRec.VerifoneErrorRec IsNot Nothing) Then
                    objResponse.m_szError = objResponse.m_objResponseRec.VerifoneErrorRec.Message
                  End If
                End If

                bSending = False

              Case cSimpleTCPClient.eErrorCode.eTimeOut
                ' A timeout is not final while CheckServiceNotAllowed reports the device still in
                ' use: the loop reads again and stops only if the session is aborted.
                If CheckServiceNotAllowed() Then
                  'need to still assume a payment device is in use.
                  cLog.Log(m_szAppPath, m_eLogID, "Send Npas Still got comms still going to wait..")

                  If (m_bAbortSession) Then
                    objResponse.m_bError = True
                    objResponse.m_szError = "Error"

                    cLog.Log(m_szAppPath, m_eLogID, "Send Npas Error FAIL (aborting) To: " & m_szClientIP & " Error: " & objPacketResult.ErrorMessage)

                    bSending = False
                  End If


                Else
                  objResponse.m_bError = True
                  objResponse.m_szError = "Error"
                  cLog.Log(m_szAppPath, m_eLogID, "Send Npas2 Error TimeOut")

                  bSending = False
                End If


              Case Else
                objResponse.m_bError = True
                objResponse.m_szError = "Error"

                cLog.Log(m_szAppPath, m_eLogID, "Send Npas Error FAIL To: " & m_szClientIP & " Error: " & objPacketResult.ErrorMessage)

                bSending = False
            End Select
          End While

        Else
          objResponse.m_bError = True
          objResponse.m_szError = "Error Sending Data"
          cLog.Log(m_szAppPath, m_eLogID, "Send Npas Error FAIL To: " & m_szClientIP & " Error: " & objResponse.m_szError)
        End If

      Else
        objResponse.m_bError = True
        objResponse.m_bConnectError = True
        objResponse.m_szError = "Disconnected"
        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Connected FAIL To: " & m_szClientIP)
      End If

      ' The per-message client is closed on every path, whether the exchange worked or not.
      CloseClient(objClient)
      Return objResponse
    End Function

    ''' <summary>
    ''' Uses the same message format and reply decoding as SendNpasMessage2 but makes one
    ''' SendAndGetReply call, so a timeout comes back as a plain error without m_bConnectError; only
    ''' a failed connect sets that flag.
    ''' </summary>
    Public Function SendNpasMessage(ByVal szCommand As String, ByVal szData As String, ByVal iTimeOut As Integer) As cVerifoneEngageHosp.cSession.NpasResponse
      Dim objResponse As New cVerifoneEngageHosp.cSession.NpasResponse
      Dim objClient As New cSimpleTCPClient

      If szData.Length > 0 Then
        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Msg: " & szCommand & " Data: " & szData)
      Else
        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Msg: " & szCommand)
      End If

      If (ConnectSocket(objClient).m_bError = False) Then

        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Msg Connected To: " & m_szClientIP)
        'Send Base64 text
        Dim szBase64 As String
        Dim objPacketResult As cSimpleTCPClient.cGetPacketResult

        szBase64 = cUtilities.ConvertToBase64String(szData)

        If (szBase64.Length > 0) Then
          objPacketResult = objClient.SendAndGetReply(szCommand.ToUpper + "," + szBase64 + vbCrLf, iTimeOut)
        Else
          objPacketResult = objClient.SendAndGetReply(szCommand.ToUpper + vbCrLf, iTimeOut)
        End If


        'reply like : NpasResponse,BEFDPA==
        If (objPacketResult.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone) Then
          cLog.Log(m_szAppPath, m_eLogID, "Send Npas Got Reply: " & objPacketResult.DataNoCR)

          Dim objCommsSplit As String() = objPacketResult.DataNoCR.Split(",")

          If objCommsSplit.Length = 2 Then
            Dim szTest As String = cUtilities.ConvertFromBase64String(objCommsSplit(1))

            cLog.Log(m_szAppPath, m_eLogID, "Npas Decoded Reply: " & szTest)

            objResponse.m_objResponseRec.Decode(szTest)
            m_iDeviceID = objResponse.m_objResponseRec.MessageHeader.DeviceID

          Else
            objResponse.m_objResponseRec.DecodeError(objPacketResult.DataNoCR)
            objResponse.m_bError = True
            If (objResponse.m_objResponseRec.VerifoneErrorRec IsNot Nothing) Then
              objResponse.m_szError = objResponse.m_objResponseRec.VerifoneErrorRec.Message
            End If
          End If

        Else
          objResponse.m_bError = True
          objResponse.m_szError = "Error"

          cLog.Log(m_szAppPath, m_eLogID, "Send Npas Error FAIL To: " & m_szClientIP & " Error: " & objPacketResult.ErrorMessage)
        End If

      Else
        objResponse.m_bError = True
        objResponse.m_bConnectError = True
        objResponse.m_szError = "Disconnected"
        cLog.Log(m_szAppPath, m_eLogID, "Send Npas Connected FAIL To: " & m_szClientIP)
      End If

      CloseClient(objClient)
      Return objResponse
    End Function

    ''' <summary>
    ''' Sends raw text plus CRLF with no base64 and returns the packet result unparsed; a failed
    ''' connect yields a new result set to eNotConnected.
    ''' </summary>
    Private Function SendMessage(ByVal szMsg As String, ByVal iTimeOut As Integer) As cSimpleTCPClient.cGetPacketResult
      'Create a new instance of the client class
      Dim objClient As New cSimpleTCPClient
      Dim objResponse As cSimpleTCPClient.cGetPacketResult

      If (ConnectSocket(objClient).m_bError = False) Then
        objResponse = objClient.SendAndGetReply(szMsg + vbCrLf, iTimeOut)
      Else
        objResponse = New cSimpleTCPClient.cGetPacketResult
        objResponse.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNotConnected
      End If

      CloseClient(objClient)

      Return objResponse
    End Function

    Private Sub SetTransTimeout(ByVal iSeconds As Integer)
      ' Stores an absolute deadline, replacing any earlier one. Example: iSeconds 30 sets it 30
      ' seconds after the call; zero or a negative value gives a deadline already reached.
      m_dtTransactionTimeOut = Date.Now.AddSeconds(iSeconds)
    End Sub

  End Class
End Class
