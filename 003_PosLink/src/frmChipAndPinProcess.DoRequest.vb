' Sends one request to an Ocius/Verifone payment terminal for the chip-and-PIN form and reports
' the outcome, over either a TCP socket or the form's serial port. DoRequest picks the message for
' the requested operation, builds it from the device record, the ECR options and the form's
' current mode and amount, then sends it and waits for a reply through cChipAndPin helpers,
' SendTCPDataWaitForCRLF, WriteData or DoRequest2. The status label is updated through
' SafeUpdateLabel as each stage starts. Callers read the outcome from the ByRef objRes structure.
' KILLApp closes a desktop payment application by window name, and GetCommideaSettings reads
' Verifone integration settings.
Option Strict On

Imports System
Imports System.Diagnostics
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Net.Sockets
Imports System.Threading
Imports DTSoap = EposWebComms.DTSoap
Imports EposDatabase
Imports EposDatabase.cEFTDevices
Imports EposDatabase.FunctionFlags.cOciusReport
Imports EposDatabase.cOcius
Imports EposDatabase.cSQLAccessReadOnly
Imports EposDatabase.cSQLAccessReadWrite
Imports EposDatabase.cSpeech
Imports System.ServiceProcess
Imports System.IO.Ports
Imports EposDatabase.FunctionFlags.cEFTTransactions
Imports EposDatabase.cGeneral
Imports EposDatabase.cECRData

Imports PosLink.cChipAndPin
Imports EposDatabase.cCommideaUtils

