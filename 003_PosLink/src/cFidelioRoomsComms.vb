' Exchanges messages with a hotel interface server over TCP for a point-of-sale link: starting and
' stopping the link, looking up a room's guests, and posting a room charge. Init must run first,
' because it stores the address, port, site ID, timeout and log path that every call reads. Each
' public call opens its own socket through cTCPTimeoutConnect and builds a command with
' cFidelioCommand. SendCommand then sends it, and WaitForReply reads until an ETX arrives and cuts
' out the text between STX and ETX. The call decodes that block into a result object and closes
' the socket. Failures are reported through m_bError and m_szError rather than by throwing.
Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports EposDatabase
Imports System.Collections.Generic
Imports System.Text.ASCIIEncoding

Public Class cFidelioRoomsComms

    ''' <summary>
    ''' Connection settings written only by Init. The timeout serves both as the connect timeout and
    ''' as the idle wait for each read in WaitForReply.
    ''' </summary>
    Private m_szIP As String = String.Empty
    Private m_iPortNo As Integer = 0
    Private m_szSiteID As String = String.Empty
    Private m_iTimeOutSeconds As Integer
    Private m_szAppPath As String = String.Empty


    ''' <summary>
    ''' Stores the settings used by every later call. Until Init runs, the IP is empty and the port
    ''' is 0, so each connect fails. The site ID is cut to its first five characters, so "ABCDEFG"
    ''' becomes "ABCDE".
    ''' </summary>
    Public Sub Init(ByVal szAppPath As String, ByVal szSiteID As String, ByVal szIP As String, ByVal iTimeOutSeconds As Integer, ByVal iPortNo As Integer)
        m_szIP = szIP
        m_iPortNo = iPortNo
        m_szSiteID = szSiteID
        m_iTimeOutSeconds = iTimeOutSeconds
        m_szAppPath = szAppPath

        If m_szSiteID.Length > 5 Then
            m_szSiteID = Mid(m_szSiteID, 1, 5)
        End If

    End Sub

    ''' <summary>
    ''' Linear scan that returns the zero-based index of the first byte equal to bSearch. It returns
    ''' -1 when the array is Nothing or has no match, so {&amp;H41, &amp;H02} searched for &amp;H02
    ''' gives 1.
    ''' </summary>
    Private Function BytePos(ByVal arrBytes() As Byte, ByVal bSearch As Byte) As Integer

        Dim iReturn As Integer = -1
        Dim i As Integer

        If arrBytes Is Nothing = False Then
            For i = 0 To arrBytes.Length - 1
                If arrBytes(i) = bSearch Then
                    BytePos = i
                    Exit Function
                End If
            Next
        End If

        BytePos = iReturn

    End Function

    ''' <summary>
    ''' Collects the bytes after the first start byte, up to and including the first end byte that
    ''' follows. Start bytes themselves are never copied. For {X, STX, A, B, ETX, C} the result is
    ''' {A, B, ETX}. If an end byte comes before any start byte, the loop stops there and the result
    ''' is Nothing.
    ''' </summary>
    Private Function CopyArray(ByVal arrBytes() As Byte, ByVal bStartChar As Byte, ByVal bEndChar As Byte) As Byte()

        Dim arrBytesReturn() As Byte = Nothing
        Dim bStartFound As Boolean
        Dim bEndFound As Boolean
        Dim iDestIndex As Integer

        If arrBytes Is Nothing = False Then
            If arrBytes.Length > 0 Then
                For Each bThis As Byte In arrBytes
                    If bThis = bEndChar Then
                        bEndFound = True
                    End If

                    If bThis = bStartChar Then
                        bStartFound = True
                    Else
                        If bStartFound Then
                            ReDim Preserve arrBytesReturn(iDestIndex)
                            arrBytesReturn(iDestIndex) = bThis
                            iDestIndex += 1
                        End If
                    End If

                    If bEndFound Then Exit For

                Next
            End If
        End If

        Return arrBytesReturn

    End Function

    ''' <summary>
    ''' Returns every byte after the first ETX, skipping any later ETX bytes, so {STX, A, ETX, D,
    ''' CR} gives {D, CR}. The result is Nothing when there is no ETX or nothing follows it.
    ''' </summary>
    Private Function CheckSumBytes(ByVal arrBytes() As Byte) As Byte()

        Dim arrBytesReturn() As Byte = Nothing
        Dim bEndFound As Boolean
        Dim iDestIndex As Integer = 0

        If arrBytes Is Nothing = False Then
            For Each bThis As Byte In arrBytes
                If bThis = ASCII.ETX Then
                    bEndFound = True
                Else
                    If bEndFound Then
                        ReDim Preserve arrBytesReturn(iDestIndex)
                        arrBytesReturn(iDestIndex) = bThis
                        iDestIndex += 1
                    End If
                End If
            Next
        End If

        Return arrBytesReturn

    End Function

    ''' <summary>
    ''' Byte-array checksum check. It sums the bytes after STX through ETX (the ETX included) and
    ''' compares Chr of that sum, ignoring case, with the bytes after ETX read as text. For STX "A"
    ''' ETX "D", 65 + 3 = 68 gives "D", so the check passes. Trailing CR or LF bytes are not
    ''' stripped here, unlike in the string overload.
    ''' </summary>
    Private Function CheckSumValid(ByVal arrBytes() As Byte) As Boolean

        CheckSumValid = False

        Dim iRunningTotal As Integer = 0
        Dim szCalcChar As String = String.Empty
        Dim szCalcHExChar As String = String.Empty
        Dim bForceCheckOk As Boolean = False

        If BytePos(arrBytes, ASCII.STX) > -1 Then
            Dim arrCheckSumBytes As Byte() = CopyArray(arrBytes, ASCII.STX, ASCII.ETX)

            If arrCheckSumBytes Is Nothing = False Then
                Dim arrDataBlock As Byte() = CheckSumBytes(arrBytes)
                If arrDataBlock Is Nothing = False Then
                    For Each bThis As Byte In arrDataBlock
                        szCalcHExChar = szCalcHExChar & Chr(bThis)
                    Next
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.FidelioRooms, "Invalid Byte CheckSum No Revived Checksum")
                End If

                For Each bThis As Byte In arrCheckSumBytes
                    If bThis = &H3F Then
                        'If we got ? for checksum the bypass
                        bForceCheckOk = True
                    End If
                    iRunningTotal = iRunningTotal + bThis
                Next


                szCalcChar = Chr(iRunningTotal)
            Else
                cLog.Log(m_szAppPath, cLog.eLogType.FidelioRooms, "Invalid Byte CheckSum No Data Block")
            End If
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.FidelioRooms, "Invalid Byte CheckSum No SOH")
        End If

        If szCalcHExChar.ToLower <> szCalcChar.ToLower Then
            cLog.Log(m_szAppPath, cLog.eLogType.FidelioRooms, "Invalid Byte CheckSum Got: " & szCalcHExChar & " Expected: " & szCalcChar & " bForcePass " & bForceCheckOk.ToString)
            If bForceCheckOk Then
                CheckSumValid = True
            Else
                CheckSumValid = False
            End If
        Else
            CheckSumValid = True
        End If

    End Function

    ''' <summary>
    ''' String checksum check, the overload WaitForReply calls. The checksum is the text after the
    ''' first ETX with ETX, NUL, CR and LF removed. The data runs from STX through ETX, and the
    ''' first character (the STX) is left out of the sum. For Chr(2) &amp; "A" &amp; Chr(3) &amp;
    ''' "D" &amp; vbCr: p = 0, p1 = 2, the checksum becomes "D", and the data STX A ETX sums to 65 +
    ''' 3 = 68, which is "D", so the result is True.
    ''' </summary>
    Private Function CheckSumValid(ByVal szPacket As String) As Boolean

        CheckSumValid = False

        Dim iRunningTotal As Integer = 0
        Dim szCalcChar As String = String.Empty

        Dim iChar As Integer
        Dim iAscChar As Integer = 0

        Dim szData As String = String.Empty
        Dim szChkSum As String = String.Empty

        'Separate checksum from message
        Dim p As Integer = szPacket.IndexOf(Chr(ASCII.STX))
        Dim p1 As Integer

        ' With no STX, the data stays empty and the sum is 0. With an STX but no ETX, the checksum
        ' stays empty. Either way, the one-character Chr of the sum cannot equal the checksum
        ' text, so the result is False.
        If p > -1 Then
            szData = Mid(szPacket, p + 1)
            p1 = szData.IndexOf(Chr(ASCII.ETX))
            If p1 > -1 Then
                szChkSum = Mid(szData, p1 + 1)
                szChkSum = szChkSum.Replace(Chr(ASCII.ETX), "")
                szChkSum = szChkSum.Replace(vbNullChar, "")
                szChkSum = szChkSum.Replace(vbCr, "")
                szChkSum = szChkSum.Replace(vbLf, "")

                szData = Mid(szData, 1, p1 + 1) 'Keep STX and ETX; STX is skipped when summing
            End If
        End If


        For Each letter As Char In szData
            If iAscChar > 0 Then
                iChar = Asc(letter)
                iRunningTotal = iRunningTotal + iChar
            End If
            iAscChar = iAscChar + 1
        Next

        szCalcChar = Chr(iRunningTotal)

        ' The case-insensitive compare lets a letter checksum match whichever case the server
        ' sends.
        If szChkSum.ToLower <> szCalcChar.ToLower Then
            cLog.Log(m_szAppPath, cLog.eLogType.FidelioRooms, "Invalid CheckSum Got: " & szChkSum & " Expected: " & szCalcChar)
            Return False
        Else
            Return True
        End If


    End Function

    ''' <summary>
    ''' Computes the same sum as CheckSumValid, skipping the first character. For the two to agree,
    ''' the string should start with STX and end with the ETX. For example, STX "A" ETX gives
    ''' Chr(68), which is "D".
    ''' </summary>
    Private Function CalcCheckSum(ByVal szSendString As String) As String

        Dim iRunningTotal As Integer = 0
        Dim iChar As Integer
        Dim iAscChar As Integer = 0
        For Each letter As Char In szSendString
            If iAscChar > 0 Then
                iChar = Asc(letter)
                iRunningTotal = iRunningTotal + iChar
            End If
            iAscChar = iAscChar + 1
        Next

        Return Chr(iRunningTotal)

    End Function

    ''' <summary>
    ''' ASCIIEncoding turns any character above 127 into "?" before sending.
    ''' </summary>
    Private Function ConvertStringToByteArray(ByVal stringToConvert As String) As Byte()
        Dim enc = New System.Text.ASCIIEncoding()
        Return enc.GetBytes(stringToConvert)
    End Function

    ''' <summary>
    ''' Reply state for one command. m_arrBytes gathers the raw bytes across every Receive. m_szData
    ''' is the UTF-8 decode of all of them. m_szDataBlock is the text between the first STX and the
    ''' ETX after it.
    ''' </summary>
    Private Class cCommsReplyResult
        Public m_bError As Boolean = False
        Public m_szError As String = String.Empty
        Public m_szData As String = String.Empty
        Public m_arrBytes() As Byte
        Public m_bCheckSumValid As Boolean
        Public m_szDataBlock As String = String.Empty

    End Class


    ''' <summary>
    ''' Encodes and sends the whole command in one Send call, then waits for a reply ending in ETX,
    ''' with the checksum check off. It always returns a result object. A short send is reported as
    ''' an error, and no read is attempted.
    ''' </summary>
    Private Function SendCommand(ByVal szData As String, ByVal objTcpClientSocket As Net.Sockets.Socket) As cCommsReplyResult

        Dim objRes As New cCommsReplyResult
        Dim iSent As Integer = 0

        Dim arrSendBytes() As Byte = ConvertStringToByteArray(szData)

        If objTcpClientSocket Is Nothing = False Then

            'Send the data to the tcp server
            Try
                iSent = objTcpClientSocket.Send(arrSendBytes, 0, arrSendBytes.Length, System.Net.Sockets.SocketFlags.None)

            Catch ex As Exception
                objRes.m_bError = True
                objRes.m_szError = ex.Message
                iSent = -1
            End Try


            ' When Send threw, iSent is -1, so this branch sets the message to "Error Sending All
            ' Data" in place of the exception text.
            If iSent = arrSendBytes.Length Then
                WaitForReply(objRes, m_iTimeOutSeconds, Chr(ASCII.ETX), objTcpClientSocket, False)
            Else
                objRes.m_bError = True
                objRes.m_szError = "Error Sending All Data"
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = "No Socket"
            iSent = -1
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Socket.Connected reflects the state after the last I/O operation. A Nothing socket or an
    ''' exception counts as not connected.
    ''' </summary>
    Private Function SocketConnected(ByRef objSock As System.Net.Sockets.Socket) As Boolean
        SocketConnected = False
        If objSock Is Nothing = False Then
            Try
                SocketConnected = objSock.Connected
            Catch ex As Exception
                SocketConnected = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Appends the first lBytesToAdd bytes of arrToAdd to arrMain, creating arrMain when it is
    ''' Nothing. If arrMain holds 3 bytes and 5 are added, it is resized to upper bound 7 and the
    ''' new bytes fill indexes 3 to 7.
    ''' </summary>
    Private Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte, ByVal lBytesToAdd As Long)
        Dim iMainLength As Long
        If arrMain Is Nothing = False Then
            iMainLength = arrMain.Length
            ReDim Preserve arrMain(CInt(iMainLength + lBytesToAdd - 1))
        Else
            ReDim arrMain(CInt(lBytesToAdd - 1))
        End If
        Array.Copy(arrToAdd, 0, arrMain, iMainLength, lBytesToAdd)
    End Sub

    ''' <summary>
    ''' Returns the count of bytes ready to read, or -1 when there is no socket or the query throws.
    ''' Callers treat any value below 1 as nothing to read.
    ''' </summary>
    Private Function Available(ByVal objTcpClientSocket As System.Net.Sockets.Socket) As Integer
        Available = -1
        If objTcpClientSocket Is Nothing = False Then
            'Wait for the tcpserver to send its reply
            Try
                Available = objTcpClientSocket.Available()
            Catch ex As Exception
                Available = -1
            End Try
        End If

    End Function

    ''' <summary>
    ''' Outer loop: checks the connection, then polls every 10 ms until bytes arrive or iTimeOutSec
    ''' passes. It then receives, appends and re-decodes the data, and stops once the end marker
    ''' appears anywhere in it, ignoring case. Afterwards it marks an empty reply as an error and
    ''' optionally checks the checksum. On success it extracts the data block and logs the outcome.
    ''' </summary>
    Private Sub WaitForReply(ByRef objRes As cCommsReplyResult, ByVal iTimeOutSec As Integer, ByVal szEndMarker As String, ByVal objTcpClientSocket As System.Net.Sockets.Socket, ByVal bCheckSum As Boolean)

        ' m_arrBytes is not cleared here, so the result object must be fresh, as SendCommand's is,
        ' or old bytes would prefix the reply.
        objRes.m_szDataBlock = String.Empty
        objRes.m_szData = String.Empty
        objRes.m_szError = String.Empty

        Dim lBytesRead As Long

        'Create a buffer to receive the socket data
        Dim arrBuffer(60000) As Byte
        Dim bTimeOutOrError As Boolean = False
        Dim dtTimeOutAt As DateTime = Date.Now.AddSeconds(iTimeOutSec)

        Do While bTimeOutOrError = False


            If SocketConnected(objTcpClientSocket) = False Then
                objRes.m_bError = True
                objRes.m_szError = "Socket Disconnected"
                Exit Do
            End If


            ' The deadline restarts before each wait. A reply that keeps trickling in can
            ' therefore take longer than iTimeOutSec in total.
            dtTimeOutAt = Date.Now.AddSeconds(iTimeOutSec)
            Do While ((Date.Now < dtTimeOutAt) And Available(objTcpClientSocket) < 1)

                If SocketConnected(objTcpClientSocket) = False Then
                    objRes.m_bError = True
                    objRes.m_szError = "Socket Disconnected"
                    ' This Exit Do leaves only the inner wait loop. If no bytes are waiting, the
                    ' check below then ends the outer loop and replaces this message with "Socket
                    ' TimeOut".
                    Exit Do
                End If


                If Available(objTcpClientSocket) >= 1 Then
                    Exit Do
                Else
                    Threading.Thread.Sleep(10)
                End If
                If bTimeOutOrError Then Exit Do
            Loop

            lBytesRead = 0
            If Available(objTcpClientSocket) < 1 Then
                bTimeOutOrError = True
                objRes.m_bError = True
                objRes.m_szError = "Socket TimeOut"
                Exit Do
            End If

            'Clear the buffer from previous responses
            arrBuffer.Initialize()

            'We have some data so get it
            Try
                lBytesRead = objTcpClientSocket.Receive(arrBuffer, 0, arrBuffer.Length, Net.Sockets.SocketFlags.None)
            Catch ex As Exception
                lBytesRead = -1

                objRes.m_bError = True
                objRes.m_szError = ex.Message

                Exit Do
            End Try


            If lBytesRead > 0 Then
                ' Only the first lBytesRead bytes are copied out, so stale bytes from an earlier,
                ' longer read never reach the result.
                AddToArray(arrBuffer, objRes.m_arrBytes, lBytesRead)
                ' The whole accumulated array is decoded on every pass, so a character split
                ' across two reads still decodes correctly and the marker search sees all the
                ' data.
                objRes.m_szData = System.Text.Encoding.UTF8.GetString(objRes.m_arrBytes, 0, objRes.m_arrBytes.Length)

                Dim bEndMarkerFound As Boolean = False
                If szEndMarker.Length > 0 Then
                    If objRes.m_szData.Length > 0 Then
                        If objRes.m_szData.ToLower.IndexOf(szEndMarker.ToLower) <> -1 Then
                            bEndMarkerFound = True
                        End If
                    End If
                End If

                ' Both paths leave the loop. Reading stops at the first chunk that contains the
                ' marker, and anything the server sends after that chunk is left unread on the
                ' socket.
                If bEndMarkerFound = True Then
                    If Available(objTcpClientSocket) <= 0 Then
                        Exit Do
                    End If
                    Exit Do
                End If
            End If
        Loop

        ' An empty reply replaces any earlier message, so a timeout with nothing received is
        ' logged as "No Reply".
        If objRes.m_szData.Length = 0 Then
            objRes.m_bError = True
            objRes.m_szError = "No Reply"
        End If


        If objRes.m_bError = False Then

            If bCheckSum Then
                objRes.m_bCheckSumValid = CheckSumValid(objRes.m_szData)
                If objRes.m_bCheckSumValid = False Then
                    objRes.m_bError = True
                    objRes.m_szError = "Invalid CheckSum"
                End If
            End If

            ' Mid is one-based, so p + 2 starts just after the STX. For Chr(2) & "AB" & Chr(3) &
            ' "Z": p = 0, the block is first "AB" & Chr(3) & "Z", then ETX is found at 2 and the
            ' block becomes "AB". Without an ETX the rest of the text is kept, and without an STX
            ' the block stays empty.
            Dim p As Integer = objRes.m_szData.IndexOf(Chr(ASCII.STX))
            If p > -1 Then
                objRes.m_szDataBlock = Mid(objRes.m_szData, p + 2)
                p = objRes.m_szDataBlock.IndexOf(Chr(ASCII.ETX))
                If p > -1 Then
                    objRes.m_szDataBlock = Mid(objRes.m_szDataBlock, 1, p)
                End If
            End If

        End If

        If objRes.m_bError Then
            cLog.Log(m_szAppPath, cLog.eLogType.FidelioRooms, "ERROR Got: " & objRes.m_szData & " ERROR: " & objRes.m_szError)
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.FidelioRooms, "Got: " & objRes.m_szData)
        End If

    End Sub


    ''' <summary>
    ''' Opens a fresh connection, sends the link-start command, and reads the DA and TI fields from
    ''' the reply block. CloseSocket runs on every path, including a failed connect.
    ''' </summary>
    Public Function LinkStart() As cLinkResult

        LinkStart = New cLinkResult
        Dim objSock As System.Net.Sockets.Socket = Nothing
        Dim objConnect As New EposComms.cTCPTimeoutConnect(objSock, m_iTimeOutSeconds, m_szIP, m_iPortNo)

        If objConnect.Connect() Then
            Dim cmdXML As New EposDatabase.cFidelioCommand
            cmdXML.InitLinkStartCommand()

            Dim cmdComms As cCommsReplyResult = SendCommand(cmdXML.SendString, objSock)

            If cmdComms.m_bError Then
                LinkStart.m_bError = True
                LinkStart.m_szError = cmdComms.m_szError
            Else
                cmdXML.Decode(cmdComms.m_szDataBlock)
                LinkStart.m_szDate = cmdXML.GetString("DA")            'Date
                LinkStart.m_szTime = cmdXML.GetString("TI")            'Time
            End If
        Else
            LinkStart.m_bError = True
            LinkStart.m_szError = "Failed To Connect To: " & m_szIP
        End If

        objConnect.CloseSocket(objSock)

        Return LinkStart

    End Function

    ''' <summary>
    ''' Same sequence as LinkStart, but it sends the link-stop command.
    ''' </summary>
    Public Function LinkStop() As cLinkResult

        LinkStop = New cLinkResult
        Dim objSock As System.Net.Sockets.Socket = Nothing
        Dim objConnect As New EposComms.cTCPTimeoutConnect(objSock, m_iTimeOutSeconds, m_szIP, m_iPortNo)

        If objConnect.Connect() Then
            Dim cmdXML As New EposDatabase.cFidelioCommand
            cmdXML.InitLinkStopCommand()

            Dim cmdComms As cCommsReplyResult = SendCommand(cmdXML.SendString, objSock)

            If cmdComms.m_bError Then
                LinkStop.m_bError = True
                LinkStop.m_szError = cmdComms.m_szError
            Else
                cmdXML.Decode(cmdComms.m_szDataBlock)
                LinkStop.m_szDate = cmdXML.GetString("DA")            'Date
                LinkStop.m_szTime = cmdXML.GetString("TI")            'Time
            End If
        Else
            LinkStop.m_bError = True
            LinkStop.m_szError = "Failed To Connect To: " & m_szIP
        End If

        objConnect.CloseSocket(objSock)

        Return LinkStop

    End Function

    ''' <summary>
    ''' Result of a room lookup. m_arrGuestDetails has one entry per GuestNum value and stays
    ''' Nothing when there is none. m_szError carries the reply's ClearText even when no error is
    ''' flagged.
    ''' </summary>
    Public Class cGetRoomInfoResult

        Public m_bError As Boolean
        Public m_szError As String
        Public m_szWS As String
        Public m_szCL As String
        Public m_szDate As String
        Public m_szID As String
        Public m_szNP As String
        Public m_szTime As String
        Public m_szRoomNo As String
        Public m_arrGuestDetails() As cGuestDetail

        Public Class cGuestDetail

            Public m_iGuestNo As Integer
            Public m_szGuestName As String

        End Class

    End Class

    ''' <summary>
    ''' Sends a PostInquiry XML request for the room. The argument to XMLSendString is the root
    ''' element text with its schema attribute. Guest numbers and names are read in pairs by the
    ''' same index from the GuestNum and GuestFormattedname lists.
    ''' </summary>
    Public Function GetRoomInfo(ByVal iEcrNo As Integer, ByVal iPostingNo As Integer, ByVal szRoomNo As String) As cGetRoomInfoResult

        GetRoomInfo = New cGetRoomInfoResult
        Dim objSock As System.Net.Sockets.Socket = Nothing
        Dim objConnect As New EposComms.cTCPTimeoutConnect(objSock, m_iTimeOutSeconds, m_szIP, m_iPortNo)

        If objConnect.Connect() Then
            Dim cmdXML As New EposDatabase.cFidelioCommand
            cmdXML.InitRoomEnquiry(m_szSiteID, iEcrNo, iPostingNo, szRoomNo)

            Dim cmdComms As cCommsReplyResult = SendCommand(cmdXML.XMLSendString("PostInquiry xmlns=""x-schema:PostInquirySchema_I"""), objSock)

            If cmdComms.m_bError Then
                GetRoomInfo.m_bError = True
                GetRoomInfo.m_szError = cmdComms.m_szError
            Else
                cmdXML.DecodeXML(cmdComms.m_szDataBlock)
                Dim arrGuests As ArrayList = cmdXML.GetStringArray("GuestNum")

                ' A reply with no guests sets the error flag, but the room fields below are still
                ' filled. The server's ClearText then becomes the error message.
                If arrGuests.Count > 0 Then
                    For f As Integer = 0 To arrGuests.Count - 1
                        ReDim Preserve GetRoomInfo.m_arrGuestDetails(f)
                        GetRoomInfo.m_arrGuestDetails(f) = New cGetRoomInfoResult.cGuestDetail
                        ' CInt raises an exception for a GuestNum value that is not numeric, and
                        ' nothing in this method catches it.
                        GetRoomInfo.m_arrGuestDetails(f).m_iGuestNo = CInt(cmdXML.GetArrayString("GuestNum", f))
                        GetRoomInfo.m_arrGuestDetails(f).m_szGuestName = cmdXML.GetArrayString("GuestFormattedname", f)
                    Next
                Else
                    GetRoomInfo.m_bError = True
                End If

                GetRoomInfo.m_szRoomNo = cmdXML.GetString("RoomNum")   'room number
                GetRoomInfo.m_szWS = cmdXML.GetString("WSNum")         'Workstation number
                GetRoomInfo.m_szID = cmdXML.GetString("UserID")        'User ID
                GetRoomInfo.m_szDate = cmdXML.GetString("Date")        'Date
                GetRoomInfo.m_szTime = cmdXML.GetString("Time")        'Time
                GetRoomInfo.m_szCL = cmdXML.GetString("CreditLimit")   'Credit Limit
                GetRoomInfo.m_szNP = cmdXML.GetString("NoPost")        'No Post Reason
                GetRoomInfo.m_szError = cmdXML.GetString("ClearText")  'Text of Answer
            End If
        Else
            GetRoomInfo.m_bError = True
            GetRoomInfo.m_szError = "Failed To Connect To: " & m_szIP
        End If

        objConnect.CloseSocket(objSock)

        Return GetRoomInfo

    End Function

    ''' <summary>
    ''' Shared result type for LinkStart and LinkStop, holding the server's date and time fields.
    ''' </summary>
    Public Class cLinkResult

        Public m_bError As Boolean
        Public m_szError As String
        Public m_szDate As String
        Public m_szTime As String

    End Class

    ''' <summary>
    ''' Result of a charge posting. m_szCT holds the server's ClearText, which is copied into
    ''' m_szError whenever the answer status is not "OK".
    ''' </summary>
    Public Class cPostRoomChargeResult

        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szPersonNo As String
        Public m_szWS As String
        Public m_szPostingID As String
        Public m_szDate As String
        Public m_szResult As String
        Public m_szCT As String
        Public m_szTime As String
        Public m_szRoomNo As String
        Public m_szSalesOutLet As String

    End Class

    ''' <summary>
    ''' Sends a PostRequest XML built from the site ID, ECR number, posting number, guest number,
    ''' room number, check number and the sorted item list. Success requires AnswerStat to equal
    ''' "OK" exactly, with case significant. Any other value, including an empty one, is treated as
    ''' a refusal.
    ''' </summary>
    Public Function PostRoomCharge(ByVal iEcrNo As Integer, ByVal iPostingNo As Integer, ByVal szRoomNo As String, ByVal iGuestNo As Integer, ByVal arrRoomItems As SortedList, ByVal lCheckNo As Long) As cPostRoomChargeResult

        PostRoomCharge = New cPostRoomChargeResult
        Dim objSock As System.Net.Sockets.Socket = Nothing
        Dim objConnect As New EposComms.cTCPTimeoutConnect(objSock, m_iTimeOutSeconds, m_szIP, m_iPortNo)

        If objConnect.Connect() Then
            Dim cmdXML As New EposDatabase.cFidelioCommand
            cmdXML.InitPostingEnquiry(m_szSiteID, iEcrNo, iPostingNo, iGuestNo, szRoomNo, lCheckNo, arrRoomItems)

            Dim cmdComms As cCommsReplyResult = SendCommand(cmdXML.XMLSendString("PostRequest xmlns=""x-schema:PostRequestSchema_I"""), objSock)

            If cmdComms.m_bError Then
                PostRoomCharge.m_bError = True
                PostRoomCharge.m_szError = cmdComms.m_szError
            Else
                cmdXML.DecodeXML(cmdComms.m_szDataBlock)
                PostRoomCharge.m_szRoomNo = cmdXML.GetString("RoomNum") 'room number
                PostRoomCharge.m_szResult = cmdXML.GetString("AnswerStat") 'Answer status
                PostRoomCharge.m_szCT = cmdXML.GetString("ClearText") 'If not OK then a message is provided here
                PostRoomCharge.m_szDate = cmdXML.GetString("Date") 'Date
                PostRoomCharge.m_szTime = cmdXML.GetString("Time") 'Time
                PostRoomCharge.m_szPostingID = cmdXML.GetString("PostNum") 'Post Number
                PostRoomCharge.m_szSalesOutLet = cmdXML.GetString("SalesOutlet") 'Sales outlet specified in the posting request
                PostRoomCharge.m_szWS = cmdXML.GetString("WSNum") 'Workstation number
                If PostRoomCharge.m_szResult = "OK" Then
                    PostRoomCharge.m_szError = String.Empty
                Else
                    PostRoomCharge.m_bError = True
                    PostRoomCharge.m_szError = PostRoomCharge.m_szCT
                End If
            End If
        Else
            PostRoomCharge.m_bError = True
            PostRoomCharge.m_szError = "Failed To Connect To: " & m_szIP
        End If

        objConnect.CloseSocket(objSock)

        Return PostRoomCharge

    End Function

    ''' <summary>
    ''' STX and ETX frame every message that is sent and received. The S suffix makes the literals
    ''' Short constants, which are converted to the Byte base type.
    ''' </summary>
    Enum ASCII As Byte
        STX = &H2S
        ETX = &H3S
        FS = 124
    End Enum


End Class
