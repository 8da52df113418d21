' Drives a card payment terminal over a serial port or a TCP connection: OpenPort opens the link
' chosen by the device record, SendTransaction asks the terminal to start a payment, and
' GetTransactionResult waits for the outcome. On serial, each exchange is framed by ENQ, ACK and
' EOT control bytes around an STX…ETX data block followed by a 7-bit XOR checksum. On TCP, each
' packet is a 4-byte big-endian length, a message-type byte and a payload. SendTransaction stores
' the amount, till, currency and media details in fields that SendSerialMessage and CoreProcessing
' read later, so the call order is OpenPort, then SendTransaction, then GetTransactionResult.
' Changing progress text from TCP polling is raised through OnMessage, and CancelPressed stops the
' waiting loops.
Imports System.IO.Ports
Imports EposDatabase
Imports System.Text

Public Class cBelriLor
#Region "Declarations"
    Private Structure ThreadStatus
        Dim SerialThreadStatus As Short
        Dim PrinterStatus As Short
        Dim CommLoop As Short
    End Structure

    Private Structure TicketStreamInfo
        Dim size As Short
        Dim data As Char()
    End Structure


    Public Enum eLoyTekMode As Integer
        eSerial = 0
        eTCPIP = 1
    End Enum


    ''' <summary>
    ''' Each value is written as the single type byte at offset 4 of a TCP packet by
    ''' PrepareOutputPacket and read back from the same offset by CoreProcessing. A byte with no
    ''' matching case in CoreProcessing's Select leaves the reply text as it was passed in.
    ''' </summary>
    Private Enum eNumMessageType As Integer
        eUnknown = 0
        eMESSAGE_HELLO = &H1
        eMESSAGE_START_TRANS = &H2
        eMESSAGE_POLL_TRANS_RESULT = &H3
        MESSAGE_QUERY_COMM_THREAD = &H4
        eMESSAGE_STOP_COMM_THREAD = &H5
        eMESSAGE_START_COMM_THREAD = &H6
        eMESSAGE_GET_LAST_TICKET = &H8
        eMESSAGE_SEND_CONFIGURATION = &H9
        eMESSAGE_GET_SCREEN_LAYOUT = &HA
        eMESSAGE_GET_ALLOWED_TRANS_TAB = &HB
    End Enum


    ''' <summary>
    ''' On serial the member's value is sent as one hex digit by SendSerialMessage, e.g. eReadISO2 =
    ''' 10 becomes "A". On TCP only eRefund gets its own code and every other member is sent as a
    ''' sale.
    ''' </summary>
    Public Enum eNumTransType
        eSale = 0
        eRefund = 1
        eCancel = 2
        eDuplicate = 3
        eRFU4 = 4
        eRFU5 = 5
        eRFU6 = 6
        eRFU7 = 7
        eRFU8 = 8
        eRFU9 = 9
        eReadISO2 = 10
    End Enum
#End Region

