' Sends payment-terminal requests over TCP or a serial port and returns the terminal's answer to
' the chip-and-PIN form as a TCP_REPLY_STRUCT. WorldPayRequest connects a socket to the device IP,
' fills either the shared report record or the shared transaction record from the form's mode,
' amount and stored card details, sends it, waits for one reply and closes the socket.
' CommideaRequest opens a socket on OCIUS_TRANS_PORT or the form's serial port, pauses, then
' passes the operation to DoRequest. DoRequest2 sends one message and reads until a reply that is
' not a progress update arrives. Failures come back through eErrorCode and Data.
Imports PosLink.cTCP
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cEFTDevices.eEFTSystem
Imports EposDatabase.cDevice
Imports EposComms
Imports EposComms.SerialPorts
Imports EposComms.SerialPorts.cDisplayDevices
Imports PosLink.cChipAndPin

Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Threading
Partial Public Class frmChipAndPinProcess

    Inherits frmPopupBase




#Region "Methods"

#Region "WorldPay"

    ''' <summary>
    ''' Builds and sends one WorldPay message on iPort, chosen by m_eMainMode (and m_eReportNo for
    ''' reports). The records m_objWorldPayReport and m_objWorldPayTRecord are form fields, so any
    ''' property not set here keeps the value from an earlier use.
    ''' </summary>
    Private Function WorldPayRequest(ByVal iPort As Integer) As TCP_REPLY_STRUCT
        Dim objResMain As TCP_REPLY_STRUCT
        objResMain = Nothing
        objResMain.Data = String.Empty
        Dim objResInfo As TCP_REPLY_STRUCT
        objResInfo = Nothing
        objResMain.Data = String.Empty
        objResInfo.Data = String.Empty

        ' The socket is created only when the field is empty and is reused afterwards. If creation
        ' throws, the field stays Nothing, the block below is skipped and the exception text is
        ' returned.
        If m_objWorldPayTrans Is Nothing Then
            Try
                m_objWorldPayTrans = New Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
            Catch ex As Exception
                objResMain.eErrorCode = eTCPErrorCodes.eException
                objResMain.Data = "Cannot Open Socket: " & ex.Message
            End Try
        End If
        If Not m_objWorldPayTrans Is Nothing Then

            SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Connecting To WorldPay"))

            ' A failed connect skips the whole mode switch and returns the "Cannot Connect To
            ' EasyVTerminal" error, but the socket is still closed below.
            If cChipAndPin.ConnectSocket(m_objWorldPayTrans, iPort, m_objDevice.IP) Then


                Select Case m_eMainMode

                    Case cChipAndPin.enumChipPinMode.eEFTReport

                        ' Each report case sets the report type and instance number, sends with a
                        ' 10 argument and waits 30 for the reply. A report number not listed sends
                        ' nothing, and the result keeps its empty Data.
                        Select Case m_eReportNo


                            Case FunctionFlags.cOciusReport.eOciusReports.eCustomerSummary

                                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Reprint Customer Receipt"))

                                m_objWorldPayReport.ReportType = cWorldPayReportRecord.eNumReportType.eReprintsCustomerReceipt
                                m_objWorldPayReport.InstanceNo = m_objDevice.WorldPayInstanceNo

                                ' On a failed send only the error code is set, so Data stays empty
                                ' for the caller.
                                If cChipAndPin.SendTCPData(m_objWorldPayReport.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                                    objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 30)

                                Else

                                    objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                                End If


                            Case FunctionFlags.cOciusReport.eOciusReports.eOpDetail

                                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Reprint Merchant Receipt"))

                                m_objWorldPayReport.ReportType = cWorldPayReportRecord.eNumReportType.eReprintsMerchantReceipt
                                m_objWorldPayReport.InstanceNo = m_objDevice.WorldPayInstanceNo

                                If cChipAndPin.SendTCPData(m_objWorldPayReport.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                                    objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 30)

                                Else

                                    objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                                End If


                            Case FunctionFlags.cOciusReport.eOciusReports.eXReport

                                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Retrieving X Report"))

                                m_objWorldPayReport.ReportType = cWorldPayReportRecord.eNumReportType.eXReport
                                m_objWorldPayReport.InstanceNo = m_objDevice.WorldPayInstanceNo


                                If cChipAndPin.SendTCPData(m_objWorldPayReport.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                                    objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 30)

                                Else

                                    objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                                End If

                            Case FunctionFlags.cOciusReport.eOciusReports.eZReport

                                SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Retrieving Z Report"))

                                m_objWorldPayReport.ReportType = cWorldPayReportRecord.eNumReportType.eZReport
                                m_objWorldPayReport.InstanceNo = m_objDevice.WorldPayInstanceNo


                                If cChipAndPin.SendTCPData(m_objWorldPayReport.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                                    objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 30)

                                Else

                                    objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                                End If


                        End Select

                    Case cChipAndPin.enumChipPinMode.eGetTokenVerificationOnly

                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Getting Token"))

                        ' Every transaction-style request gets a fresh reference from the
                        ' transaction's long media sequence number for this ECR.
                        m_objWorldPayTRecord.TransRef = m_objTransaction.GenerateLongMediaSeqNo(m_iThisEcrNo)

                        ' The card-not-present subtype is only ever set here, never cleared, so
                        ' when m_bCNP is False the record keeps whatever subtype it already held.
                        If m_bCNP Then

                            m_objWorldPayTRecord.TransSubType = cWorldPayTRecord.eSubType.eCardNotPresentTransaction

                        End If

                        If (m_dAmountToProcess > 0) Then
                            m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eSale
                        Else
                            m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eRefund
                        End If
                        m_objWorldPayTRecord.TransValue = m_dAmountToProcess

                        ' The type is replaced here, so the token request goes out as a
                        ' pre-authorisation carrying m_dAmountToProcess, including its sign.
                        m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.ePreAuth

                        SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Starting Transaction"))

                        If cChipAndPin.SendTCPData(m_objWorldPayTRecord.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                            ' HasTransactionResult is False only while the 120 wait for the reply
                            ' runs. It is set back to True after GetReplyWorldPay returns,
                            ' whatever that reply holds.
                            If Not m_objWorldPayStatusRec Is Nothing Then

                                m_objWorldPayStatusRec.HasTransactionResult = False

                            End If
                            objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 120)
                            If Not m_objWorldPayStatusRec Is Nothing Then

                                m_objWorldPayStatusRec.HasTransactionResult = True

                            End If

                        Else

                            objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                        End If

                    ' Takes the same steps as the verification-only token case above.
                    Case cChipAndPin.enumChipPinMode.eGetTokenWithValue

                        SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Getting Token"))

                        m_objWorldPayTRecord.TransRef = m_objTransaction.GenerateLongMediaSeqNo(m_iThisEcrNo)

                        If m_bCNP Then

                            m_objWorldPayTRecord.TransSubType = cWorldPayTRecord.eSubType.eCardNotPresentTransaction

                        End If

                        If (m_dAmountToProcess > 0) Then
                            m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eSale
                        Else
                            m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eRefund
                        End If
                        m_objWorldPayTRecord.TransValue = m_dAmountToProcess

                        m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.ePreAuth

                        SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Starting Transaction"))

                        If cChipAndPin.SendTCPData(m_objWorldPayTRecord.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                            If Not m_objWorldPayStatusRec Is Nothing Then

                                m_objWorldPayStatusRec.HasTransactionResult = False

                            End If
                            objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 120)
                            If Not m_objWorldPayStatusRec Is Nothing Then

                                m_objWorldPayStatusRec.HasTransactionResult = True

                            End If

                        Else

                            objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                        End If

                    Case cChipAndPin.enumChipPinMode.eGetEFTInfo

                        SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Getting Device Info"))

                        ' Only the transaction type is set, so the serial-number request reuses
                        ' the reference and other fields left in the shared record.
                        m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eGetSerialNumberOfConnectedPinpad

                        If cChipAndPin.SendTCPData(m_objWorldPayTRecord.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                            If Not m_objWorldPayStatusRec Is Nothing Then

                                m_objWorldPayStatusRec.HasTransactionResult = False

                            End If
                            objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 120)
                            If Not m_objWorldPayStatusRec Is Nothing Then

                                m_objWorldPayStatusRec.HasTransactionResult = True

                            End If

                        Else

                            objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                        End If

                    Case cChipAndPin.enumChipPinMode.eTransaction

                        Dim dAmount As Double
                        dAmount = m_dAmountToProcess

                        ' The terminal is sent a positive value and the sign is carried by
                        ' TransType. For example, -12.50 is sent as 12.50 with eRefund. A zero
                        ' amount falls to the refund branch with a value of 0.
                        If dAmount < 0 Then

                            dAmount = m_dAmountToProcess * -1

                        End If

                        m_objWorldPayTRecord.TransRef = m_objTransaction.GenerateLongMediaSeqNo(m_iThisEcrNo)

                        If m_bCNP Then

                            m_objWorldPayTRecord.TransSubType = cWorldPayTRecord.eSubType.eCardNotPresentTransaction

                        End If

                        If m_dAmountToProcess > 0 Then
                            m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eSale
                        Else
                            m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eRefund
                        End If
                        m_objWorldPayTRecord.TransValue = dAmount

                        ' When card details were captured earlier, a positive amount becomes a
                        ' sales completion using the stored token, card number and expiry. A
                        ' negative or zero amount with stored details is refused before anything
                        ' is sent.
                        If Not m_objGotCardDetails Is Nothing Then

                            If m_dAmountToProcess > 0 Then

                                ' we have already got the cards auth token

                                m_objWorldPayTRecord.TransType = cWorldPayTRecord.eTransactionType.eSalesCompletion
                                m_objWorldPayTRecord.TransSubType = cWorldPayTRecord.eSubType.eTransactionTypeSaleCompletion
                                m_objWorldPayTRecord.TransRef2 = m_objGotCardDetails.Token
                                m_objWorldPayTRecord.CardNumber = m_objGotCardDetails.CardNumber
                                m_objWorldPayTRecord.CardExpiryDate = m_objGotCardDetails.CardExpiryDate

                            Else

                                objResMain.eErrorCode = eTCPErrorCodes.eSpecificError
                                objResMain.Data = cUsrTxt.Txt("Operation Not Supported")

                            End If

                        End If

                        ' Stops the send when the token check above has already set an error.
                        If objResMain.eErrorCode = eTCPErrorCodes.eNoError Then

                            SafeUpdateLabel(String.Empty, cUsrTxt.Txt("Starting Transaction"))

                            If cChipAndPin.SendTCPData(m_objWorldPayTRecord.SendString, m_objWorldPayTrans, False, 10, False, m_eLogID) Then

                                If Not m_objWorldPayStatusRec Is Nothing Then

                                    m_objWorldPayStatusRec.HasTransactionResult = False

                                End If
                                objResMain = cChipAndPin.GetReplyWorldPay(m_objWorldPayTrans, 120)
                                If Not m_objWorldPayStatusRec Is Nothing Then

                                    m_objWorldPayStatusRec.HasTransactionResult = True

                                End If

                            Else

                                objResMain.eErrorCode = eTCPErrorCodes.eSpecificError

                            End If

                        End If


                    ' Modes with no WorldPay mapping return "Operation Not Supported" without
                    ' sending anything on the connected socket.
                    Case Else

                        objResMain.eErrorCode = eTCPErrorCodes.eSpecificError
                        objResMain.Data = cUsrTxt.Txt("Operation Not Supported")

                End Select

            Else

                objResMain.eErrorCode = eTCPErrorCodes.eSpecificError
                objResMain.Data = cUsrTxt.Txt("Cannot Connect To EasyVTerminal")

            End If

            ' Runs after every attempt that got a socket, whether the connect, send or reply
            ' succeeded or not.
            cChipAndPin.CloseSocket(m_objWorldPayTrans)

        End If

        Return objResMain

    End Function

#End Region

#Region "Commidea"

    ''' <summary>
    ''' Opens the link chosen by bSerial, then runs eOperation through DoRequest. A TCP socket is
    ''' local to this call and closed at the end. The serial port lives in m_objPort and is left
    ''' open for the caller.
    ''' </summary>
    Private Function CommideaRequest(ByVal eOperation As eOciusOperation, ByVal bSerial As Boolean, ByVal bWaitForLoginResponse As Boolean) As TCP_REPLY_STRUCT

        Dim objSock As Socket
        objSock = Nothing
        Dim bOK As Boolean


        Dim objRes As TCP_REPLY_STRUCT
        objRes = Nothing
        objRes.Data = String.Empty

        If Not bSerial Then

            Try

                objSock = New Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

            Catch ex As Exception

                objRes.eErrorCode = eTCPErrorCodes.eException
                objRes.Data = "Cannot Open Socket: " & ex.Message

            End Try


            ' A TCP socket that could not be created ends the call at once with the exception
            ' text.
            If objSock Is Nothing Then

                Return objRes

            End If

        Else

            Try

                ' The serial port object is created once and reused on later calls.
                If m_objPort Is Nothing Then

                    m_objPort = New SerialPort

                End If

            Catch ex As Exception

                objRes.eErrorCode = eTCPErrorCodes.eException
                objRes.Data = "Cannot Create Port: " & ex.Message

            End Try

        End If

        If Not bSerial Then
            cLog.Log(m_szAppPath, m_eLogID, "In CommideaRequest IP = " & m_objDevice.IP)
            bOK = cChipAndPin.ConnectSocket(objSock, OCIUS_TRANS_PORT, m_objDevice.IP)
            If Not bOK Then
                objRes.eErrorCode = eTCPErrorCodes.eException
                ' The message puts the IP and the device's own connect error on separate lines
                ' using CR LF.
                objRes.Data = cUsrTxt.Txt("Failed To Connect To Ocius") & Chr(13) & Chr(10) & cUsrTxt.Txt("On IP: ") & m_objDevice.IP & Chr(13) & Chr(10) & m_objDevice.DeviceConnectError
            End If
            cLog.Log(m_szAppPath, m_eLogID, "In CommideaRequest ConnectSocket = " & bOK & " ErrorCode = " & objRes.eErrorCode)
        Else
            ' Connect failures on either link report eException, the same code as a
            ' socket-creation failure.
            bOK = cChipAndPin.ConnectPort(m_objPort, m_objDevice.m_iComPort, m_objDevice.m_iBaudRate)
            If Not bOK Then
                objRes.eErrorCode = eTCPErrorCodes.eException
                objRes.Data = cUsrTxt.Txt("Failed To Connect To Ocius") & Chr(13) & Chr(10) & cUsrTxt.Txt("On COM: ") & m_objDevice.m_iComPort
            End If
        End If

        If bOK Then

            ' Waits 300 ms between connecting and the first send.
            Thread.Sleep(300)


            ' Runs only when the link opened, so a connect failure returns the error set above.
            DoRequest(eOperation, objRes, bSerial, objSock, bWaitForLoginResponse)

        End If

        ' Only the TCP path has cleanup here. The serial port is not closed by this method.
        If Not objSock Is Nothing Then

            cChipAndPin.Available(objSock)
            cChipAndPin.CloseSocket(objSock)

        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Sends szData and waits for the final reply. The result is written into the caller's objRes
    ''' by reference, and failures are reported there instead of being returned.
    ''' </summary>
    Private Sub DoRequest2(ByVal bSerial As Boolean, ByVal szData As String, ByRef objSock As Socket, ByRef objRes As TCP_REPLY_STRUCT)

        Dim iWaitLimit As Integer
        Dim objTCPRes As cTCP.cTCPWaitResult

        cLog.Log(m_szAppPath, m_eLogID, "In DoRequest2 Data = " & szData)

        ' Unattended use waits 10 for each reply read, attended use waits 120. The same limit
        ' applies to each pass of the read loop below, not to the exchange as a whole.
        If UnattendedMode = True Then

            iWaitLimit = 10
        Else
            iWaitLimit = 120
        End If

        If Not bSerial Then
            Thread.Sleep(100)

            ' Ocius and WallMountMax pass 0 as the last argument and every other EFT type passes
            ' 6. The first two branches are identical.
            Select Case m_eEFTType
                Case cEFTDevices.eEFTSystem.eOcius
                    objTCPRes = SendTCPDataWaitForCRLF(szData, objSock, m_eLogID, 0)

                Case cEFTDevices.eEFTSystem.eWallMountMax
                    objTCPRes = SendTCPDataWaitForCRLF(szData, objSock, m_eLogID, 0)
                Case Else
                    objTCPRes = SendTCPDataWaitForCRLF(szData, objSock, m_eLogID, 6)
            End Select


            ' When the send fails, the reply is not read and the send error text becomes the
            ' result Data.
            If Not objTCPRes.m_bError Then

                SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Waiting For Terminal"))

                Thread.Sleep(100)

                ' A reply with ErrorNumberCode 100 is shown as status text and is not treated as
                ' the answer. Reading repeats until any other code arrives, so a terminal that
                ' keeps sending 100 keeps this loop running.
                Do
                    objRes = cChipAndPin.GetReplyCRLF(objSock, m_eMainMode, iWaitLimit)

                    If objRes.ErrorNumberCode = 100 Then

                        SafeUpdateLabel(cUsrTxt.Txt("Status"), objRes.ErrorText)

                    End If

                Loop Until objRes.ErrorNumberCode <> 100

            Else

                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                objRes.Data = objTCPRes.m_szError

            End If


        Else

            ' Serial messages are written with a line-feed terminator and read by GetReply with
            ' the same wait limit.
            If WriteData(szData, ControlChars.Lf) Then

                SafeUpdateLabel(cUsrTxt.Txt("Status"), cUsrTxt.Txt("Waiting For Terminal"))

                objRes = cChipAndPin.GetReply(m_objPort, iWaitLimit)

            Else

                objRes.eErrorCode = eTCPErrorCodes.eSpecificError
                objRes.Data = cUsrTxt.Txt("Failed To Send Data To Ocius")

            End If


        End If

        ' Sleep(0) gives up the rest of the thread's time slice before logging the outcome.
        Thread.Sleep(0)

        cLog.Log(m_szAppPath, m_eLogID, "Out DoRequest2 Error = " & objRes.eErrorCode)

    End Sub


#End Region

#End Region

#Region "Properties"


#End Region

End Class