Partial Public Class frmChipAndPinProcess
	Inherits frmPopupBase

    ''' <summary>
    ''' Dispatches on eOperation. objRes is the main output: every handled branch writes its error
    ''' code and data there. The returned objRet is a new structure with empty Data, and only the
    ''' logon and logoff branches overwrite it, with the terminal's raw reply. bSerial selects the
    ''' serial port (m_objPort) instead of objSock. When bSerial is false, requests end with CRLF.
    ''' bWaitForLoginResponse only affects a TCP logon.
    ''' </summary>
    Private Function DoRequest(eOperation As eOciusOperation, ByRef objRes As TCP_REPLY_STRUCT, bSerial As Boolean,
                                ByRef objSock As Socket, bWaitForLoginResponse As Boolean) As TCP_REPLY_STRUCT

        ' Data starts as an empty string rather than Nothing, so a caller that reads the returned
        ' structure for an operation that never fills it still gets a usable string.
        Dim objRet As New TCP_REPLY_STRUCT
        objRet.Data = String.Empty
        cLog.Log(m_szAppPath, m_eLogID, "In DoRequest Operation = " & eOperation)

        ' This is the reply timeout for serial replies and for Z records, 60 seconds by default.
        ' In unattended mode it drops to 15 seconds, except when uploading offline transactions,
        ' which keep the full 60.
        Dim iWaitForLastCharacterTimeSeconds As Integer = 60
        If UnattendedMode AndAlso m_eMainMode <> enumChipPinMode.eSendOffLineTransactions Then
            iWaitForLastCharacterTimeSeconds = 15
        End If

        Dim TCPWaitResult As cTCP.cTCPWaitResult

        Select Case eOperation

            Case eOciusOperation.eRequestLastMessage

                Dim sRequestString As String = String.Empty
                Dim bConnected As Boolean
                Dim AllReturnData As String = String.Empty

                ' REQLASTMSG opens its own connection to OCIUS_TRANS_PORT on the device IP if the
                ' socket is not already connected. The socket is closed again once the reply has
                ' been collected.
                If Not cChipAndPin.IsConnected(objSock) Then
                    bConnected = cChipAndPin.ConnectSocket(objSock, OCIUS_TRANS_PORT, m_objDevice.IP)
                Else
                    bConnected = True
                End If

                If bConnected Then

                    SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Requesting Info"))
                    ' The request text is fixed here, so the later length checks always pass. They
                    ' mirror the shape of the REQINFO loop below.
                    sRequestString = "REQLASTMSG,"
                    If sRequestString.Length > 0 AndAlso Not bSerial Then
                        sRequestString &= vbCrLf
                    End If
                    If sRequestString.Length > 0 Then
                        If Not bSerial Then
                            ' This short pause before every TCP send is shared with the REQINFO
                            ' path.
                            Thread.Sleep(50)
                            If cChipAndPin.SendTCPData(sRequestString, objSock, True, 10, False, m_eLogID) Then
                                objRes = cChipAndPin.GetReplyCRLF(objSock, m_eMainMode, 10)
                            Else
                                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                                objRes.Data = cUsrTxt.Txt("Error Sending Status")
                            End If
                        Else
                            ' On serial the request goes through WriteData with ChrW(6) as its
                            ' second argument. The Z record and logon send paths pass a line feed
                            ' there instead.
                            If WriteData(sRequestString, ChrW(6)) Then
                                SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Waiting For Terminal"))
                                objRes = cChipAndPin.GetReply(m_objPort, iWaitForLastCharacterTimeSeconds)
                            Else
                                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                                objRes.Data = cUsrTxt.Txt("Failed To Send Data To Ocius")
                            End If
                        End If
                    Else
                        objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                    End If

                    ' The reply is followed by a vbStx separator, giving the same layout as the
                    ' REQINFO results. On failure only the separator is appended.
                    If objRes.eErrorCode = eTCPErrorCodes.eNOERROR Then
                        AllReturnData &= objRes.Data & vbStx
                    Else
                        AllReturnData &= vbStx
                    End If
                    Thread.Sleep(0)

                    ' The socket is closed after the single request, even on failure. A caller
                    ' that reuses objSock afterwards needs to reconnect.
                    cChipAndPin.CloseSocket(objSock)

                Else
                    objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                    objRes.Data = cUsrTxt.Txt("No Connected")
                End If
                sRequestString = String.Empty

                ' Success requires both a clean reply and non-empty collected data. On success
                ' Data is the reply plus a trailing vbStx. On failure the code is forced to
                ' eSpecificError, and any earlier error text stays in Data.
                If objRes.eErrorCode = eTCPErrorCodes.eNOERROR AndAlso AllReturnData.Length > 0 Then
                    objRes.Data = AllReturnData
                    objRes.eErrorCode = eTCPErrorCodes.eNOERROR
                Else
                    objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                End If
            Case eOciusOperation.eRequestInfo

                Dim sRequestString As String = String.Empty
                Dim bConnected As Boolean
                Dim AllReturnData As String = String.Empty

                ' Runs six REQINFO queries, reconnecting and closing the socket for each one. A
                ' failed connection leaves the loop early, so the data only holds the segments
                ' gathered so far.
                For iRequestInfo As Integer = 1 To 6


                    ' The socket is closed at the end of every pass, so this check normally
                    ' reconnects on each iteration.
                    If Not cChipAndPin.IsConnected(objSock) Then
                        bConnected = cChipAndPin.ConnectSocket(objSock, OCIUS_TRANS_PORT, m_objDevice.IP)
                    Else
                        bConnected = True
                    End If

                    If Not bConnected Then Exit For

                    SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Requesting Info"))
                    sRequestString = "REQINFO,"
                    ' Builds the query for each pass. Passes 1, 3 and 5 send "REQINFO,n". Pass 2
                    ' is skipped on Verifone Engage devices. Pass 4 is always skipped. On Engage,
                    ' pass 6 sends "REQINFO,6,0,ALL,". An Engage device whose replies all succeed
                    ' therefore yields "r1<STX><STX>r3<STX><STX>r5<STX>r6<STX>".
                    Select Case iRequestInfo
                        Case 1
                            sRequestString &= iRequestInfo
                        Case 2
                            If m_objDevice.IsVerifoneEngage Then
                                sRequestString = String.Empty
                            Else

                                sRequestString &= iRequestInfo
                            End If
                        Case 3
                            sRequestString &= iRequestInfo
                        Case 4
                            ' An empty request string sends nothing for this pass and falls into
                            ' the error branch below, leaving an empty slot in the result.
                            sRequestString = String.Empty
                        Case 5
                            sRequestString &= iRequestInfo
                        Case 6
                            If m_objDevice.IsVerifoneEngage Then
                                sRequestString &= iRequestInfo & ",0,ALL,"
                            Else
                                sRequestString &= iRequestInfo
                            End If
                    End Select

                    If sRequestString.Length > 0 AndAlso Not bSerial Then
                        sRequestString &= vbCrLf
                    End If

                    ' Skipped or failed passes do not stop the loop. They only contribute an empty
                    ' segment.
                    If sRequestString.Length > 0 Then
                        If Not bSerial Then
                            Thread.Sleep(50)
                            If cChipAndPin.SendTCPData(sRequestString, objSock, True, 10, False, m_eLogID) Then
                                objRes = cChipAndPin.GetReplyCRLF(objSock, m_eMainMode, 10)
                            Else
                                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                                objRes.Data = cUsrTxt.Txt("Error Sending Status")
                            End If
                        Else
                            If WriteData(sRequestString, ChrW(6)) Then
                                SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Waiting For Terminal"))
                                objRes = cChipAndPin.GetReply(m_objPort, iWaitForLastCharacterTimeSeconds)
                            Else
                                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                                objRes.Data = cUsrTxt.Txt("Failed To Send Data To Ocius")
                            End If
                        End If
                    Else
                        ' Data is left unchanged here, so an earlier pass's text can remain in
                        ' objRes.Data until the final assignment overwrites it.
                        objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                    End If

                    ' Each pass adds exactly one vbStx. Callers can split the data on STX and find
                    ' pass n at position n-1, up to the pass where the loop stopped.
                    If objRes.eErrorCode = eTCPErrorCodes.eNOERROR Then
                        AllReturnData &= objRes.Data & vbStx
                    Else
                        AllReturnData &= vbStx
                    End If
                    Thread.Sleep(0)

                    ' Closing after each pass means the next iteration's IsConnected check fails
                    ' and a fresh connection is made.
                    cChipAndPin.CloseSocket(objSock)

                Next

                sRequestString = String.Empty

                ' The overall result counts as success whenever at least one pass connected,
                ' because each connected pass appends at least a separator. Individual pass errors
                ' are not carried into the final error code.
                objRes.Data = AllReturnData

                If AllReturnData.Length > 0 Then
                    objRes.eErrorCode = eTCPErrorCodes.eNOERROR
                Else
                    objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                End If

            Case eOciusOperation.eSendZRecord
                ' The Z record's command code comes from the form's current m_eZFunctions value.
                ' It must be set before SendString is built.
                m_objOciusZRecord.Command = CInt(m_eZFunctions)
                If Not bSerial Then
                    ' Over TCP the record is sent with a wait argument of 6, the same value the
                    ' logon uses for most EFT systems. A send failure returns the helper's own
                    ' error text.
                    TCPWaitResult = SendTCPDataWaitForCRLF(m_objOciusZRecord.SendString, objSock, m_eLogID, 6)
                    If Not TCPWaitResult.m_bError Then
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Waiting For Terminal"))
                        objRes = cChipAndPin.GetReplyCRLF(objSock, m_eMainMode, iWaitForLastCharacterTimeSeconds)
                    Else
                        objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                        objRes.Data = TCPWaitResult.m_szError
                    End If
                Else
                    ' On serial the Z record is written with a line feed as the second WriteData
                    ' argument, and the reply is read with the shared timeout.
                    If WriteData(m_objOciusZRecord.SendString, ControlChars.Lf) Then
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Waiting For Terminal"))
                        objRes = cChipAndPin.GetReply(m_objPort, iWaitForLastCharacterTimeSeconds)
                    Else
                        objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                        objRes.Data = cUsrTxt.Txt("Failed To Send Data To Ocius")
                    End If
                End If
                Thread.Sleep(0)
            Case eOciusOperation.eSendTRecord

                ' The account number, account ID, amount, modifier and the donation/gratuity
                ' suppression flags are reset on every T-record send. Values left over from a
                ' previous request on the same record object are therefore replaced. The
                ' mode-specific settings below may then override them.
                m_objOciusTRecord.m_AccountNumber = gblOptions.cThisECR.OciusAccountNo

                m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eNoSpecialHandling
                m_objOciusTRecord.m_dTransactionValue = m_dAmountToProcess
                m_objOciusTRecord.m_AccountID = gblOptions.cThisECR.OciusAccountID

                m_objOciusTRecord.SuppressCharitableDonation = m_bSuppressEFTCharitableDonation
                m_objOciusTRecord.SuppressGratuityPrompt = m_bSuppressEFTGratuity
                ' A merchant reference is only generated when a transaction object exists.
                ' Otherwise the record keeps whatever reference it already held.
                If m_objTransaction IsNot Nothing Then
                    m_objOciusTRecord.MerchantReferenceNumberInvoice = m_objTransaction.GenerateVerifoneSeqNo(m_dtBusDate, m_szLocation, m_iThisEcrNo)
                End If


                Dim sTSendString As String = String.Empty

                Select Case m_eMainMode
                    Case enumChipPinMode.eTransaction


                        ' Modifier precedence for sales starts with a card-not-present sale, which
                        ' becomes a telephone order. Stored card details then take priority and
                        ' switch it to account-on-file with that card's token, without registering
                        ' the card again.
                        If m_bCNP Then
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eCNPTelephoneOrder
                        End If

                        If m_objGotCardDetails IsNot Nothing Then
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eCNPAccountOnFile
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eDoNotRegister
                            m_objOciusTRecord.TokenID = m_objGotCardDetails.Token
                        Else
                            Select Case m_objDevice.m_eRegisterAccountOnFile
                                Case cEFTDeviceRec.eRegAccountOnFile.eDoNotPrompt
                                    m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eDoNotRegister
                                ' For this option the registration field is left as it was, so the
                                ' record's existing value is sent.
                                Case cEFTDeviceRec.eRegAccountOnFile.ePromptToRegisterAccount

                                Case cEFTDeviceRec.eRegAccountOnFile.eRegisterAccount
                                    m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegister

                            End Select
                        End If

                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Sending Transaction"))

                        ' Cash-back and gratuity prompting follow the device settings only for a
                        ' normal sale. The token modes below pass False for all three.
                        sTSendString = m_objOciusTRecord.SendString(Not bSerial, m_objDevice, m_objDevice.PromptForCashBack, m_objDevice.m_bPromptForGratuityOnPOS, m_objDevice.m_bPromptForGratuityOnPED)

                    Case enumChipPinMode.eGetTokenVerificationOnly

                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Getting Token"))

                        ' Only the verification-only mode changes the transaction type. The
                        ' token-with-value mode keeps the type the record already has.
                        m_objOciusTRecord.SetTransType(cOciusTRecord.eTransactionType.eAccountVerification)

                        ' A zero amount gives a register-only request with no special handling.
                        ' Any other amount makes it a pre-authorisation that also registers the
                        ' card. For example, 0 sends eRegisterOnly, while 12.50 sends
                        ' eAuthoriseOnlyPreAuth plus eRegister.
                        If m_dAmountToProcess = 0 Then
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eNoSpecialHandling
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegisterOnly
                        Else
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eAuthoriseOnlyPreAuth
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegister
                        End If

                        sTSendString = m_objOciusTRecord.SendString(Not bSerial, m_objDevice, False, False, False)

                    Case enumChipPinMode.eGetTokenWithValue

                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Getting Token"))

                        ' Uses the same amount rule as verification-only mode, but without
                        ' changing the transaction type.
                        If m_dAmountToProcess = 0.0 Then
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eNoSpecialHandling
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegisterOnly
                        Else
                            m_objOciusTRecord.m_eModifierHexbitmap = cOciusTRecord.eModifier.eAuthoriseOnlyPreAuth
                            m_objOciusTRecord.m_eRegAccountOnFile = cOciusTRecord.eRegAccountOnFile.eRegister


                        End If

                        sTSendString = m_objOciusTRecord.SendString(Not bSerial, m_objDevice, False, False, False)

                    Case enumChipPinMode.eSendOffLineTransactions
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Sending OffLine Transactions"))
                        ' The fixed command strings in these modes get their CRLF here. The
                        ' T-record SendString receives Not bSerial and handles its own line
                        ' ending.
                        sTSendString = "OLS,NOMSG"
                        If Not bSerial Then sTSendString &= vbCrLf
                    Case enumChipPinMode.eGetCardDetails
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Getting Card Details"))
                        sTSendString = "GDET,0,1"
                        If Not bSerial Then sTSendString &= vbCrLf
                    Case enumChipPinMode.eOciusCheckForUpdate
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Sending Check For Updates"))
                        sTSendString = "UPDAPP,"
                        If Not bSerial Then sTSendString &= vbCrLf

                    Case enumChipPinMode.eEFTReport
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Requesting Report"))
                        sTSendString = "REP,"
                        sTSendString &= CInt(m_eReportNo)
                        If Not bSerial Then sTSendString &= vbCrLf
                    Case enumChipPinMode.eLogout
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Sending Logout"))
                        sTSendString = "O,0"
                        If Not bSerial Then sTSendString &= vbCrLf
                    Case enumChipPinMode.eOciusSetOffLineMode
                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Setting OffLine Mode"))
                        sTSendString = "STAYOFFLINE,"
                        ' The value is clamped into 0–99 and written back to m_dAmountToProcess,
                        ' so later code sees the clamped value. For example, 150 sends
                        ' "STAYOFFLINE,99" and -5 sends "STAYOFFLINE,0".
                        If m_dAmountToProcess > 99 Then m_dAmountToProcess = 99
                        If m_dAmountToProcess < 0 Then m_dAmountToProcess = 0
                        sTSendString &= m_dAmountToProcess
                        If Not bSerial Then sTSendString &= vbCrLf

                End Select


                ' In any main mode not listed above the string stays empty, nothing is sent, and
                ' objRes keeps whatever it held on entry.
                If sTSendString.Length > 0 Then
                    DoRequest2(bSerial, sTSendString, objSock, objRes)
                End If

            Case eOciusOperation.eLogon

                Dim objData As New cOciusLoginRecord

                ' Credentials configured on the device take precedence. The ECR-wide Ocius user ID
                ' and PIN are only used when the device fields are empty.
                If m_objDevice.UserID.Length > 0 Then
                    objData.m_szUserID = m_objDevice.UserID
                Else
                    objData.m_szUserID = gblOptions.cThisECR.OciusUserID
                End If

                If m_objDevice.PIN.Length > 0 Then
                    objData.m_szPIN = m_objDevice.PIN
                Else
                    objData.m_szPIN = gblOptions.cThisECR.OciusUserPin
                End If

                ' The terminal menu always includes Select Bill and Logoff. New Transaction is
                ' added only when the device has not disabled it.
                If Not m_objDevice.DisableNewTransaction Then
                    objData.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eNewTransaction)
                End If
                objData.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eSelectBill)
                objData.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eLogoff)

                ' The attempt number is shown from the second consecutive logon attempt onwards.
                If m_iConsecuitiveLogonAttepts > 1 Then
                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Logging On Attempt #1", CStr(m_iConsecuitiveLogonAttepts)))
                Else
                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Logging On"))
                End If

                SafeClearOciusButtons()


                If Not bSerial Then

                    ' Smart Pay and Stratus devices send the logon with a wait argument of 0. All
                    ' other systems use 6.
                    Select Case m_eEFTType
                        Case eEFTSystem.eGeneric_Smart_Pay, eEFTSystem.eStratus
                            TCPWaitResult = SendTCPDataWaitForCRLF(objData.SendString(True, m_objDevice), objSock, m_eLogID, 0)
                        Case Else
                            TCPWaitResult = SendTCPDataWaitForCRLF(objData.SendString(True, m_objDevice), objSock, m_eLogID, 6)
                    End Select

                    If Not TCPWaitResult.m_bError Then
                        ' If the caller does not wait for the login reply, a successful send
                        ' leaves objRes untouched, and the logon outcome is left to later reads.
                        If bWaitForLoginResponse Then
                            objRet = cChipAndPin.GetReplyCRLF(objSock, m_eMainMode, 30)
                            If objRet.eErrorCode = eTCPErrorCodes.eNOERROR Then
                                objData.DecodeReply(objRet.Data)

                                If objData.LoggedIn Then
                                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Logged On"))
                                    objRes.eErrorCode = eTCPErrorCodes.eNOERROR
                                    objRes.Data = String.Empty
                                Else
                                    objRes.Data = objData.LogonError
                                    objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                                    ' After a failed logon, reply codes -30 and -78 show the
                                    ' terminal's error text, are logged as a configuration error
                                    ' and a possible invalid user/password respectively, and call
                                    ' CloseThreads. Other failure codes only set objRes.
                                    If objRet.ErrorNumberCode = -30 Then
                                        SafeUpdateLabel(cUsrTxt.Txt("Error"), objRet.ErrorText)
                                        cLog.Log(m_szAppPath, m_eLogID, "DoRequest - Config Error Quit Process")
                                        CloseThreads()
                                    End If
                                    If objRet.ErrorNumberCode = -78 Then
                                        SafeUpdateLabel(cUsrTxt.Txt("Error"), objRet.ErrorText)
                                        cLog.Log(m_szAppPath, m_eLogID, "DoRequest - Login Error Possible Invalid Login User / pass")
                                        CloseThreads()
                                    End If

                                End If
                            Else
                                objRes = objRet
                            End If
                        End If
                    Else
                        objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                        objRes.Data = TCPWaitResult.m_szError
                    End If

                Else
                    ' Over serial the logon always waits for the reply, whatever
                    ' bWaitForLoginResponse is. Failure codes get no special handling on this
                    ' path.
                    If WriteData(objData.SendString(False, m_objDevice), ControlChars.Lf) Then

                        objRet = cChipAndPin.GetReply(m_objPort, iWaitForLastCharacterTimeSeconds)

                        If objRet.eErrorCode = eTCPErrorCodes.eNOERROR Then
                            objData.DecodeReply(objRet.Data)
                            If objData.LoggedIn Then
                                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Logged On"))
                                objRes.eErrorCode = eTCPErrorCodes.eNOERROR
                                objRes.Data = String.Empty

                            Else
                                objRes.Data = objData.LogonError
                                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                            End If
                        Else
                            objRes = objRet
                        End If
                    Else
                        objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                        objRes.Data = cUsrTxt.Txt("Failed To Send Logon Request")
                    End If
                End If

            Case eOciusOperation.eLogoff


                Dim objData As New cOciusLogOffRecord
                objData.m_eFunction = cOciusLogOffRecord.eFunction.eLogout

                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Logging Off"))

                ' Logoff is always sent over the socket, even when bSerial is true. There is no
                ' serial branch here.
                If cChipAndPin.SendTCPData(objData.SendString, objSock, True, 10, False, m_eLogID) Then


                    ' The reply is read with cChipAndPin.GetReply using the socket and the fixed
                    ' arguments 17 and 20, rather than the CRLF reader used elsewhere.
                    objRet = cChipAndPin.GetReply(objSock, 17, 20)

                    If objRet.eErrorCode = eTCPErrorCodes.eNOERROR Then
                        objData.DecodeReply(objRet.Data)
                        If objData.LoggedOff Then
                            objRes.eErrorCode = eTCPErrorCodes.eNOERROR
                            objRes.Data = String.Empty
                        Else
                            objRes.Data = objData.LogOffError
                            objRes.eErrorCode = eTCPErrorCodes.eSpecificError

                        End If
                    Else
                        objRes = objRet
                    End If

                Else
                    objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                    objRes.Data = cUsrTxt.Txt("Failed To Send Logoff Request")
                End If

            ' Unhandled operations report failure through objRes without any terminal traffic.
            Case Else
                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                objRes.Data = cUsrTxt.Txt("Operation Not Supported")
        End Select

        ' Callers wanting the outcome should use objRes. The returned structure only holds the
        ' terminal's raw logon or logoff reply.
        Return objRet
    End Function

    ''' <summary>
    ''' Closes the desktop payment application for Ocius or Commidea if its window is open. Its
    ''' result is True only for other EFT systems. For Ocius and Commidea it stays False whether or
    ''' not anything was closed.
    ''' </summary>
    Private Function KILLApp(eEftSystem As EposDatabase.cEFTDevices.eEFTSystem) As Boolean
        Dim bRet As Boolean

        Dim DSNName As String = String.Empty
        Dim szAppName As String = String.Empty
        Dim szAppExe As String = String.Empty

        Select Case eEftSystem


            Case eEFTSystem.eOcius
                szAppName = "Ocius4PC"

                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Checking Ocius For PC Running Status"))
                If cSendMessage.WindowOpen(szAppName) Then
                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Closing Ocius For PC"))
                    cSendMessage.KillApp(szAppName)
                End If

            Case eEFTSystem.eCommidea

                szAppName = "Sentinel"
                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Checking Sentinel Running Status"))
                If cSendMessage.WindowOpen(szAppName) Then
                    SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Closing Sentinel"))
                    cSendMessage.KillApp(szAppName)
                    ' The two-second pause after closing Sentinel runs only when the window was
                    ' found. It gives the process time to go away before the caller continues.
                    Thread.Sleep(2000)
                End If


            ' No application is checked or closed for other systems, and the function reports
            ' True.
            Case Else
                bRet = True
        End Select

        Return bRet
    End Function

    ''' <summary>
    ''' Settings are read through cCommideaUtils.GetVerifoneSettings with an empty string argument.
    ''' The eEftSystem value passed in does not change the result.
    ''' </summary>
    Private Function GetCommideaSettings(eEftSystem As EposDatabase.cEFTDevices.eEFTSystem) As cGetIntegrationVersionResult
        Return New cCommideaUtils().GetVerifoneSettings(String.Empty)

    End Function

End Class