#Region "Structures"
    ''' <summary>
    ''' m_bError False means the link can be used; m_szError may hold an exception message or a
    ''' fixed text when it cannot.
    ''' </summary>
    Public Class cOpenPortResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class


    ''' <summary>
    ''' m_iStatus is filled only on the TCP path, from the status CoreProcessing parses out of the
    ''' reply text.
    ''' </summary>
    Public Class cSendTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_iStatus As Integer
    End Class


    ''' <summary>
    ''' Fixed-layout view of a TCP poll reply. Decode reads each field at a set byte offset and
    ''' width, so the offsets must stay in step with the terminal's record layout.
    ''' </summary>
    Public Class Interapp_Descriptor
        Public Status As String = String.Empty
        Public MagicConstant As String = String.Empty
        Public CommandType As Short
        Public TillNo As String = String.Empty
        Public Transaction_Amount As Integer
        Public Transaction_Operational_Code As Short
        Public IND As String = String.Empty
        Public EMETTEUR As String = String.Empty
        Public Transaction_currency_code_5F2A_4i As String = String.Empty
        Public Priv As String = String.Empty
        Public Delai As Byte
        Public bAuto As Byte
        'Post transaction:
        Public STAT As String = String.Empty
        Public REP As String = String.Empty
        Public SoftReboot As Byte
        Public TerminalIdentifier As String = String.Empty
        Public DateTime As String = String.Empty
        Public CardBrandID As String = String.Empty
        Public MerchantReference As String = String.Empty
        Public ServiceIdentifier As String = String.Empty
        Public AuthorizationCode As String = String.Empty
        Public Transaction_Identifier As String = String.Empty
        Public AcquirerID As String = String.Empty
        Public PointOfServiceEntryMode As String = String.Empty
        Public TransactionTreatmentRes As String = String.Empty
        Public ApplicationIdentifier As String = String.Empty
        Public HostIncidentCode As String = String.Empty
        Public PAN_Last4Digits As String = String.Empty
        Public PAN_Masked As String = String.Empty
        Public Phase As Byte
        Public DoNotLog As Byte
        Public Period_Number As String = String.Empty
        Public Card_brand_label_name As String = String.Empty
        Public Activator_of_transaction As Byte
        Public Filler As String = String.Empty
        ''' <summary>
        ''' arrBytes is the reply body without its 4-byte length prefix. Integer fields use
        ''' BitConverter and so the machine's native byte order, not the big-endian order of the
        ''' prefix. A buffer shorter than 336 bytes makes the single-byte reads throw
        ''' IndexOutOfRangeException. String reads that run past the end come back empty instead of
        ''' throwing.
        ''' </summary>
        Public Sub Decode(ByVal arrBytes() As Byte)
            ' Byte 0 is the message type and bytes 1–2 are read as Status, so the descriptor
            ' proper starts at 3. For example, CommandType's relative offset 7 reads bytes 10–11.
            Dim iPosMod As Integer = 3
            STAT = String.Empty
            Status = ConvertByteArrayToString(arrBytes, 1, 2)
            MagicConstant = ConvertByteArrayToString(arrBytes, 0 + iPosMod, 5)
            CommandType = BitConverter.ToInt16(arrBytes, 7 + iPosMod)
            TillNo = ConvertByteArrayToString(arrBytes, 9 + iPosMod, 3)
            ' Amount in minor units. GetTransactionResult divides it by 100, so 1250 becomes
            ' 12.50. A value above Integer.MaxValue throws OverflowException on assignment.
            Transaction_Amount = BitConverter.ToUInt32(arrBytes, 12 + iPosMod)
            Transaction_Operational_Code = BitConverter.ToUInt16(arrBytes, 16 + iPosMod)
            IND = ConvertByteArrayToString(arrBytes, 18 + iPosMod, 2)
            EMETTEUR = ConvertByteArrayToString(arrBytes, 20 + iPosMod, 2)
            Transaction_currency_code_5F2A_4i = ConvertByteArrayToString(arrBytes, 22 + iPosMod, 2)
            Priv = ConvertByteArrayToString(arrBytes, 24 + iPosMod, 11)
            Delai = arrBytes(35 + iPosMod)
            bAuto = arrBytes(36 + iPosMod)
            'Post transaction:
            STAT = ConvertByteArrayToString(arrBytes, 37 + iPosMod, 2)
            REP = ConvertByteArrayToString(arrBytes, 39 + iPosMod, 56)
            SoftReboot = arrBytes(95 + iPosMod)
            TerminalIdentifier = ConvertByteArrayToString(arrBytes, 96 + iPosMod, 9)
            DateTime = ConvertByteArrayToString(arrBytes, 105 + iPosMod, 7)
            CardBrandID = ConvertByteArrayToString(arrBytes, 112 + iPosMod, 2)
            MerchantReference = ConvertByteArrayToString(arrBytes, 114 + iPosMod, 101)
            ServiceIdentifier = ConvertByteArrayToString(arrBytes, 215 + iPosMod, 2)
            AuthorizationCode = ConvertByteArrayToString(arrBytes, 217 + iPosMod, 7)
            Transaction_Identifier = ConvertByteArrayToString(arrBytes, 224 + iPosMod, 4)
            AcquirerID = ConvertByteArrayToString(arrBytes, 228 + iPosMod, 4)
            PointOfServiceEntryMode = ConvertByteArrayToString(arrBytes, 232 + iPosMod, 1)
            TransactionTreatmentRes = ConvertByteArrayToString(arrBytes, 233 + iPosMod, 2)
            ApplicationIdentifier = ConvertByteArrayToString(arrBytes, 235 + iPosMod, 16)
            HostIncidentCode = ConvertByteArrayToString(arrBytes, 251 + iPosMod, 2)
            PAN_Last4Digits = ConvertByteArrayToString(arrBytes, 253 + iPosMod, 5)
            PAN_Masked = ConvertByteArrayToString(arrBytes, 258 + iPosMod, 53)
            Phase = arrBytes(310 + iPosMod)
            DoNotLog = arrBytes(311 + iPosMod)
            Period_Number = ConvertByteArrayToString(arrBytes, 312 + iPosMod, 2)
            Card_brand_label_name = ConvertByteArrayToString(arrBytes, 314 + iPosMod, 17)
            Activator_of_transaction = arrBytes(332 + iPosMod)
            Filler = ConvertByteArrayToString(arrBytes, 333 + iPosMod, 24)
            ' Yields the rest of the time slice to other ready threads; the decoded values are not
            ' affected.
            System.Threading.Thread.Sleep(0)
        End Sub

        ''' <summary>
        ''' Decodes iLen bytes from iStart with code page 858, or with the system default encoding
        ''' when that code page cannot be loaded. A range past the end of b gives an empty string
        ''' instead of an exception. NUL bytes are removed, so a zero-padded field such as
        ''' 'A','B',0,0 comes back as "AB". The Short parameters limit positions to 32767.
        ''' </summary>
        Private Function ConvertByteArrayToString(ByVal b() As Byte, ByVal iStart As Short, ByVal iLen As Short) As String
            Dim szData As String = String.Empty
            If b IsNot Nothing Then
                Dim e As System.Text.Encoding
                Try
                    e = System.Text.Encoding.GetEncoding(858)
                Catch ex As Exception
                    e = Nothing
                End Try
                If e Is Nothing Then e = System.Text.Encoding.Default
                Try
                    szData = e.GetString(b, iStart, iLen)
                Catch ex As Exception
                    szData = String.Empty
                End Try
                szData = szData.Replace("" & Chr(0), "")
            End If
            Return szData
        End Function


    End Class

    ''' <summary>
    ''' m_iTransactionStatus stays -1 until a status digit is parsed; 0 is approved and any other
    ''' value is reported as declined. m_iStatus is the terminal's progress status from TCP poll
    ''' text, separate from the outcome.
    ''' </summary>
    Public Class cGetTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_iTransactionStatus As Integer
        Public m_dAuthorizedTransactionAmount As Double
        Public m_szResponseData As String = String.Empty
        Public m_szPrivateData As String = String.Empty
        Public m_szCurrencyCodeReturned As String = String.Empty
        Public m_bTimeOut As Boolean
        Public m_szAuthCode As String = String.Empty
        Public m_szCardNo As String = String.Empty
        Public m_iStatus As Integer
    End Class


    ''' <summary>
    ''' Collects bytes read one at a time. m_arrData holds the raw bytes and m_szData the same bytes
    ''' as characters, and AddData grows both together. m_eErrorCode defaults to eDataOK (0), so a
    ''' reader that never sets it reports success.
    ''' </summary>
    Public Class cDataReply
        Public m_eErrorCode As eDataStatus
        Public m_szData As String = String.Empty
        Public m_arrData() As Byte
        Public Enum eDataStatus
            eDataOK = 0
            eTimeOut
            ePortNotOpen
            eUnknownError
        End Enum
        Public ReadOnly Property TotalBytes() As Integer
            Get
                If m_arrData Is Nothing Then
                    Return 0
                Else
                    Return m_arrData.Length
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns -1 for a position past the end, so callers can tell "no byte" from byte 0.
        ''' m_arrData must not be Nothing, because its Length is read without a check.
        ''' </summary>
        Public Function GetByte(ByVal iBytePos As Integer) As Integer
            Dim iByte As Integer = -1
            If m_arrData.Length > iBytePos Then
                iByte = m_arrData(iBytePos)
            End If
            Return iByte
        End Function


        ''' <summary>
        ''' ReDim Preserve copies the array on every call to make room for one byte. Chr maps bytes
        ''' above 127 through the current ANSI code page, so m_szData can differ from a code page
        ''' 858 decoding of the same bytes.
        ''' </summary>
        Public Sub AddData(ByVal nByte As Byte)
            Dim iSize As Integer
            If m_arrData Is Nothing Then
                iSize = 0
                ReDim m_arrData(iSize)
            Else
                iSize = m_arrData.Length
                ReDim Preserve m_arrData(iSize)
            End If
            m_arrData(iSize) = nByte
            m_szData = m_szData & Chr(nByte)
        End Sub


        ''' <summary>
        ''' Set by the readers when their stop condition is met; callers test it rather than
        ''' m_eErrorCode to decide whether a reply is complete.
        ''' </summary>
        Private m_bGotEndChar As Boolean = False
        Public Property GotEndChar() As Boolean
            Get
                Return m_bGotEndChar
            End Get
            Set(ByVal value As Boolean)
                m_bGotEndChar = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Payload for OnMessage: Status is the terminal progress status parsed by CoreProcessing and
    ''' Message is the display text.
    ''' </summary>
    Public Class BelriLorEventArgs
        Inherits EventArgs
        Private m_szMessage As String = String.Empty
        Private m_iStatus As Integer
        Public ReadOnly Property Message() As String
            Get
                Return m_szMessage
            End Get
        End Property
        Public ReadOnly Property Status() As Integer
            Get
                Return m_iStatus
            End Get
        End Property
        Sub New(ByVal iStatus As Integer, ByVal szMessage As String)
            m_szMessage = szMessage
            m_iStatus = iStatus
        End Sub
    End Class
#End Region

#Region "Variables"
    ''' <summary>
    ''' Last poll text seen by GetTransactionResult; OnMessage fires only when new text differs from
    ''' it. It is kept across calls on the same instance.
    ''' </summary>
    Private m_szLastMessage As String = String.Empty
    ''' <summary>
    ''' Starts at -99 so the first status from a poll counts as a change. It is not reset between
    ''' transactions, so the same status in a later transaction does not count as a change.
    ''' </summary>
    Private m_iLastStat As Integer = -99
    Public Event OnMessage(ByVal sender As Object, ByVal e As BelriLorEventArgs)
    Private m_objSerialPort As cSerialPortEx = Nothing
    Private m_objSocket As cTCP = Nothing
    ''' <summary>
    ''' Stored by OpenPort whenever it is given a record. Portopen, SendData and the readers
    ''' dereference it, so calling them first throws NullReferenceException.
    ''' </summary>
    Private m_objExternalDeviceRec As cExternalDevicesRec = Nothing
    Private m_iTillNo As Integer
    ''' <summary>
    ''' Amount in minor units, set by SendTransaction, e.g. 12.34 is stored as 1234. The TCP path
    ''' negates it in place for refunds.
    ''' </summary>
    Private m_iVal As Integer
    ''' <summary>
    ''' Major-unit amount, kept for FormatVal when CoreProcessing builds the present-card prompt.
    ''' </summary>
    Private m_dValue As Double = 0
    Private m_szCurrencySymbol As String = String.Empty
    Private m_eTransType As eNumTransType
    Private m_iCurrencyCode As Integer
    ''' <summary>
    ''' Checked by WaitForControlChar's loop and by GetTransactionResult's loops.
    ''' </summary>
    Private m_bCancelPressed As Boolean = False
    ''' <summary>
    ''' Sent as the last 64-character field of the TCP start packet.
    ''' </summary>
    Private m_lMediaSeqNo As Long = 0
    ''' <summary>
    ''' Used as the TCP connect timeout and as the wait for each serial control character.
    ''' </summary>
    Const RECIEVE_TIMEOUT_SECONDS As Integer = 5
    Const MAX_MESSAGE_SIZE As Integer = 4096
    ''' <summary>
    ''' FormatVal reads this media record's currency symbol when it is flagged as another currency.
    ''' </summary>
    Private m_objMedia As cMediaRec
#End Region


#Region "Private Methods"

    ''' <summary>
    ''' ASCII control codes that frame the serial protocol: ENQ asks to send, ACK and NAK accept or
    ''' reject, STX and ETX bracket the data, and EOT ends the exchange.
    ''' </summary>
    Private Const SOH = &H1
    Private Const STX = &H2
    Private Const ETX = &H3
    Private Const EOT = &H4
    Private Const ENQ = &H5
    Private Const ACK = &H6
    Private Const CR = &HD
    Private Const DC1 = &H11
    Private Const NAK = &H15

    ''' <summary>
    ''' Copies a substring, not bytes. Mid is 1-based, so iStart 4 with iLen 8 takes characters
    ''' 4–11. A start past the end gives an empty string and a short source gives only what is
    ''' there. Mid throws if iStart is below 1.
    ''' </summary>
    Private Sub memcpy(ByRef szToString As String, ByVal szData As String, ByVal iStart As Integer, ByVal iLen As Integer)
        szToString = Mid(szData, iStart, iLen)
    End Sub

