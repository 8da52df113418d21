' Runs a card payment through the Dojo cloud API for this popup form. HandleDojoComms builds a
' cDojoApiRequests object from the PaymentSense cloud interface settings and picks a terminal,
' either from the API or as a blank placeholder when a previous payment id is reused. It then
' branches on m_eMainMode to run a pre-auth, an increment pre-auth or a transaction, and passes
' each result to HandleDojoResult. For a card-present sale with no previous id, it calls
' DoPosPrompts first. That method asks for cashback and tips and stores them in m_dCashBackAmount
' and m_dTipsAmount, which HandleDojoComms zeroes just before its mode branch. Failures write an
' error code and text into m_objResult and show them with an OK button.
Option Explicit On
Option Strict On
Imports System.Threading
Imports EposDatabase

Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Private Member Variables"

    'Transaction Amount


    'Mag card details


#End Region


    ''' <summary>
    ''' Asks the operator for optional cashback and tips before a sale. It only acts in eTransaction
    ''' mode when m_bIsRefund is false, and each prompt also depends on its own device flag.
    ''' </summary>
    Private Sub DoPosPrompts()

        If (m_eMainMode = cChipAndPin.enumChipPinMode.eTransaction) AndAlso (Not m_bIsRefund) Then

            If m_objDevice.PromptForCashBack Then

                Dim objRes As frmPopupBase.eButtonSelected
                objRes = ShowButtonPrompt("CashBack", "Cashback Required ?", 30, frmPopupBase.eButtonSelected.eButton2, New String() {"Yes", "No"})

                ' Only button 1 ("Yes") opens the keypad. Any other result leaves
                ' m_dCashBackAmount unchanged, which is zero when called from HandleDojoComms.
                If objRes = frmPopupBase.eButtonSelected.eButton1 Then

                    Dim objResKeypad As KeyPadDialogResult

                    objResKeypad = ShowKeyPadPrompt(2, 13, 10000, "Enter Cashback Amount", 60)

                    ' A cancelled keypad keeps the earlier amount rather than storing the empty or
                    ' partial entry.
                    If Not objResKeypad.m_bCancel Then
                        m_dCashBackAmount = cUtilities.StringToDecimal(objResKeypad.m_szVal)
                    End If

                End If

            End If

            ' The tips prompt is independent of the cashback prompt, so one sale can carry both
            ' amounts.
            If m_objDevice.m_bPromptForGratuityOnPOS Then

                Dim objRes As frmPopupBase.eButtonSelected
                objRes = ShowButtonPrompt("Tips", "Tips Required ?", 30, frmPopupBase.eButtonSelected.eButton2, New String() {"Yes", "No"})

                If objRes = frmPopupBase.eButtonSelected.eButton1 Then

                    Dim objResKeypad As KeyPadDialogResult

                    objResKeypad = ShowKeyPadPrompt(2, 13, 10000, "Enter Tips Amount", 60)

                    If Not objResKeypad.m_bCancel Then
                        m_dTipsAmount = cUtilities.StringToDecimal(objResKeypad.m_szVal)
                    End If

                End If

            End If

        End If


    End Sub


    ''' <summary>
    ''' Picks a Dojo terminal, then starts the request that matches m_eMainMode. The outcome lands
    ''' in m_objResult, either through HandleDojoResult or through the error branches below.
    ''' </summary>
    Private Sub HandleDojoComms()

        Dim objInterFace As EposDatabase.cInterfaces.cPaymentSenseCloud
        Dim objInterFaceHelper As New EposDatabase.cInterfaces

        Dim objTerminalsResult As cDojoApiRequests.GetTerminalsResult
        Dim eSessionType As cDojoApiRequests.TerminalSessionRec.eSessionType

        ' CType raises an exception if the interface returned for ePaymentSenseApi is not a
        ' cPaymentSenseCloud. If it is Nothing, the constructor call below fails on
        ' objInterFace.URL.
        objInterFace = CType(objInterFaceHelper.GetInterFace(cInterfaces.eInterfaceType.ePaymentSenseApi), cInterfaces.cPaymentSenseCloud)

        ' The request object is kept in a form field and carries the URL, timeout, API key and
        ' installer id of the cloud interface.
        m_objDojoApiRequest = New cDojoApiRequests(m_objEcr, m_szAppPath, objInterFace.URL, objInterFace.TimeOut, objInterFace.DoJoAPIKey, m_szLocation, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString, objInterFace.InstallerId)

        'Just to speed things up , if we are doing refund with a previous payment intent 
        'unfortunetly have to specifify terminal id (not retrieved from the API server in this case)
        objTerminalsResult = Nothing
        ' A placeholder one-record terminal result skips the GetTerminals call. Because
        ' objTerminalsResult stays non-Nothing, the lookup below does not run.
        Select Case m_eMainMode

            Case cChipAndPin.enumChipPinMode.eGetTokenWithValue
                'do nuffing

            Case cChipAndPin.enumChipPinMode.eTransaction

                ' The placeholder is used only when card details hold both a non-empty token and
                ' an AuthVal above zero. For example, token "abc" with AuthVal 0 still triggers a
                ' terminal lookup.
                If (Not (m_objGotCardDetails Is Nothing)) AndAlso (m_objGotCardDetails.Token.Length > 0) AndAlso (m_objGotCardDetails.AuthVal > 0) Then
                    'just using the token for refund  (we dont need to fill this in as not used)
                    objTerminalsResult = New cDojoApiRequests.GetTerminalsResult
                    objTerminalsResult.m_arrRecs = New cDojoApiRequests.TerminalRec(0) {}
                    objTerminalsResult.m_arrRecs(0) = New cDojoApiRequests.TerminalRec
                End If

            ' Increment pre-auth always skips the lookup, even without a token. The missing token
            ' is caught later by the szPrevPayId check in this mode's branch.
            Case cChipAndPin.enumChipPinMode.eIncrementPreAuth
                objTerminalsResult = New cDojoApiRequests.GetTerminalsResult
                objTerminalsResult.m_arrRecs = New cDojoApiRequests.TerminalRec(0) {}
                objTerminalsResult.m_arrRecs(0) = New cDojoApiRequests.TerminalRec

        End Select

        ' The lookup uses the device's TerminalID. The error texts below treat an empty TerminalID
        ' as a request for the whole terminal list.
        If objTerminalsResult Is Nothing Then objTerminalsResult = m_objDojoApiRequest.GetTerminals(m_objDevice.TerminalID)

        If Not objTerminalsResult.m_bError Then


            If Not objTerminalsResult.m_arrRecs Is Nothing Then

                If objTerminalsResult.m_arrRecs.Length > 0 Then

                    Dim objTerminal As cDojoApiRequests.TerminalRec

                    ' A single record, including the blank placeholder, is used as is. With
                    ' several records, GetDojoTID chooses one, and if it returns Nothing the form
                    ' closes with Cancel.
                    If objTerminalsResult.m_arrRecs.Length = 1 Then
                        objTerminal = objTerminalsResult.m_arrRecs(0)
                    Else 'get tid of same name if more than 1 of the same devices on account
                        'which type of device
                        objTerminal = GetDojoTID(objTerminalsResult)
                    End If

                    If Not (objTerminal Is Nothing) Then

                        ' The amounts are cleared before any mode runs, so only values entered by
                        ' DoPosPrompts during this call reach DoTransaction.
                        m_dCashBackAmount = 0
                        m_dTipsAmount = 0

                        Select Case m_eMainMode

                            Case cChipAndPin.enumChipPinMode.eGetTokenWithValue

                                cLog.Log(m_szAppPath, m_eLogID, " **** START GetTokenWithValue " & m_dAmountToProcess & " ***")

                                SafeClearOciusButtons()
                                SafeUpdateLabel("Dojo", "Starting Pre-Auth")


                                ' A pre-auth is sent as a Sale session with Manual capture, no
                                ' previous id, and zero cashback and tips.
                                eSessionType = cDojoApiRequests.TerminalSessionRec.eSessionType.Sale


                                Dim szIntMediaSeqNo As String
                                Dim objCaptureResult As cDojoApiRequests.DoTransactionResult

                                ' Each request gets a fresh sequence number generated from the ECR
                                ' number.
                                szIntMediaSeqNo = CStr(m_objTransaction.GenerateIntMediaSeqNo(m_objEcr.EcrNo, True))

                                objCaptureResult = m_objDojoApiRequest.DoTransaction(objTerminal, m_dAmountToProcess, 0, eSessionType, m_szCurrencyCode, m_bCNP, "", 0, 0, cDojoApiRequests.CreatePaymentIntentsResult.eNumCaptureMode.Manual, szIntMediaSeqNo, m_eMainMode)


                                HandleDojoResult(objCaptureResult)


                            Case cChipAndPin.enumChipPinMode.eIncrementPreAuth

                                Dim szPrevPayId As String
                                szPrevPayId = ""
                                ' The stored card token serves as the previous payment intent id
                                ' that the increment is applied to.
                                If (Not (m_objGotCardDetails Is Nothing)) Then szPrevPayId = m_objGotCardDetails.Token


                                If szPrevPayId.Length > 0 Then

                                    cLog.Log(m_szAppPath, m_eLogID, " **** START GetTokenWithValue " & m_dAmountToProcess & " ***")

                                    SafeClearOciusButtons()
                                    SafeUpdateLabel("Dojo", "Starting Increment Pre-Auth")


                                    eSessionType = cDojoApiRequests.TerminalSessionRec.eSessionType.Sale

                                    Dim szIntMediaSeqNo As String
                                    Dim objCaptureResult As cDojoApiRequests.DoTransactionResult

                                    szIntMediaSeqNo = CStr(m_objTransaction.GenerateIntMediaSeqNo(m_objEcr.EcrNo, True))

                                    ' This call matches the pre-auth one, except that the previous
                                    ' payment id is passed, which is what makes it an increment.
                                    objCaptureResult = m_objDojoApiRequest.DoTransaction(objTerminal, m_dAmountToProcess, 0, eSessionType, m_szCurrencyCode, m_bCNP, szPrevPayId, 0, 0, cDojoApiRequests.CreatePaymentIntentsResult.eNumCaptureMode.Manual, szIntMediaSeqNo, m_eMainMode)


                                    HandleDojoResult(objCaptureResult)


                                Else

                                    ' The form is not closed here. The error stays in m_objResult
                                    ' while the label and OK button show it.
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = "No Previous Payment Intent Id"


                                    'allow retry (enter different card)              

                                    SafeUpdateLabel(cUsrTxt.Txt("Dojo Error"), m_objResult.ErrorText)
                                    SafeShowOKButton(20)


                                End If

                            Case cChipAndPin.enumChipPinMode.eTransaction

                                Dim szPrevPayId As String
                                Dim dAuthVal As Double

                                cLog.Log(m_szAppPath, m_eLogID, " **** START Transaction " & m_dAmountToProcess & " ***")

                                szPrevPayId = ""
                                dAuthVal = 0

                                ' A stored token means this sale reuses an earlier payment, so the
                                ' session is fixed to Sale. In refund mode, the same case is
                                ' rejected instead.
                                If (Not (m_objGotCardDetails Is Nothing)) Then
                                    szPrevPayId = m_objGotCardDetails.Token
                                    dAuthVal = m_objGotCardDetails.AuthVal
                                    If szPrevPayId.Length > 0 Then

                                        eSessionType = cDojoApiRequests.TerminalSessionRec.eSessionType.Sale

                                        If IsRefundType Then
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Not Allowed In Refund Mode")

                                            SafeUpdateLabel(cUsrTxt.Txt("Dojo"), m_objResult.ErrorText)
                                            SafeShowOKButton(20)

                                        End If

                                    End If
                                End If

                                ' The transaction is sent only when nothing above has set an
                                ' error, such as the refund-mode rejection.
                                If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNone Then

                                    ' When no token set the session type, refund mode gives
                                    ' UnlinkedRefund and any other case gives Sale.
                                    If eSessionType = cDojoApiRequests.TerminalSessionRec.eSessionType.NotSet Then
                                        If IsRefundType Then
                                            eSessionType = cDojoApiRequests.TerminalSessionRec.eSessionType.UnlinkedRefund
                                        Else
                                            eSessionType = cDojoApiRequests.TerminalSessionRec.eSessionType.Sale
                                        End If
                                    End If

                                    ' Prompts run only for a card-present Sale without a previous
                                    ' id. For example, a CNP sale or an unlinked refund goes ahead
                                    ' with cashback and tips of zero.
                                    If (eSessionType = cDojoApiRequests.TerminalSessionRec.eSessionType.Sale) AndAlso (Not m_bCNP) AndAlso (szPrevPayId.Length = 0) Then
                                        DoPosPrompts()
                                    End If

                                    SafeClearOciusButtons()
                                    SafeUpdateLabel("Dojo", "Starting Transaction")

                                    Dim szIntMediaSeqNo As String
                                    Dim objCaptureResult As cDojoApiRequests.DoTransactionResult

                                    szIntMediaSeqNo = CStr(m_objTransaction.GenerateIntMediaSeqNo(m_objEcr.EcrNo, True))

                                    ' Unlike the pre-auth paths, this request uses Auto capture.
                                    ' It passes the previous id, its AuthVal, and the cashback and
                                    ' tips converted from Decimal to Double.
                                    objCaptureResult = m_objDojoApiRequest.DoTransaction(objTerminal, m_dAmountToProcess, CDbl(m_dCashBackAmount), eSessionType, m_szCurrencyCode, m_bCNP, szPrevPayId, dAuthVal, CDbl(m_dTipsAmount), cDojoApiRequests.CreatePaymentIntentsResult.eNumCaptureMode.Auto, szIntMediaSeqNo, m_eMainMode)

                                    HandleDojoResult(objCaptureResult)

                                End If

                            ' Any mode other than the three handled above is reported as
                            ' unsupported without contacting the terminal.
                            Case Else

                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Not Supported"

                                SafeUpdateLabel(cUsrTxt.Txt("Dojo Error"), m_objResult.ErrorText)
                                SafeShowOKButton(20)

                        End Select


                    Else
                        ' No error text is set here, and the form closes at once instead of
                        ' waiting for OK.
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        CloseForm(DialogResult.Cancel)
                    End If

                Else

                    ' The API answered without error but returned an empty terminal array.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError

                    If m_objDevice.TerminalID.Length = 0 Then
                        m_objResult.ErrorText = "Failed To Get PDQ Terminal List"
                    Else
                        m_objResult.ErrorText = "Failed To Get PDQ Terminal"
                    End If


                    SafeUpdateLabel(cUsrTxt.Txt("Dojo Error"), m_objResult.ErrorText)
                    SafeShowOKButton(20)

                End If

            Else

                ' The API answered without error but returned no terminal array at all. The
                ' message differs depending on whether a specific TerminalID was requested.
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError

                If m_objDevice.TerminalID.Length = 0 Then
                    m_objResult.ErrorText = "No Terminals Setup On This Account"
                Else
                    m_objResult.ErrorText = "Failed To Get PDQ Terminal"
                End If

                SafeUpdateLabel(cUsrTxt.Txt("Dojo Error"), m_objResult.ErrorText)
                SafeShowOKButton(20)

            End If


        Else

            ' The error text from the API call is passed through to the result and label
            ' unchanged.
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = objTerminalsResult.m_szError

            SafeUpdateLabel(cUsrTxt.Txt("Dojo Error"), m_objResult.ErrorText)
            SafeShowOKButton(20)

        End If


    End Sub

End Class