#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Opens the link named by the record's comms mode and keeps the record for later calls. Serial
    ''' settings are applied one at a time and a rejected setting is skipped, so only Open and
    ''' IsOpen decide the result. TCP falls back to the loopback address and port 20268 when none is
    ''' set, and makes two connection attempts. On success, bytes already waiting on the serial port
    ''' are drained.
    ''' </summary>
    Public Function OpenPort(ByVal objExternalDeviceRec As cExternalDevicesRec, ByVal iTimeOuts As Integer, ByVal szAppPath As String) As cOpenPortResult
        Dim objOpenPortResult As New cOpenPortResult
        If objExternalDeviceRec IsNot Nothing Then
            m_objExternalDeviceRec = objExternalDeviceRec
            Select Case objExternalDeviceRec.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eSerial

                    ' ClosePort sets m_objSerialPort to Nothing, so the check below always creates
                    ' a new cSerialPortEx with the settings that follow.
                    ClosePort()
                    If m_objSerialPort Is Nothing Then
                        m_objSerialPort = New cSerialPortEx("cBelriLor.OpenPort", szAppPath)
                    End If
                    Dim ex As Exception

                    ' Each property is set in its own Try, so one rejected value leaves that
                    ' property unchanged and the remaining settings are still applied.
                    Try
                        m_objSerialPort.BaudRate = objExternalDeviceRec.m_iBaudRate
                    Catch ex
                    End Try

                    Try
                        ' The port name is built from the number, e.g. 3 gives "COM3".
                        m_objSerialPort.PortName = "COM" & objExternalDeviceRec.m_iComPort
                    Catch ex
                    End Try

                    Try
                        ' The read methods below treat a timed-out Read as an exception and stop,
                        ' so these values bound every single-byte read on serial.
                        m_objSerialPort.WriteTimeout = iTimeOuts
                    Catch ex
                    End Try

                    Try
                        m_objSerialPort.ReadTimeout = iTimeOuts
                    Catch ex
                    End Try
                    Try
                        m_objSerialPort.Parity = objExternalDeviceRec.m_eParity
                    Catch ex
                    End Try
                    Try
                        m_objSerialPort.DataBits = objExternalDeviceRec.m_iDataBits
                    Catch ex
                    End Try
                    Try
                        m_objSerialPort.StopBits = objExternalDeviceRec.m_eStopBits
                    Catch ex
                    End Try
                    Try
                        m_objSerialPort.DtrEnable = objExternalDeviceRec.m_bDTREnable
                    Catch ex
                    End Try
                    Try
                        m_objSerialPort.RtsEnable = objExternalDeviceRec.m_bRTSEnable
                    Catch ex
                    End Try

                    Try
                        m_objSerialPort.Open()
                    Catch ex
                        objOpenPortResult.m_bError = True
                        objOpenPortResult.m_szError = ex.Message
                    End Try

                    ' IsOpen overrides the flag set by a failed Open, while any exception text
                    ' from Open stays in m_szError. If IsOpen itself throws, the result is
                    ' reported as no error.
                    Try
                        objOpenPortResult.m_bError = Not m_objSerialPort.IsOpen
                    Catch ex
                        objOpenPortResult.m_bError = False
                    End Try
                Case cExternalDevicesRec.eCommsMode.eTCPIP
                    ' An existing socket is disconnected and reused; otherwise a new cTCP is
                    ' created.
                    If m_objSocket IsNot Nothing Then
                        m_objSocket.Disconnect()
                    Else
                        m_objSocket = New cTCP(False, szAppPath)
                    End If

                    Dim szAddress As String = m_objExternalDeviceRec.IPAddress
                    If szAddress.Length = 0 Then
                        szAddress = "127.0.0.1"
                    End If

                    Dim iPort As Integer = m_objExternalDeviceRec.m_iIPPort
                    If iPort < 1 Then
                        iPort = 20268
                    End If

                    ' After the first failed connect, the Windows service named below is started
                    ' and the loop connects once more. The error text from the last attempt is
                    ' what is returned.
                    For i As Integer = 1 To 2
                        'First Time Try Starting the WinHost Service
                        If m_objSocket.Connect(iPort, szAddress, RECIEVE_TIMEOUT_SECONDS) Then
                            objOpenPortResult.m_bError = False
                            objOpenPortResult.m_szError = String.Empty
                        Else
                            objOpenPortResult.m_bError = True
                            objOpenPortResult.m_szError = "Failed To Connect To WinHost On " & szAddress & ":" & iPort
                            If i = 1 Then
                                Dim objWindowsService As New cWindowsService("WinHostService", String.Empty, String.Empty, String.Empty)
                                objWindowsService.StartService(True)
                                'Loop one more time, and try and connect again
                            End If
                        End If
                        If objOpenPortResult.m_bError = False Then Exit For
                    Next

                Case Else
                    objOpenPortResult.m_bError = True
                    objOpenPortResult.m_szError = "Invalid Comms Type"
            End Select

            ' Only a successful open discards stale bytes. BytesToRead counts only bytes waiting
            ' on the serial port.
            If objOpenPortResult.m_bError = False Then
                If BytesToRead > 0 Then
                    Flush()
                End If
            End If

        Else
            objOpenPortResult.m_bError = True
            objOpenPortResult.m_szError = "No External Device Rec"
        End If
        Return objOpenPortResult
    End Function

    ''' <summary>
    ''' Reads the first four bytes as a big-endian length by reversing them for BitConverter, which
    ''' gives the right value on little-endian machines. For example, 00 00 01 2C gives 300. A
    ''' Nothing buffer gives 0 and fewer than four bytes throws. A first byte of 0x80 or more yields
    ''' a negative Integer.
    ''' </summary>
    Private Function BigEndianTounsignedint(ByVal buffer() As Byte) As Integer
        Dim i As Integer = 0
        If buffer IsNot Nothing Then
            Dim tempbuf(3) As Byte
            Dim j As Byte = 0

            While (j <= 3)
                tempbuf(j) = buffer(3 - j)
                j += 1
            End While

            i = System.BitConverter.ToInt32(tempbuf, 0)
        End If
        Return i

    End Function

    ''' <summary>
    ''' Builds text such as "$12.50" from the symbol and the value formatted to two decimals. For a
    ''' negative value with a non-empty symbol, the sign goes before the symbol: -12.5 with "$"
    ''' gives "-$12.50" rather than "$-12.50". In that branch the media record's symbol is used when
    ''' the record is flagged as another currency.
    ''' </summary>
    Private Function FormatVal(ByVal dValue As Double, ByVal szCurrencySymbol As String) As String
        Dim szAmount As String = szCurrencySymbol & Format(dValue, "#0.00")
        'The szCurrency passed in may not be the correct one.
        If m_objMedia IsNot Nothing Then
            If m_objMedia.OtherCurrency Then
                If m_objMedia.CurrencySymbol.Length > 0 Then
                    szCurrencySymbol = m_objMedia.CurrencySymbol
                End If
            End If
        End If
        If szCurrencySymbol.Length > 0 Then
            If dValue < 0 Then
                dValue = dValue * -1
                szAmount = "-" & szCurrencySymbol & Format(dValue, "#0.00")
            End If
        End If
        Return szAmount
    End Function


    ''' <summary>
    ''' Checks and interprets one TCP reply. message_in is the whole packet including the 4-byte
    ''' length prefix, and length_in is its size. A prefix that does not match length_in − 4 returns
    ''' -1 and leaves param untouched. Otherwise the body after the type byte becomes text in param.
    ''' Non-OK poll replies are reworded and iStatus is set. The return is 0 when the final text
    ''' starts with "OK" and -4 otherwise.
    ''' </summary>
    Private Function CoreProcessing(ByVal message_in() As Byte, ByVal length_in As Integer, ByVal universal_param As Object, ByRef param As String, ByRef iStatus As Integer) As Integer
        Const MESSAGE_HEADER_LENGTH As Integer = 4
        Dim error_code As Integer
        Dim data() As Byte = Nothing
        Dim message_length As Integer = BigEndianTounsignedint(message_in)
        ' For example, a prefix of 300 requires a 304-byte packet.
        If (message_length + MESSAGE_HEADER_LENGTH) <> length_in Then
            error_code = -1
        Else
            ' Byte 4 is the message type. A byte with no enum member still converts, then matches
            ' no Case, so param keeps the value the caller passed.
            Dim message_type As eNumMessageType = message_in(4)

            Dim i As Integer
            ' Copies bytes from 5 onward one ReDim at a time. For a 5-byte packet (type only) data
            ' stays Nothing and decodes to an empty string.
            For i = 5 To message_in.Length - 1
                ReDim Preserve data(i - 5)
                data(i - 5) = message_in(i)
            Next i

            Select Case message_type
                Case eNumMessageType.eMESSAGE_HELLO
                    param = ConvertByteArrayToString(data)
                Case eNumMessageType.eMESSAGE_START_TRANS
                    param = ConvertByteArrayToString(data)
                Case eNumMessageType.eMESSAGE_POLL_TRANS_RESULT
                    ' memcmp returns 0 only when the text starts with "OK".
                    If memcmp(data, "OK") = 0 Then
                        param = "OK"
                        universal_param = ConvertByteArrayToString(data)
                    Else
                        param = ConvertByteArrayToString(data)
                        ' Texts shorter than 12 characters pass through unchanged.
                        If param.Length >= 12 Then
                            If param.ToUpper.StartsWith("STATUS=") Then
                                ' The status is the single character after "STATUS=" at 1-based
                                ' position 8. For example, "STATUS=2 Processing" gives iStatus 2
                                ' and, from position 10, the text "Processing". A non-digit there
                                ' makes CInt throw, which gives -1.
                                Dim szStatus As String = Mid(param, 8, 1)
                                Try
                                    iStatus = CInt(szStatus)
                                Catch ex As Exception
                                    iStatus = -1
                                End Try
                                Select Case iStatus
                                    Case 0 'STATUS_PINPAD_WAITING_CUSTOMER_CARD
                                        param = "Amount " & FormatVal(m_dValue, m_szCurrencySymbol) & " - Present Card"
                                    Case Else
                                        param = Mid(param, 10)
                                End Select
                            ElseIf param.ToUpper = "UNFINISHED OR NEVER STARTED TRANSACTION, PLEASE WAIT" Then
                                param = "Amount " & FormatVal(m_dValue, m_szCurrencySymbol) & " - Present Card"
                                iStatus = 0
                            End If
                        End If
                    End If
            End Select

            ' Texts reworded to the "Amount …" prompt do not start with "OK", so they return -4
            ' and GetTransactionResult keeps polling.
            If param.IndexOf("OK") = 0 Then
                error_code = 0
            Else
                error_code = -4
            End If
        End If
        Return error_code
    End Function


    ''' <summary>
    ''' Decodes the whole array with code page 858, falling back to the system default encoding;
    ''' Nothing gives an empty string. Unlike the descriptor's version, NUL bytes are kept.
    ''' </summary>
    Private Function ConvertByteArrayToString(ByVal b() As Byte) As String

        If b IsNot Nothing Then
            Dim e As Encoding
            Try
                e = Encoding.GetEncoding(858)
            Catch ex As Exception
                e = Nothing
            End Try
            If e Is Nothing Then
                Return Encoding.Default.GetString(b, 0, b.Length)
            Else
                Return e.GetString(b, 0, b.Length)
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Returns the position of szCmp in the decoded text: 0 means the data starts with it, -1 means
    ''' it is absent, and a positive value means it appears later. Callers use "= 0" as a
    ''' starts-with test.
    ''' </summary>
    Private Function memcmp(ByVal arrData() As Byte, ByVal szCmp As String) As Integer
        Return ConvertByteArrayToString(arrData).IndexOf(szCmp) ' memcmp returns 0 if items match
    End Function


    ''' <summary>
    ''' Gives 0 when there is no serial port or when the query throws, so OpenPort and
    ''' GetTransactionResult skip the drain in those cases.
    ''' </summary>
    Private ReadOnly Property BytesToRead() As Integer
        Get
            Dim iBytesToRead As Integer = 0
            If m_objSerialPort IsNot Nothing Then
                Dim e As Exception
                Try
                    iBytesToRead = m_objSerialPort.BytesToRead
                Catch e
                    iBytesToRead = 0
                End Try
            End If
            Return iBytesToRead
        End Get
    End Property

    ''' <summary>
    ''' Reads from the serial port until one character arrives and reports whether it is iChar. Any
    ''' character ends the wait, so a non-matching byte returns with GotEndChar False and that byte
    ''' in m_arrData. With a positive timeout, read exceptions are retried until the deadline. If
    ''' CancelPressed is already True, the loop is skipped and eUnknownError is returned.
    ''' </summary>
    Private Function WaitForControlChar(ByVal iChar As Integer, ByVal iTimeOutSeconds As Integer) As cDataReply
        Dim iReadSize As Integer
        Dim objDataReply As New cDataReply
        Dim dDateTime As DateTime = DateTime.Now.AddSeconds(iTimeOutSeconds)
        objDataReply.m_eErrorCode = cDataReply.eDataStatus.eUnknownError
        System.Threading.Thread.Sleep(50)
        While CancelPressed = False
            If Portopen() = False Then
                objDataReply.m_eErrorCode = cDataReply.eDataStatus.ePortNotOpen
                Return objDataReply
            End If
            Dim arrBuff(0) As Char
            Try
                iReadSize = m_objSerialPort.Read(arrBuff, 0, arrBuff.Length)
            Catch ex As Exception
                ' With a timeout of 0 the first failed Read ends the wait. The port's ReadTimeout
                ' therefore sets how long SendTransaction waits for the ACK to each ENQ.
                If iTimeOutSeconds > 0 Then
                    iReadSize = 0
                Else
                    iReadSize = -1
                    objDataReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
                    Exit While
                End If
            End Try

            If iReadSize > 0 Then

                objDataReply.AddData(CByte(Asc(arrBuff(0))))

                If Asc(arrBuff(0)) = iChar Then
                    objDataReply.m_eErrorCode = cDataReply.eDataStatus.eDataOK
                    objDataReply.GotEndChar = True
                End If
                Exit While
            Else
                ' Reached only when a Read returned nothing without throwing; the deadline is then
                ' checked.
                If DateTime.Now > dDateTime Then
                    objDataReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
                    Return objDataReply
                End If
            End If
        End While
        Return objDataReply
    End Function

    ''' <summary>
    ''' Closes and disposes the serial port, swallowing its errors, and disconnects the socket. Both
    ''' fields end as Nothing, so Portopen reports closed until OpenPort runs again.
    ''' </summary>
    Public Sub ClosePort()
        If m_objSerialPort IsNot Nothing Then
            Dim ex As Exception
            Try
                If m_objSerialPort.IsOpen Then
                    m_objSerialPort.Close()
                End If
            Catch ex
            End Try
            Try
                m_objSerialPort.Dispose()
            Catch ex
            End Try

            m_objSerialPort = Nothing
        End If

        If m_objSocket IsNot Nothing Then
            m_objSocket.Disconnect()
            m_objSocket = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds a TCP packet in arrBuff: bytes 0–3 hold the big-endian length of everything after
    ''' them, byte 4 holds the type, then one byte per character of szData. Returns the total size;
    ''' a 5-character szData gives a 10-byte packet with a prefix of 6. The array is re-dimensioned
    ''' to exactly that size, replacing the caller's buffer. Asc maps each character through the
    ''' current ANSI code page.
    ''' </summary>
    Private Function PrepareOutputPacket(ByRef arrBuff() As Byte, ByVal eMessageType As eNumMessageType, ByVal szData As String) As Integer
        Dim iPos As Integer = 4 '1st 4 bytes are size of data.
        ReDim arrBuff(iPos)
        arrBuff(iPos) = CByte(eMessageType)
        iPos = iPos + 1 'Add 1 For Message Type
        If szData IsNot Nothing Then
            iPos = iPos + szData.Length
            ReDim Preserve arrBuff(iPos - 1)
            Dim i As Integer = 5
            For Each iChar As Char In szData
                arrBuff(i) = Asc(iChar)
                i = i + 1
            Next
        End If
        ' The prefix counts the type byte and the payload but not the four prefix bytes, the same
        ' rule CoreProcessing checks on replies.
        intToBigEndian(arrBuff, iPos - 4)
        Return iPos
    End Function

    ''' <summary>
    ''' Writes number into buffer(0..3) with the most significant byte first, by reversing
    ''' BitConverter's little-endian bytes; 6 gives 00 00 00 06. Arrays are references, so the
    ''' caller's array is changed even though it is passed ByVal.
    ''' </summary>
    Private Sub intToBigEndian(ByVal buffer() As Byte, ByVal number As Integer)
        Dim tempbuf(3) As Byte
        tempbuf = System.BitConverter.GetBytes(number)
        Dim j As Byte = 0

        While (j <= 3)
            buffer(j) = tempbuf(3 - j)
            j += 1
        End While
    End Sub

    ''' <summary>
    ''' Returns True only if the whole array was written on the current link; a serial write
    ''' exception is swallowed and gives False. Every successful send then sleeps 300 ms before the
    ''' caller's next read.
    ''' </summary>
    Private Function SendData(ByVal arrData() As Byte) As Boolean
        Dim bSent As Boolean = False
        If Portopen() Then
            Select Case m_objExternalDeviceRec.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eSerial
                    Try
                        m_objSerialPort.Write(arrData, 0, arrData.Length)
                        bSent = True
                    Catch ex As Exception
                    End Try
                Case cExternalDevicesRec.eCommsMode.eTCPIP
                    bSent = m_objSocket.Write(arrData)
            End Select
        End If
        If bSent Then
            System.Threading.Thread.Sleep(300)
        End If
        Return bSent
    End Function


    ''' <summary>
    ''' Serial mode uses IsOpen (False if that throws), TCP mode uses IsConnected, and any other
    ''' mode gives False.
    ''' </summary>
    Private ReadOnly Property Portopen() As Boolean
        Get
            Dim bOpen As Boolean = False
            Select Case m_objExternalDeviceRec.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eSerial
                    If m_objSerialPort Is Nothing = False Then
                        Dim ex As Exception
                        Try
                            bOpen = m_objSerialPort.IsOpen
                        Catch ex
                            bOpen = False
                        End Try
                    End If
                Case cExternalDevicesRec.eCommsMode.eTCPIP
                    If m_objSocket IsNot Nothing Then
                        bOpen = m_objSocket.IsConnected
                    End If
            End Select
            Return bOpen
        End Get
    End Property

    ''' <summary>
    ''' Reads one byte at a time until iCharsToRead have arrived, then returns them with GotEndChar
    ''' True and m_eErrorCode still eDataOK. A read exception, including a read timeout, returns
    ''' early with eTimeOut and the bytes read so far. A read that returns 0 is retried with no
    ''' pause or deadline.
    ''' </summary>
    Private Function ReadChar(ByVal iCharsToRead As Integer) As cDataReply
        Dim iBytesRead As Integer
        Dim objDataReply As New cDataReply
        Dim iTotalBytes As Integer = 0
        While True
            If Portopen() = False Then
                objDataReply.m_eErrorCode = cDataReply.eDataStatus.ePortNotOpen
                Return objDataReply
            End If

            Dim arrBuff(0) As Char
            Select Case m_objExternalDeviceRec.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eSerial
                    Try
                        iBytesRead = m_objSerialPort.Read(arrBuff, 0, 1)
                    Catch ex As Exception
                        iBytesRead = -1
                        objDataReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
                        Return objDataReply
                    End Try
                Case cExternalDevicesRec.eCommsMode.eTCPIP
                    Try
                        iBytesRead = m_objSocket.Read(arrBuff, 0, 1)
                    Catch ex As Exception
                        iBytesRead = -1
                        objDataReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
                        Return objDataReply
                    End Try
            End Select
            If iBytesRead > 0 Then
                iTotalBytes = iTotalBytes + iBytesRead
                objDataReply.AddData(CByte(Asc(arrBuff(0))))
                If iTotalBytes >= iCharsToRead Then
                    Exit While
                End If
            End If
        End While
        objDataReply.GotEndChar = True
        Return objDataReply
    End Function


    ''' <summary>
    ''' Collects serial bytes up to and including cEndChar; a serial read exception returns eTimeOut
    ''' without GotEndChar. In TCP mode the end character is not tested, so the loop returns only
    ''' when Portopen becomes False or Read throws.
    ''' </summary>
    Private Function GetReply(ByVal cEndChar As Char) As cDataReply
        Dim iBytesRead As Integer
        Dim objDataReply As New cDataReply
        While True
            If Portopen() = False Then
                objDataReply.m_eErrorCode = cDataReply.eDataStatus.ePortNotOpen
                Return objDataReply
            End If

            Dim arrBuff(0) As Char

            Select Case m_objExternalDeviceRec.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eSerial
                    Try
                        iBytesRead = m_objSerialPort.Read(arrBuff, 0, 1)
                    Catch ex As Exception
                        iBytesRead = -1
                        objDataReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
                        Return objDataReply
                    End Try
                Case cExternalDevicesRec.eCommsMode.eTCPIP
                    iBytesRead = m_objSocket.Read(arrBuff, 0, 1)
            End Select
            If iBytesRead > 0 Then
                objDataReply.AddData(CByte(Asc(arrBuff(0))))
                If m_objExternalDeviceRec.m_eCommsMode = cExternalDevicesRec.eCommsMode.eSerial Then
                    Dim szReply As New String(arrBuff)
                    If szReply = cEndChar Then Exit While
                End If

            End If
        End While
        objDataReply.GotEndChar = True
        Return objDataReply
    End Function

    ''' <summary>
    ''' Reads exactly iBytesToExpect bytes and returns with GotEndChar True and eDataOK. The
    ''' deadline moves forward after every byte, so the limit applies to silence between bytes, not
    ''' to the whole reply. For example, with 10 s a reply arriving one byte every 2 s never times
    ''' out. A count of 0 or less is never reached, so the call ends by timeout.
    ''' </summary>
    Private Function GetReplyBytes(ByVal iBytesToExpect As Integer, ByVal iTimeoutSeconds As Integer) As cDataReply
        Dim iBytesRead As Integer
        Dim objDataReply As New cDataReply
        Dim iDateTime As DateTime = DateTime.Now.AddSeconds(iTimeoutSeconds)
        Do
            If Portopen() = False Then
                objDataReply.m_eErrorCode = cDataReply.eDataStatus.ePortNotOpen
                Return objDataReply
            End If

            Dim arrBuff(0) As Char

            Select Case m_objExternalDeviceRec.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eSerial
                    Try
                        iBytesRead = m_objSerialPort.Read(arrBuff, 0, 1)
                    Catch ex As Exception
                        iBytesRead = -1
                        objDataReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
                        Return objDataReply
                    End Try
                Case cExternalDevicesRec.eCommsMode.eTCPIP
                    iBytesRead = m_objSocket.Read(arrBuff, 0, 1)
            End Select
            If iBytesRead > 0 Then
                objDataReply.AddData(CByte(Asc(arrBuff(0))))
                If objDataReply.TotalBytes = iBytesToExpect Then
                    objDataReply.GotEndChar = True
                    Return objDataReply
                End If
                iDateTime = DateTime.Now.AddSeconds(iTimeoutSeconds)
            Else
                ' Yields the time slice and retries when nothing was read.
                System.Threading.Thread.Sleep(0)
            End If
        Loop Until DateTime.Now > iDateTime AndAlso objDataReply.GotEndChar = False
        objDataReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut
        Return objDataReply
    End Function

    ''' <summary>
    ''' XOR of msg_buf(iStart) through msg_buf(size − 1), masked to 7 bits; size is an end index,
    ''' not a count. For example, 0x41, 0x42, 0x03 give 0x41 Xor 0x42 = 0x03, then 0x03 Xor 0x03 =
    ''' 0x00. Both callers cover the same span, from the byte after STX through ETX.
    ''' </summary>
    Private Function CalcCheckSum(ByVal msg_buf() As Byte, ByVal iStart As Integer, ByVal size As Integer) As Byte
        Dim check_sum As Byte
        Dim i As Integer
        For i = iStart To size - 1
            check_sum = check_sum Xor msg_buf(i)
            check_sum = check_sum And &H7F
        Next i
        Return check_sum
    End Function

    ''' <summary>
    ''' Builds and sends the serial frame STX, text, ETX, checksum from the fields SendTransaction
    ''' set. The text is the till number in 2 digits, the amount in 8 characters, "10" for eReadISO2
    ''' or "00" otherwise, the type as one hex digit, the currency code in 3 digits, ten spaces and
    ''' a fixed trailer. For example, till 5, a 12.50 sale and currency 123 give "05" "00001250"
    ''' "00" "0" "123".
    ''' </summary>
    Private Function SendSerialMessage() As Boolean
        Const MAX_BUFF_LEN As Integer = 5120
        Dim message_out(MAX_BUFF_LEN - 1) As Byte
        Dim iNdx As Integer
        Dim szVal As String = String.Empty
        Dim szTerminalCurrencyCode As String = "00"
        Dim szTranType As String
        szTranType = m_eTransType
        ' Hex gives one character for every defined type: 0–9, and "A" for eReadISO2.
        szTranType = Hex(m_eTransType)
        If m_eTransType = eNumTransType.eReadISO2 Then
            szTerminalCurrencyCode = "10"
        End If

        Dim iVal As Integer = m_iVal
        If m_eTransType = eNumTransType.eRefund Then
            iVal = m_iVal * -1
        End If
        ' For a refund the amount is negative and D7 gives "-0001250", which is already 8
        ' characters, so PadLeft adds nothing.
        Dim objReceipt As Char() = _
        (szVal & _
        m_iTillNo.ToString.PadLeft(2, "0") & _
        iVal.ToString("D7").PadLeft(8, "0") & _
        szTerminalCurrencyCode & _
        szTranType & _
        m_iCurrencyCode.ToString.PadLeft(3, "0") & _
        "          " & _
        "A010B010").ToCharArray

        iNdx = 0
        message_out(iNdx) = STX
        iNdx = iNdx + 1
        For Each iChar As Char In objReceipt
            message_out(iNdx) = Asc(iChar)
            iNdx = iNdx + 1
        Next
        message_out(iNdx) = ETX
        iNdx = iNdx + 1

        ' The checksum covers index 1 through the ETX, skipping STX, and is stored right after the
        ' ETX.
        message_out(iNdx) = CalcCheckSum(message_out, 1, iNdx)

        ' Trims the 5120-byte buffer to STX, text, ETX and checksum, so only the frame is sent.
        ReDim Preserve message_out(iNdx)

        Return SendData(message_out)

    End Function

#End Region

    Public Sub New()
    End Sub

#Region "BelriLor Methods"
    ''' <summary>
    ''' SendSerialMessage, the TCP type code and GetTransactionResult's eReadISO2 parsing all read
    ''' this, so set it before SendTransaction.
    ''' </summary>
    Public Property TransType() As eNumTransType
        Get
            Return m_eTransType
        End Get
        Set(ByVal value As eNumTransType)
            m_eTransType = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the transaction details, then asks the terminal to start. On serial it makes up to
    ''' three ENQ tries waiting for ACK, then up to three frame sends waiting for ACK, then sends a
    ''' closing EOT. On TCP it sends one START_TRANS packet, reads the length-prefixed reply and has
    ''' CoreProcessing check it; on failure the terminal's reply text becomes m_szError. The result
    ''' shows only whether the terminal accepted the request.
    ''' </summary>
    Public Function SendTransaction(ByVal dVal As Double, ByVal iCurrencyCode As Integer, ByVal iEcrNo As Integer, ByVal lMediaSeqNo As Long, ByVal objMediaRec As cMediaRec, ByVal szCurrencySymbol As String) As cSendTransactionResult
        Dim objSendTransactionResult As New cSendTransactionResult
        objSendTransactionResult.m_szError = String.Empty
        m_dValue = dVal
        'if the currency is other then sterling, then use the media rec's currency symbol.
        If objMediaRec.OtherCurrency = False Then
            m_szCurrencySymbol = szCurrencySymbol
        Else
            m_szCurrencySymbol = objMediaRec.CurrencySymbol
        End If
        m_iTillNo = iEcrNo
        ' CInt rounds halves to even, so 0.125 becomes 12.5 and then 12.
        m_iVal = CInt(m_dValue * 100)
        m_iCurrencyCode = iCurrencyCode
        m_lMediaSeqNo = lMediaSeqNo
        m_objMedia = objMediaRec
        Select Case m_objExternalDeviceRec.m_eCommsMode
            Case cExternalDevicesRec.eCommsMode.eSerial

                Dim arrbuf(0) As Byte

                Dim objReply As cDataReply = Nothing
                ' Each ENQ try returns after the first character or the first failed read. A byte
                ' other than ACK, or a failed read, counts as a failed try and is answered with
                ' EOT. A failed write leaves objReply unchanged.
                For iTryCount As Integer = 1 To 3
                    arrbuf(0) = ENQ
                    Dim bSend As Boolean = SendData(arrbuf)
                    If bSend Then
                        objReply = WaitForControlChar(ACK, 0)
                        If objReply.GotEndChar Then
                            objSendTransactionResult.m_bError = False
                            objSendTransactionResult.m_szError = String.Empty
                            System.Threading.Thread.Sleep(100)
                            Exit For
                        Else
                            arrbuf(0) = EOT
                            SendData(arrbuf)
                        End If
                    End If
                Next


                ' Nothing here means no ENQ could be written on any of the three tries.
                If objReply Is Nothing Then
                    objSendTransactionResult.m_bError = True
                    objSendTransactionResult.m_szError = "Failed To Send Data"
                Else

                    If objReply.GotEndChar Then
                        ' Up to three frame sends. A missing ACK waits 200 ms and resends, but a
                        ' failed write stops at once.
                        For i As Integer = 1 To 3
                            If SendSerialMessage() = True Then
                                objReply = WaitForControlChar(ACK, RECIEVE_TIMEOUT_SECONDS)
                                If objReply.GotEndChar Then
                                    objSendTransactionResult.m_bError = False
                                    objSendTransactionResult.m_szError = String.Empty
                                    Exit For
                                Else
                                    objSendTransactionResult.m_bError = True
                                    objSendTransactionResult.m_szError = "Failed To Get Response From Data String"
                                    System.Threading.Thread.Sleep(200)
                                End If
                            Else
                                objSendTransactionResult.m_bError = True
                                objSendTransactionResult.m_szError = "Failed To Send Data String"
                                Exit For
                            End If
                        Next
                    Else
                        objSendTransactionResult.m_bError = True
                        objSendTransactionResult.m_szError = "No Response From Terminal"
                    End If
                    ' EOT closes the exchange whether or not the frame was acknowledged.
                    arrbuf(0) = EOT
                    SendData(arrbuf)
                End If

            Case cExternalDevicesRec.eCommsMode.eTCPIP
                Dim arrbuff(1025) As Byte
                Dim szOutput As String = String.Empty 'Will hold the data as we build it up to be sent.
                Dim szData As String = String.Empty

                Dim szTranType As String
                ' Only refunds get their own code and a negated m_iVal; every other type,
                ' including eReadISO2, is sent with the sale code.
                Select Case TransType
                    Case eNumTransType.eRefund
                        szTranType = "1204"
                        m_iVal = m_iVal * -1
                    Case Else
                        szTranType = "1000"
                End Select
                szOutput = szOutput & szTranType
                ' Fields are padded on the right with NULs to fixed widths: type 4, amount 12, an
                ' empty field 64, media sequence number 64. For example, 1250 becomes "1250"
                ' followed by eight NULs. The payload is 144 characters and the packet is 149
                ' bytes. PadRight never truncates, so a longer value lengthens the packet and its
                ' prefix.
                szOutput = szOutput & m_iVal.ToString.PadRight(12, Chr(0))
                szOutput = szOutput & szData.PadRight(64, Chr(0))
                szOutput = szOutput & m_lMediaSeqNo.ToString.PadRight(64, Chr(0))
                PrepareOutputPacket(arrbuff, eNumMessageType.eMESSAGE_START_TRANS, szOutput)

                If SendData(arrbuff) Then
                    ' The reply is read as a 4-byte length, then exactly that many bytes, each
                    ' read with a 10-second gap limit. The two parts are rejoined so that
                    ' CoreProcessing can check the prefix against the whole length.
                    Dim objStartTransReply As cDataReply = GetReplyBytes(4, 10)
                    If objStartTransReply.m_eErrorCode = cDataReply.eDataStatus.eDataOK Then
                        Dim iReplyLen As Integer = BigEndianTounsignedint(objStartTransReply.m_arrData)
                        Dim objPollTransReply As cDataReply = GetReplyBytes(iReplyLen, 10)
                        If objPollTransReply.m_eErrorCode = cDataReply.eDataStatus.eDataOK Then
                            Dim objDataReply1 As New cDataReply
                            For Each by As Byte In objStartTransReply.m_arrData
                                objDataReply1.AddData(by)
                            Next
                            For Each by As Byte In objPollTransReply.m_arrData
                                objDataReply1.AddData(by)
                            Next
                            ' CoreProcessing writes the reply text into m_szError and the parsed
                            ' status into m_iStatus directly.
                            If CoreProcessing(objDataReply1.m_arrData, objDataReply1.m_arrData.Length, Nothing, objSendTransactionResult.m_szError, objSendTransactionResult.m_iStatus) = 0 Then
                                objSendTransactionResult.m_bError = False
                                objSendTransactionResult.m_szError = String.Empty
                            Else
                                objSendTransactionResult.m_bError = True
                            End If
                        Else
                            objSendTransactionResult.m_bError = True
                            ' The enum is appended as its number, so a gap timeout gives "Failed
                            ' To Receive Data 2#1".
                            objSendTransactionResult.m_szError = "Failed To Receive Data 2#" & objPollTransReply.m_eErrorCode
                        End If
                    Else
                        objSendTransactionResult.m_bError = True
                        objSendTransactionResult.m_szError = "Failed To Receive Data 1#" & objStartTransReply.m_eErrorCode
                    End If
                Else
                    objSendTransactionResult.m_bError = True
                    objSendTransactionResult.m_szError = "Failed To Send Data"
                End If
        End Select
        Return objSendTransactionResult
    End Function


    ''' <summary>
    ''' GetTransactionResult clears this on entry, so a cancel has to be set while that call is
    ''' running.
    ''' </summary>
    Public Property CancelPressed() As Boolean
        Get
            Return m_bCancelPressed
        End Get
        Set(ByVal value As Boolean)
            m_bCancelPressed = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and discards one byte at a time until a read returns none. ReadChar comes back empty
    ''' only when a read throws or the link is closed, so the port's read timeout ends this loop.
    ''' Returns the number of bytes discarded.
    ''' </summary>
    Public Function Flush() As Integer
        Dim iTotalBytesFlushed As Integer
        Dim objDataReply As cDataReply
        While True
            objDataReply = ReadChar(1)
            If objDataReply.TotalBytes = 0 Then
                Exit While
            Else
                iTotalBytesFlushed = iTotalBytesFlushed + objDataReply.TotalBytes
            End If
        End While
        Return iTotalBytesFlushed
    End Function


    ''' <summary>
    ''' Waits up to iTimeOutSeconds for the outcome. On serial the terminal starts the exchange:
    ''' wait for ENQ, answer ACK, read STX…ETX and the checksum, answer ACK or NAK, wait for EOT,
    ''' then parse. On TCP, poll packets are sent in a loop: non-OK replies are progress texts,
    ''' raised through OnMessage when they change, and an OK reply is decoded with
    ''' Interapp_Descriptor. Status 0 counts as approved.
    ''' </summary>
    Public Function GetTransactionResult(ByVal iTimeOutSeconds As Integer) As cGetTransactionResult
        Dim objGetTransactionResult As New cGetTransactionResult
        Dim arrbuf(0) As Byte
        Dim objReply As cDataReply = Nothing
        Dim objReply2 As cDataReply = Nothing
        Dim dTimeOut As DateTime = DateTime.Now.AddSeconds(iTimeOutSeconds)
        objGetTransactionResult.m_iTransactionStatus = -1
        CancelPressed = False
        Select Case m_objExternalDeviceRec.m_eCommsMode
            Case cExternalDevicesRec.eCommsMode.eSerial

                ' Each wait returns after one character or after 5 s of failed reads. Timeouts
                ' repeat until the overall deadline. Any received character ends the loop, even
                ' one that is not ENQ, and is then reported as "No Reply". After the deadline
                ' m_bTimeOut stays True, while the text is set again below.
                Do
                    If CancelPressed Then Exit Do
                    objReply = WaitForControlChar(ENQ, RECIEVE_TIMEOUT_SECONDS)
                    If objReply.m_eErrorCode = cDataReply.eDataStatus.eTimeOut Then
                        If DateTime.Now > dTimeOut Then
                            objGetTransactionResult.m_bError = True
                            objGetTransactionResult.m_szError = "TimeOut"
                            objGetTransactionResult.m_bTimeOut = True
                        Else
                            Continue Do
                        End If
                    End If
                    Exit Do
                Loop

                If objReply Is Nothing Then
                    objGetTransactionResult.m_bError = True
                    objGetTransactionResult.m_szError = "No Reply"
                Else
                    If objReply.GotEndChar Then


                        arrbuf(0) = ACK
                        If SendData(arrbuf) Then

                            ' A fresh 10-second window for STX, independent of iTimeOutSeconds;
                            ' each attempt waits up to 5 s.
                            dTimeOut = DateTime.Now.AddSeconds(10)

                            Do
                                objReply = WaitForControlChar(STX, RECIEVE_TIMEOUT_SECONDS)
                            Loop While objReply.GotEndChar = False And DateTime.Now <= dTimeOut

                            If objReply.GotEndChar Then
                                ' STX was consumed above, so objReply2 holds the text and the ETX
                                ' but not the STX, the same span the sender's checksum covers.
                                objReply2 = GetReply(ChrW(ETX))
                                If objReply2.GotEndChar Then
                                    ' The single byte after ETX is the checksum.
                                    objReply = ReadChar(1)
                                    If objReply.GotEndChar Then
                                        Dim cChecksum As Byte = CalcCheckSum(objReply2.m_arrData, 0, objReply2.m_arrData.Length)
                                        Dim iVal As Integer = objReply.GetByte(0)
                                        Dim bChecksumOK As Boolean = True
                                        ' GetByte returns -1 when no checksum byte arrived, and -1
                                        ' never equals a Byte checksum.
                                        If cChecksum <> iVal Then
                                            objGetTransactionResult.m_bError = True
                                            objGetTransactionResult.m_szError = "Invalid CheckSum"
                                            arrbuf(0) = NAK
                                            bChecksumOK = False
                                        Else
                                            arrbuf(0) = ACK
                                        End If
                                        If SendData(arrbuf) Then
                                            ' The EOT wait gives the terminal time to end the
                                            ' exchange; its result does not change the parsing
                                            ' that follows.
                                            objReply = WaitForControlChar(EOT, RECIEVE_TIMEOUT_SECONDS)
                                            If Not bChecksumOK Then
                                                objGetTransactionResult.m_bError = True
                                                objGetTransactionResult.m_szError = "Invalid CheckSum"
                                            ElseIf objReply2.m_szData.Length > 0 Then
                                                Dim szData As String = String.Empty
                                                Dim iCurrencyCodeStartPt As Integer = 0
                                                Dim iData As Long = 0
                                                Dim cTranResult As Byte = 0
                                                ' The third character (index 2) is the outcome
                                                ' digit, so "0" (byte 48) gives status 0. A zero
                                                ' byte or a non-digit maps to 7, which is reported
                                                ' as declined.
                                                cTranResult = objReply2.GetByte(2)
                                                Dim szTran As String
                                                If cTranResult > 0 Then
                                                    Try
                                                        szTran = Chr(cTranResult)
                                                    Catch ex As Exception
                                                        szTran = "7"
                                                    End Try
                                                Else
                                                    szTran = "7"
                                                End If
                                                Try
                                                    objGetTransactionResult.m_iTransactionStatus = CInt(szTran)
                                                Catch ex As Exception
                                                    objGetTransactionResult.m_iTransactionStatus = 7
                                                End Try

                                                Select Case objGetTransactionResult.m_iTransactionStatus
                                                    Case 0
                                                    Case Else
                                                        objGetTransactionResult.m_bError = True
                                                        objGetTransactionResult.m_szError = "Transaction DECLINED Status = " & objGetTransactionResult.m_iTransactionStatus
                                                End Select
                                                ' Characters 4–11 (1-based) hold the 8-digit amount
                                                ' in minor units, so "00001250" gives 12.50.
                                                ' Non-numeric text leaves the amount 0.
                                                memcpy(szData, objReply2.m_szData, 4, 8)
                                                Try
                                                    iData = CLng(szData)
                                                Catch ex As Exception
                                                    iData = 0
                                                End Try
                                                Try
                                                    objGetTransactionResult.m_dAuthorizedTransactionAmount = iData / 100
                                                Catch ex As Exception
                                                End Try
                                                ' For eReadISO2, 55 characters of card data start at
                                                ' position 13 and push the currency and private
                                                ' fields 55 places right. Currency then sits at
                                                ' 68–70 and private data at 71–80 instead of 13–15
                                                ' and 16–25.
                                                If m_eTransType = eNumTransType.eReadISO2 Then

                                                    iCurrencyCodeStartPt = 55
                                                    memcpy(objGetTransactionResult.m_szResponseData, objReply2.m_szData, 13, 55)
                                                End If
                                                memcpy(objGetTransactionResult.m_szCurrencyCodeReturned, objReply2.m_szData, 13 + iCurrencyCodeStartPt, 3)
                                                memcpy(objGetTransactionResult.m_szPrivateData, objReply2.m_szData, 16 + iCurrencyCodeStartPt, 10)

                                            Else
                                                objGetTransactionResult.m_bError = True
                                                objGetTransactionResult.m_szError = "No Data Received"
                                            End If
                                        Else
                                            objGetTransactionResult.m_bError = True
                                            objGetTransactionResult.m_szError = "Failed To Send ACK"
                                        End If
                                    Else
                                        objGetTransactionResult.m_bError = True
                                        objGetTransactionResult.m_szError = "Failed To Get CheckSum"
                                    End If
                                Else
                                    objGetTransactionResult.m_bError = True
                                    objGetTransactionResult.m_szError = "Failed To Get ETX"
                                End If
                            Else
                                objGetTransactionResult.m_bError = True
                                objGetTransactionResult.m_szError = "Failed To Get STX"
                            End If
                        Else
                            objGetTransactionResult.m_bError = True
                            objGetTransactionResult.m_szError = "Failed To Send ACK"
                        End If

                    Else
                        objGetTransactionResult.m_bError = True
                        objGetTransactionResult.m_szError = "No Reply"
                    End If

                End If

            Case cExternalDevicesRec.eCommsMode.eTCPIP
                Dim objStartTransReply As cDataReply
                Dim objPollTransReply As cDataReply
                Dim arrbuff(1025) As Byte
                Dim iReplyLen As Integer
                Dim iStatus As Integer = -1
                ' Each pass sends one poll and reads one reply, with no pause beyond SendData's
                ' 300 ms. The loop ends on cancel, on an OK reply, on any send or receive failure,
                ' or when dTimeOut passes. Status changes can move dTimeOut.
                Do
                    If CancelPressed Then
                        objGetTransactionResult.m_bError = True
                        ' Exit Select leaves the whole TCP case and skips the TimeOut marking
                        ' after the loop; m_szError keeps the last poll text.
                        Exit Select
                    End If
                    PrepareOutputPacket(arrbuff, eNumMessageType.eMESSAGE_POLL_TRANS_RESULT, Nothing)
                    If SendData(arrbuff) Then
                        objStartTransReply = GetReplyBytes(4, 10)
                        If objStartTransReply.m_eErrorCode = cDataReply.eDataStatus.eDataOK Then
                            iReplyLen = BigEndianTounsignedint(objStartTransReply.m_arrData)
                            objPollTransReply = GetReplyBytes(iReplyLen, 10)
                            If objPollTransReply.m_eErrorCode = cDataReply.eDataStatus.eDataOK Then
                                Dim objDataReply As New cDataReply
                                Dim szData As String = String.Empty
                                For Each by As Byte In objStartTransReply.m_arrData
                                    objDataReply.AddData(by)
                                Next
                                For Each by As Byte In objPollTransReply.m_arrData
                                    objDataReply.AddData(by)
                                Next
                                iStatus = CoreProcessing(objDataReply.m_arrData, objDataReply.m_arrData.Length, szData, objGetTransactionResult.m_szError, objGetTransactionResult.m_iStatus)
                                ' OnMessage fires only when the text changed and the reply was not
                                ' OK. m_szLastMessage is updated in both cases.
                                If objGetTransactionResult.m_szError <> m_szLastMessage Then
                                    If iStatus <> 0 Then
                                        'The message has changed, so fire an event
                                        RaiseEvent OnMessage(Me, New BelriLorEventArgs(objGetTransactionResult.m_iStatus, objGetTransactionResult.m_szError))
                                    End If
                                    m_szLastMessage = objGetTransactionResult.m_szError
                                End If
                                ' Status 0 (waiting for the card) restarts the full
                                ' iTimeOutSeconds window, and status 1 sets the deadline to 5 s
                                ' from now; other statuses leave it unchanged. Because the status
                                ' is compared with m_iLastStat, a repeated status does not restart
                                ' the window.
                                If objGetTransactionResult.m_iStatus <> m_iLastStat Then
                                    Select Case objGetTransactionResult.m_iStatus
                                        Case 0
                                            dTimeOut = DateTime.Now.AddSeconds(iTimeOutSeconds)
                                        Case 1
                                            dTimeOut = DateTime.Now.AddSeconds(5)
                                    End Select
                                    m_iLastStat = objGetTransactionResult.m_iStatus
                                End If
                                If iStatus = 0 Then
                                    objGetTransactionResult.m_szError = String.Empty
                                    objGetTransactionResult.m_bError = False
                                    Dim objDescriptor As New Interapp_Descriptor

                                    ' Decode gets the body without the length prefix, so byte 0 is
                                    ' the type byte that its iPosMod of 3 steps over.
                                    objDescriptor.Decode(objPollTransReply.m_arrData)

                                    If objDescriptor.STAT.Length > 0 Then
                                        Try
                                            ' "00" gives 0, approved; non-numeric text gives 7,
                                            ' reported as declined.
                                            objGetTransactionResult.m_iTransactionStatus = CInt(objDescriptor.STAT)
                                        Catch ex As Exception
                                            objGetTransactionResult.m_iTransactionStatus = 7
                                        End Try
                                        Select Case objGetTransactionResult.m_iTransactionStatus
                                            Case 0
                                                objGetTransactionResult.m_szAuthCode = objDescriptor.AuthorizationCode
                                                objGetTransactionResult.m_szCardNo = objDescriptor.PAN_Masked
                                                Dim lAmount As Long = 0
                                                Try
                                                    lAmount = objDescriptor.Transaction_Amount
                                                Catch ex As Exception
                                                    lAmount = 0
                                                End Try
                                                ' A nonzero amount converts to True, so 1250 gives
                                                ' 12.50. Zero leaves m_dAuthorizedTransactionAmount
                                                ' at 0.
                                                If lAmount Then
                                                    Try
                                                        objGetTransactionResult.m_dAuthorizedTransactionAmount = lAmount / 100
                                                    Catch ex As Exception
                                                    End Try
                                                End If

                                            Case Else
                                                objGetTransactionResult.m_bError = True
                                                objGetTransactionResult.m_szError = "Transaction DECLINED Status = " & objGetTransactionResult.m_iTransactionStatus
                                        End Select
                                    Else
                                        objGetTransactionResult.m_bError = True
                                        objGetTransactionResult.m_szError = "Failed To Get Transaction Status"
                                    End If
                                    ' Leaving the Select after an OK reply skips the TimeOut
                                    ' marking below.
                                    Exit Select
                                End If
                            Else
                                objGetTransactionResult.m_bError = True
                                objGetTransactionResult.m_szError = "Failed To Receive Data"
                                Exit Select
                            End If
                        Else
                            objGetTransactionResult.m_bError = True
                            objGetTransactionResult.m_szError = "Failed To Receive Data"
                            Exit Select
                        End If
                    Else
                        objGetTransactionResult.m_bError = True
                        objGetTransactionResult.m_szError = "Failed To Send Data"
                        Exit Select
                    End If
                Loop While DateTime.Now <= dTimeOut
                ' Reached only when the loop ran out of time.
                objGetTransactionResult.m_bError = True
                objGetTransactionResult.m_szError = "TimeOut"
                objGetTransactionResult.m_bTimeOut = True
        End Select

        ' After a success, leftover serial bytes are drained. BytesToRead looks only at the serial
        ' port, so in TCP mode it gives 0 unless a serial port object still exists.
        If objGetTransactionResult.m_bError = False Then
            If BytesToRead > 0 Then
                Flush()
            End If
        End If
        Return objGetTransactionResult
    End Function

#End Region

End Class
