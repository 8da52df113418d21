' Answers bill requests from a client by building the bill, then opening a fresh TCP connection
' back to that client's address on port 25000 to deliver it. DoGetBillProc is the core. It decodes
' the request into a bill reference and a numeric action code, then dispatches on the code. Every
' reply goes through ConnectBack, SendData, GetData and Disconnect on a short-lived ClientSocket,
' and most failures end in UnlockTransaction. The session's retry count, timeout, client IP and
' the shared last-bill-reference holder carry state between requests. GetTransRef reads a
' per-client reference map under a lock shared with other session code.
Imports EposDatabase
Imports EposDatabase.cTransaction

Partial Public Class cILinkSession

    ''' <summary>
    ''' Opens the given socket and returns True only when a connection is made; it returns False at
    ''' once for a Nothing socket. Outside the FromPayMgrBillLodge case it first waits iDelay
    ''' milliseconds, and every caller in this file passes 500. The first attempt uses the session
    ''' TimeoutSeconds. Later attempts pass a fixed timeout argument of 2. With m_iMasterRetrys = 3,
    ''' a failing target gets at most 4 Connect calls before False is returned.
    ''' </summary>
    Private Function ConnectBack(ByRef objClientSocket As EposComms.ClientSocket,
                                 ByVal iDelay As Integer) As Boolean

        Dim bState As Boolean = False

        If objClientSocket IsNot Nothing Then

            If Me.FromPayMgrBillLodge = False Then
                ' need to punch a hole through the firewall
                cLog.Log(m_szAppPath,
                 cLog.eLogType.Comms,
                 Me.ClientIP & " Client Socket Connecting Back To PED: " & objClientSocket.IPAddr & " On Port: " & objClientSocket.PortNo & " Delay: " & iDelay & " Timeout: " & Me.TimeoutSeconds)

                Threading.Thread.Sleep(iDelay)

            Else

                cLog.Log(m_szAppPath,
                  cLog.eLogType.Comms,
                  Me.ClientIP & " FromPayMgrBillLodge Client Socket Connecting Back To PayMgr: " & objClientSocket.IPAddr & " On Port: " & objClientSocket.PortNo & " Timeout: " & Me.TimeoutSeconds)

            End If


            ' The timer starts after the optional delay, so the logged duration covers the first
            ' attempt and all retries but not the sleep.
            Dim dtStart As DateTime = DateTime.Now


            bState = objClientSocket.Connect(Me.TimeoutSeconds)

            ' Retries run only when the first attempt failed. A retry count of zero or less means
            ' a single attempt.
            If (bState = False) AndAlso (m_iMasterRetrys > 0) Then

                For n = 1 To m_iMasterRetrys

                    cLog.Log(m_szAppPath,
                             cLog.eLogType.Comms,
                             Me.ClientIP & " ConnectBack Retry " & n & " Of " & m_iMasterRetrys)

                    bState = objClientSocket.Connect(2)

                    If bState = True Then

                        cLog.Log(m_szAppPath,
                                 cLog.eLogType.Comms,
                                 Me.ClientIP & " ConnectBack OK")

                        ' Stops at the first success, so bState stays True for the result.
                        Exit For

                    Else
                        cLog.Log(m_szAppPath,
                                 cLog.eLogType.Comms,
                                 Me.ClientIP & " ConnectBack Failed")

                    End If
                Next

            End If

            Dim tsDuration As TimeSpan = (DateTime.Now - dtStart)


            ' Only the PED branch logs the elapsed time; the other branch logs just the outcome.
            If Me.FromPayMgrBillLodge = False Then
                cLog.Log(m_szAppPath,
                                cLog.eLogType.Comms,
                                Me.ClientIP & " Client Socket Connecting Back To PED: " & objClientSocket.IPAddr & " On Port: " & objClientSocket.PortNo & " Result = " & bState & " Duration Seconds: " & Math.Round(tsDuration.TotalSeconds, 2))

            Else
                cLog.Log(m_szAppPath,
                                 cLog.eLogType.Comms,
                                 Me.ClientIP & " Client Socket Connecting Back To PayMgr: " & objClientSocket.IPAddr & " On Port: " & objClientSocket.PortNo & " Result = " & bState)


            End If
        End If

        Return bState

    End Function
    ''' <summary>
    ''' Guarded so callers can pass a socket whose construction or connection never happened without
    ''' checking first.
    ''' </summary>
    Private Sub Disconnect(ByRef objClientSocket As EposComms.ClientSocket)

        If objClientSocket IsNot Nothing Then
            cLog.Log(m_szAppPath,
                   cLog.eLogType.Comms,
                   Me.ClientIP & " Client Socket Disconnect: " & objClientSocket.IPAddr)

            objClientSocket.Disconnect()
        End If

    End Sub
    ''' <summary>
    ''' Never returns Nothing, so string concatenation in log lines and the ClientSocket constructor
    ''' always receive a string.
    ''' </summary>
    Public ReadOnly Property ClientIP As String
        Get
            Return If(m_szClientIP Is Nothing, String.Empty, m_szClientIP)
        End Get
    End Property
    ''' <summary>
    ''' Builds space-separated, two-digit, zero-padded hex of each character's Asc value. For
    ''' example, ChrW(6) &amp; vbCrLf gives "06 0D 0A", the ACK-CRLF sequence the bill code checks
    ''' for. Nothing or an empty string gives an empty result.
    ''' </summary>
    Private Function ResponseHex(ByVal szVal As String) As String

        ' convert a string into a hex representation of the string
        ' used when getting bill parts lengths

        Dim szResult As String = String.Empty

        If szVal IsNot Nothing AndAlso szVal.Length > 0 Then

            Dim bt As Integer

            For Each chChar As Char In szVal

                ' The separator goes in before every byte except the first, so there is no leading
                ' or trailing space.
                If szResult.Length > 0 Then
                    szResult += " "
                End If

                bt = Asc(chChar)
                szResult += Hex(bt).PadLeft(2, "0"c)

            Next
        End If

        Return szResult

    End Function
    ''' <summary>
    ''' Performs one request and reply on a new connection back to the client and always returns a
    ''' TcpReply. If the connect-back fails or GetData yields Nothing, the caller gets a reply with
    ''' status eData_TIMEOUT instead of Nothing.
    ''' </summary>
    Private Function SendWaitForAck(ByVal szDataToSend As String) As EposComms.ClientSocket.TcpReply
        Dim objRes As EposComms.ClientSocket.TcpReply = Nothing

        Dim objClientSocket As New EposComms.ClientSocket(25000, Me.ClientIP)

        If Me.ConnectBack(objClientSocket, 500) Then

            Me.SendData(objClientSocket, szDataToSend)
            ' Gives the far end half a second to answer before reading a line-feed-terminated
            ' reply.
            Threading.Thread.Sleep(500)

            objRes = Me.GetData(objClientSocket, vbLf, 20)

        End If

        ' Runs whether or not the connect succeeded; Disconnect tolerates either case.
        Me.Disconnect(objClientSocket)

        If objRes Is Nothing Then
            objRes = New EposComms.ClientSocket.TcpReply With {.m_eStatus = EposComms.ClientSocket.TcpReply.StatusTypes.eData_TIMEOUT}
        End If

        Return objRes

    End Function

    ''' <summary>
    ''' Chooses which track type a close-bill lookup is restricted to, from the session's show
    ''' flags. It returns clerk, table or compressed tab only when exactly one of the three flags is
    ''' set. With no flag or two or more flags set, it falls back to ePed; for example, clerks plus
    ''' tables gives ePed.
    ''' </summary>
    Private Function ForceTrackOnly() As eTrackType

        Dim eGetTrackOnly As cTransaction.eTrackType = cTransaction.eTrackType.ePed

        If m_bShowClerks AndAlso Not m_bShowTabs AndAlso Not m_bShowTables Then
            eGetTrackOnly = cTransaction.eTrackType.eClerk
        End If

        If m_bShowTables AndAlso Not m_bShowTabs AndAlso Not m_bShowClerks Then
            eGetTrackOnly = cTransaction.eTrackType.eTable
        End If

        If m_bShowTabs AndAlso Not m_bShowTables AndAlso Not m_bShowClerks Then
            eGetTrackOnly = cTransaction.eTrackType.eTabCompress
        End If

        Return eGetTrackOnly

    End Function


    ''' <summary>
    ''' Decodes one bill request and carries out the reply exchange for it. When bPayManager is
    ''' True, the command word in DataArray(0) selects the action code and the reference position,
    ''' and an ACK byte is sent on the request connection first. Otherwise "DONE" is sent first and
    ''' the reference and code come from positions 7 and 8. The reference is then split into a bill
    ''' number and a one-character index. Every reply that follows uses a new outbound socket to
    ''' port 25000 at ClientIP.
    ''' </summary>
    Private Sub DoGetBillProc(ByVal objBuffer As ciLinkDataBuffer,
                              ByVal iReceiptPrinterNo As Integer,
                              ByVal iThreadSleepTimeBeforeConnect As Integer,
                              ByVal bPayManager As Boolean,
                              ByVal szCurrentEmployee As String,
                              ByRef objLastPacket As cLastPacket)

        Dim objClientSocket As EposComms.ClientSocket
        Dim objRes As EposComms.ClientSocket.TcpReply = Nothing
        Dim bIsRes As Boolean

        Dim szBillRef As String = String.Empty
        Dim lBillNumber As Long = 0
        Dim iTableNumber As Integer = 0
        Dim lBillID As Long = 0

        Dim objCGBRes As cGetBillResult

        Dim bGetBillText As Boolean = False
        Dim bVatReq As Boolean = False
        ' Stays 0 unless a branch below sets it. A code of 0 reaches Case Else and is only logged.
        Dim bReceipt As Byte
        Dim iBillNoPos As Integer = 0
        Dim eGetTrackOnly As cTransaction.eTrackType

        ' Never reassigned in this method, so every lookup and GetOriginalBillID call uses the
        ' table track type.
        eGetTrackOnly = cTransaction.eTrackType.eTable

        ' Used only by the code 22 lookup; every other lookup passes ePed.
        Dim eForceTrackOnly As eTrackType

        If bPayManager Then
            eForceTrackOnly = ForceTrackOnly()
        Else
            eForceTrackOnly = cTransaction.eTrackType.ePed
        End If

        If bPayManager Then

            ' A command word not listed here sends no ACK and leaves the code at 0, so the request
            ' ends in the Case Else log.
            Select Case objBuffer.DataArray(0)
                Case "CLOSEBILL"

                    ' CLOSEBILL carries its reference one position earlier than the GET and PRINT
                    ' commands.
                    szBillRef = objBuffer.DataArray(2)
                    lBillID = Me.GetOriginalBillID(eGetTrackOnly, szBillRef, iBillNoPos)
                    bReceipt = 22
                    ' Only the close-bill path asks the lookup for VAT. Every other lookup in this
                    ' method passes False.
                    bVatReq = True

                    ' ChrW(6) is the ACK control character. It is sent on the current connection
                    ' before any connect-back starts.
                    Me.SendReply(ChrW(6), False)

                Case "GETBILL"

                    szBillRef = objBuffer.DataArray(3)
                    ' An empty reference falls back to the reference stored by an earlier close or
                    ' collect on the shared packet holder. If none is stored, the code becomes 99
                    ' and the client is told no reference was supplied.
                    If szBillRef.Length = 0 Then
                        If objLastPacket IsNot Nothing Then
                            szBillRef = objLastPacket.m_szLastBillRef
                        End If
                    End If
                    szBillRef = szBillRef

                    If szBillRef.Length > 0 Then
                        lBillID = Me.GetOriginalBillID(eGetTrackOnly, szBillRef, iBillNoPos)
                        bReceipt = 2

                    Else
                        bReceipt = 99

                    End If

                    Me.SendReply(ChrW(6), False)

                Case "GETPRINTBILL"

                    szBillRef = objBuffer.DataArray(3)
                    If szBillRef.Length = 0 Then
                        If objLastPacket IsNot Nothing Then
                            szBillRef = objLastPacket.m_szLastBillRef
                        End If
                    End If
                    szBillRef = szBillRef

                    If szBillRef.Length > 0 Then
                        lBillID = Me.GetOriginalBillID(eGetTrackOnly, szBillRef, iBillNoPos)
                        bReceipt = 2
                    Else
                        bReceipt = 99
                    End If

                    Me.SendReply(ChrW(6), False)

                    ' The only place that sets bGetBillText, so the print-before-collect step in
                    ' code 2 runs only for GETPRINTBILL.
                    bGetBillText = True

                Case "PRINTBILL"

                    ' A missing field leaves the reference empty, which turns into code 99 rather
                    ' than an error.
                    Try : szBillRef = objBuffer.DataArray(3) : Catch ex As Exception : End Try

                    If szBillRef.Length > 0 Then
                        lBillID = Me.GetOriginalBillID(eGetTrackOnly, szBillRef, iBillNoPos)
                        bReceipt = 3

                    Else
                        bReceipt = 99

                    End If

                    Me.SendReply(ChrW(6), False)

            End Select


        Else
            ' Non-PayManager requests are acknowledged with "DONE" before any of their fields are
            ' read.
            Me.SendReply("DONE", True)


            Try
                ' Each field read is wrapped separately, so a short DataArray keeps the defaults:
                ' an empty reference and code 0.
                szBillRef = objBuffer.DataArray(7)
            Catch ex As Exception
                ' Continue Use Default Value
            End Try

            Try
                ' Val turns non-numeric text into 0. A value above 255 makes CByte throw, and the
                ' catch leaves the code at 0.
                bReceipt = CByte(Val(objBuffer.DataArray(8)))
            Catch ex As Exception
                ' Continue Use Default Value
            End Try

            Try
                ' Non-numeric references leave lBillID at 0.
                lBillID = CLng(szBillRef)
            Catch ex As Exception

            End Try

        End If

        ' A reference's last character is the index and the rest is the bill number. For example,
        ' "12345" gives lBillNumber 1234 and iTableNumber 5. A one-character reference "7" gives
        ' bill number 0 and index 7.
        If szBillRef.Length > 0 Then

            Dim szBillNumber As String = String.Empty
            Dim szIndex As String = String.Empty

            szBillNumber = Mid(szBillRef, 1, szBillRef.Length - 1)
            szIndex = Mid(szBillRef, szBillRef.Length)

            Try
                If szBillNumber.Length > 0 Then lBillNumber = CLng(szBillNumber) Else lBillNumber = 0
            Catch ex As Exception
                lBillNumber = 0

            End Try

            Try
                ' CLng is assigned to an Integer here, so an index that is not a digit is caught
                ' and becomes 0.
                If szIndex.Length > 0 Then iTableNumber = CLng(szIndex) Else iTableNumber = 0
            Catch ex As Exception
                iTableNumber = 0

            End Try


        Else
            ' With no reference text, the numeric bill ID stands in as the bill number. On the
            ' bPayManager path this is 0, because an empty reference never reached
            ' GetOriginalBillID.
            lBillNumber = lBillID
        End If


        ' The codes are 22 close bill, 2 collect bill, 3 print with collect, 4 print line items, 1
        ' not supported, and 99 no reference. Code 22 does nothing when bPayManager is False,
        ' because its whole body is inside the If.
        Select Case bReceipt


            Case 22

                If bPayManager Then

                    objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                    ' The close-bill lookup is the only one given the track restriction from
                    ' ForceTrackOnly and a False third argument together with VAT.
                    objCGBRes = VerifoneGetBIll(Me.ClientIP, lBillNumber, False, iReceiptPrinterNo,
                                        iTableNumber, lBillID, szCurrentEmployee, bPayManager, bVatReq,
                                        iBillNoPos,
                                        String.Empty, eGetTrackOnly, eForceTrackOnly)

                    ' Stores the returned reference so that a following GETBILL or GETPRINTBILL
                    ' with an empty reference resolves to this bill.
                    If objLastPacket IsNot Nothing AndAlso objCGBRes.BILLRef.Length > 0 Then
                        objLastPacket.m_szLastBillRef = objCGBRes.BILLRef
                    End If

                    bIsRes = Me.ConnectBack(objClientSocket, 500)

                    If bIsRes Then

                        If objCGBRes.m_bError = False Then
                            Dim szBillRes As String

                            ' Concatenates the master ID and bill position into one token. For
                            ' example, 1234 and 5 give "DONE,12345", the same
                            ' number-plus-last-character shape that the split above takes apart.
                            szBillRes = objCGBRes.m_lTrackMasterID & objCGBRes.m_iBillPos

                            Me.SendData(objClientSocket, "DONE," & szBillRes)

                        Else

                            cLog.Log(m_szAppPath,
                                    cLog.eLogType.Comms,
                                    Me.ClientIP & " GETBILL Case2 Part 2 paymgr Error1b " & objCGBRes.DataString)

                            ' A bill not found gets only "DONE,0". Any other error first sends the
                            ' error text and waits for one line before "DONE,1".
                            If objCGBRes.m_bNotFound Then

                                ' _iSendToAudit = 1 = send, _iSendToAudit = 0 = do not send

                                Me.SendData(objClientSocket, "DONE," & 0)


                            Else

                                Me.SendData(objClientSocket, objCGBRes.DataString & vbCrLf & vbNullChar)
                                objRes = Me.GetData(objClientSocket, vbLf, 20)

                                ' _iSendToAudit = 1 = send, _iSendToAudit = 0 = do not send
                                Me.SendData(objClientSocket, "DONE," & 1)
                            End If

                        End If

                        ' After a short pause, any trailing line is read just for logging. A
                        ' missing ACK is logged but changes no state.
                        Threading.Thread.Sleep(200)

                        If objClientSocket.Available > 0 Then
                            objRes = Me.GetData(objClientSocket, vbLf, 20)
                            If objRes.m_eStatus = EposComms.ClientSocket.TcpReply.StatusTypes.eData_OK Then
                                cLog.Log(m_szAppPath,
                                         cLog.eLogType.Comms,
                                         Me.ClientIP & " Client Socket Got 06 0d 0a For Code 22")
                            Else
                                cLog.Log(m_szAppPath,
                                         cLog.eLogType.Comms,
                                         Me.ClientIP & " Client Socket Failed To Get 06 0d 0a For Code 22")
                            End If
                        End If

                    Else
                        cLog.Log(m_szAppPath,
                                   cLog.eLogType.Comms,
                                   Me.ClientIP & " Client Socket Connect Failed paymgr")

                        ' If the reply cannot be delivered, the bill locked by the lookup is
                        ' released by its master ID.
                        Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)

                    End If

                    Me.Disconnect(objClientSocket)

                    Exit Select

                End If

            ' Sent with CRLF and a trailing null, then one CRLF-terminated line is read. Nothing
            ' is unlocked, since no bill was looked up.
            Case 99
                ' No Bill Ref Supplied, Send ERR,NO BILL REF SUPPLIED!!
                objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                bIsRes = Me.ConnectBack(objClientSocket, 500)

                If bIsRes Then

                    Me.SendData(objClientSocket, "ERR,NO BILL REF SUPPLIED" & vbCrLf & vbNullChar)
                    objRes = Me.GetData(objClientSocket, vbCrLf, 10)

                Else

                    cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               "Failed To Connect To: " & Me.ClientIP)

                End If

                Me.Disconnect(objClientSocket)

                Exit Select


            Case 1
                ' GETBILL Case 1, Send Error, NOT SUPPORTED!!
                objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                bIsRes = Me.ConnectBack(objClientSocket, 500)
                If bIsRes Then

                    Me.SendData(objClientSocket, "ERR,NOT SUPPORTED")
                    objRes = Me.GetData(objClientSocket, vbCrLf, 10)

                Else
                    cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " Client Socket Connect Failed")
                    ' Unlocks by bill number, the only key available here because no lookup ran.
                    Me.UnlockTransaction(lBillNumber)

                End If

                Me.Disconnect(objClientSocket)

                Exit Select


            Case 2

                ' Collect Cash Tab And Exit
                ' Send Over B Command
                ' Expect B,1/0[CRLF] Back, Where 1 = OK, 0 = Valid Tab But Cannot Print
                '                          Transaction Already Exists. A PAY Command Does Not After A CO Command
                'If Found & Collected OK
                '       Read Bill
                '       Send Over Response CRLF
                '           Read Response, Will Be ACK CRLF
                '           Send *DONE* CRLF


                If bPayManager Then
                    'PayMgr Aborted Close Tab.  Collect The Tab Now
                    objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)
                    ' The bPayManager collect lookup passes True as the third argument and forces
                    ' ePed, unlike the close-bill call.
                    objCGBRes = VerifoneGetBIll(Me.ClientIP, lBillNumber, True, iReceiptPrinterNo,
                                                iTableNumber, lBillID, szCurrentEmployee, bPayManager, bVatReq,
                                                iBillNoPos,
                                        String.Empty, eGetTrackOnly, cTransaction.eTrackType.ePed)

                    If objLastPacket IsNot Nothing AndAlso objCGBRes.BILLRef.Length > 0 Then
                        objLastPacket.m_szLastBillRef = objCGBRes.BILLRef
                    End If


                    If objCGBRes.m_bError = False Then

                        ' Set when the print connect-back fails so that the B exchange below is
                        ' skipped and the bill is not unlocked a second time.
                        Dim bAlreadyUnlocked As Boolean = False

                        If bGetBillText AndAlso objCGBRes.BillText.Length > 0 Then
                            'GETPRINTBILL 
                            'Print The Bill Before We Get The Bill Details
                            ' Try To Connect Back And Send Print Command.
                            ' If We Fail Then Unlock The Bill As Below
                            If ConnectBack(objClientSocket, 500) Then
                                ' OK

                                'S0000044DCCE
                                PayMgrPrintBill(objClientSocket, objCGBRes.BillText)


                            Else
                                ' From here the B command and bill delivery are skipped entirely.
                                bAlreadyUnlocked = True
                                'ERROR - CONNECTION BACK TO PRINT OF RECEIPT BEFORE CLOSEBILL FAILED!!
                                ' Assume PayManager Knocked Printing . Unlock The Tab And Don't Print The Bill!!

                                cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " Connect CallBack Fail To Send BillText Command")
                                Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)

                            End If

                            ' Closes the print connection so the same socket object can be
                            ' reconnected for the B command below.
                            Me.Disconnect(objClientSocket)


                        End If


                        If bAlreadyUnlocked = False Then
                            ' The B command goes on its own connection. Its reply line decides
                            ' whether the bill data is sent.
                            bIsRes = Me.ConnectBack(objClientSocket, 500)

                            If bIsRes Then

                                ' GETBILL 2, Send B Command
                                ' Expect B,1/0 And CRLF Back

                                Me.SendData(objClientSocket, "B" & vbCrLf)
                                Threading.Thread.Sleep(500)
                                objRes = Me.GetData(objClientSocket, vbLf, 20)

                            Else
                                ' Cannot Connect Back To PayManager To Send Response!!

                                cLog.Log(m_szAppPath,
                             cLog.eLogType.Comms,
                             Me.ClientIP & " Connect CallBack Fail To Send B Command")

                            End If

                            ' objRes is still Nothing here if the connect-back failed, because it
                            ' was initialised to Nothing and nothing else assigned it. That case
                            ' drops to the final Else below and unlocks.
                            Me.Disconnect(objClientSocket)

                            If objRes IsNot Nothing Then
                                If objRes.m_eStatus = EposComms.ClientSocket.TcpReply.StatusTypes.eData_OK Then

                                    ' Cash Tab Found And Collected

                                    objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                                    ' A third connection, on a new socket, carries the bill data
                                    ' itself.
                                    bIsRes = Me.ConnectBack(objClientSocket, 500)
                                    If bIsRes Then
                                        cLog.Log(m_szAppPath,
                                                       cLog.eLogType.Comms,
                                                       Me.ClientIP & " Client Socket Connecting Back2 To PED: " & objClientSocket.IPAddr & " On Port: " & objClientSocket.PortNo & " Cmd: " & objBuffer.DataArray(0))

                                        ' Send The Bill Ref To Start Off With
                                        Me.SendData(objClientSocket, objCGBRes.DataString & vbCrLf & vbNullChar)

                                        ' The pause before reading gives the far end time to
                                        ' produce its ACK line.
                                        Threading.Thread.Sleep(500)
                                        ' Send All The Amounts And Reasons
                                        ' Gets An ACK Back
                                        objRes = Me.GetData(objClientSocket, vbLf, 20)

                                        If objRes IsNot Nothing Then
                                            If objRes.m_eStatus = EposComms.ClientSocket.TcpReply.StatusTypes.eData_OK Then
                                                cLog.Log(m_szAppPath,
                                        cLog.eLogType.Comms,
                                        Me.ClientIP & " GETBILL Case2 Reply Hex: " & Me.ResponseHex(objRes.ReplyString))


                                                ' Anything other than exactly ACK followed by CRLF
                                                ' unlocks the bill. "DONE" is still sent afterwards.
                                                If objRes.ReplyString <> (ChrW(6) & vbCrLf) Then
                                                    ' Expecting ACK and CRLF
                                                    cLog.Log(m_szAppPath,
                                                       cLog.eLogType.Comms,
                                                       Me.ClientIP & " GETBILL Case2 Unexpected paymgr response: " & objRes.ReplyString)
                                                    Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)


                                                End If

                                            Else
                                                cLog.Log(m_szAppPath,
                                                   cLog.eLogType.Comms,
                                                   Me.ClientIP & " GETBILL Case2 Part 2 paymgr Packet Error: " & CInt(objRes.m_eStatus))
                                                Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)


                                            End If

                                            Me.SendData(objClientSocket, "DONE" & vbCrLf)

                                            Threading.Thread.Sleep(500)

                                            ' A trailing line, if present, is read and discarded
                                            ' so the exchange ends cleanly before Disconnect.
                                            If objClientSocket.Available > 0 Then
                                                objRes = Me.GetData(objClientSocket, vbLf, 20)
                                            End If


                                        Else
                                            cLog.Log(m_szAppPath,
                                                        cLog.eLogType.Comms,
                                                        Me.ClientIP & " Client Socket GetReply Failed paymgr 2a: objRes NULL")
                                            Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)

                                        End If

                                    Else
                                        ' Reached when the connect-back for the bill data fails.
                                        ' The logged status is the earlier B reply's, and the bill
                                        ' is unlocked.
                                        cLog.Log(m_szAppPath,
                                                    cLog.eLogType.Comms,
                                                    Me.ClientIP & " Client Socket GetReply Failed paymgr 2:" & objRes.m_eStatus)
                                        Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)

                                    End If

                                    Me.Disconnect(objClientSocket)

                                Else
                                    ' PayManage GETBILL2 Failed To Find Tab
                                    ' Return Error
                                    cLog.Log(m_szAppPath,
                                                   cLog.eLogType.Comms,
                                                   Me.ClientIP & " Client Socket GetReply Failed paymgr 2:" & objRes.m_eStatus)
                                    ' The B reply arrived but its status was not OK, so the
                                    ' collect is abandoned and the bill released.
                                    Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)


                                End If

                            Else
                                ' No Reply??
                                cLog.Log(m_szAppPath,
                                                    cLog.eLogType.Comms,
                                                    Me.ClientIP & " Client Socket GetReply Failed paymgr 2b: objRes NULL")
                                Me.UnlockTransaction(objCGBRes.m_lTrackMasterID)

                            End If
                        End If

                    Else

                        cLog.Log(m_szAppPath,
                                    cLog.eLogType.Comms,
                                    Me.ClientIP & " GETBILL Case2 Part 2 paymgr Error1a " & objCGBRes.DataString)


                        ' The lookup failed, so the error goes back on the socket made before the
                        ' lookup. That socket has not been connected in this branch.
                        bIsRes = Me.ConnectBack(objClientSocket, 500)

                        If bIsRes Then

                            If objCGBRes.m_bNotFound Then
                                ' _iSendToAudit = 1 = send, _iSendToAudit = 0 = do not send
                                Me.SendData(objClientSocket, "DONE," & 0)

                            Else
                                ' Unlike the close path, this terminator includes CRLF, and one
                                ' extra pending line is drained before "DONE,1".
                                Me.SendData(objClientSocket, objCGBRes.DataString & vbCrLf & vbNullChar)
                                objRes = Me.GetData(objClientSocket, vbLf, 20)

                                ' Might get another one
                                ' We only waiting for the *DONE*
                                ' 20131212 handle extra bill context ack we do not need
                                If objClientSocket.Available > 0 Then
                                    objRes = Me.GetData(objClientSocket, vbLf, 20)
                                End If

                                ' _iSendToAudit = 1 = send, _iSendToAudit = 0 = do not send
                                Me.SendData(objClientSocket, "DONE," & 1 & vbCrLf)

                            End If

                        End If

                        Me.Disconnect(objClientSocket)

                    End If

                Else


                    ' Without bPayManager, the collect lookup does not request VAT and forces
                    ' ePed.
                    objCGBRes = VerifoneGetBIll(Me.ClientIP, lBillNumber, True, iReceiptPrinterNo,
                                                iTableNumber, lBillID, szCurrentEmployee, bPayManager, False,
                                                iBillNoPos,
                                        String.Empty, eGetTrackOnly, cTransaction.eTrackType.ePed)


                    objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                    bIsRes = Me.ConnectBack(objClientSocket, 500)

                    If bIsRes Then

                        ' The bill data is sent with no CRLF or null terminator appended, unlike
                        ' the bPayManager paths.
                        Me.SendData(objClientSocket, objCGBRes.DataString)

                        cLog.Log(m_szAppPath,
                          cLog.eLogType.Comms,
                          Me.ClientIP & " ClientSocket Sent: " & objCGBRes.DataString)

                        ' WAIT FOR ASSUMED ACK
                        objRes = objClientSocket.GetReply2(vbCrLf, 1, 10)

                        If objRes.m_eStatus <> EposComms.ClientSocket.TcpReply.StatusTypes.eData_OK Then
                            cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " GETBILL Case2 Part 1 Packet Error: " & CInt(objRes.m_eStatus))

                        Else
                            ' WAIT FOR B,0/1 response
                            ' Expect B,1/0 And CRLF Back

                            cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " GETBILL Case2 Part 1 Return: " & objRes.ReplyString & " Remain Bytes = " & objClientSocket.Available & " Got Bytes = " & objRes.m_lBytesRecieved)


                            ' Waits up to the given limit for the B line. If nothing arrives, it
                            ' is only logged and the bill stays locked.
                            If objClientSocket.WaitForData(1.5) > 0 Then

                                objRes = objClientSocket.GetReply2(vbCrLf, 1, 10)

                                cLog.Log(m_szAppPath,
                                     cLog.eLogType.Comms,
                                     Me.ClientIP & " GETBILL Case2 Part 2 Return: " & objRes.ReplyString)

                                If objRes.m_eStatus = EposComms.ClientSocket.TcpReply.StatusTypes.eData_OK Then

                                    Dim objLFResultCode2 As New ciLinkResRec With {.ResultType = ciLinkResRec.eResultRecordType.ePosLinkBillMgr1}

                                    ' Decodes the B reply into a result code. Any non-zero code
                                    ' releases the bill by bill number, and a code of 0 leaves it
                                    ' locked.
                                    objLFResultCode2.DecodeGetBillReply(objRes.ReplyString)

                                    ' the next packet should be
                                    ' B,0 or B,1
                                    ' 1 = go ahead and collect
                                    ' 0 = duplicate (already collected)


                                    If objLFResultCode2.ResultCode <> 0 Then
                                        Me.UnlockTransaction(lBillNumber)

                                    End If
                                Else
                                    cLog.Log(m_szAppPath,
                                     cLog.eLogType.Comms,
                                     Me.ClientIP & " GETBILL Case2 Part 2 Packet Error: " & CInt(objRes.m_eStatus))

                                End If

                            Else
                                cLog.Log(m_szAppPath,
                                     cLog.eLogType.Comms,
                                     Me.ClientIP & " GETBILL Case2 Part 2 NO MORE DATA")

                            End If

                        End If

                    Else
                        cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " Client Socket Connect Failed")
                        ' Connect-back failure here unlocks by bill number, not by the lookup's
                        ' master ID.
                        Me.UnlockTransaction(lBillNumber)

                    End If

                    Me.Disconnect(objClientSocket)

                End If

            Case 3

                If bPayManager Then 'Send the Printer Command over the supplied Printer!!

                    objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                    ' The bPayManager print path collects with True and, when there is bill text,
                    ' prints it with PayMgrPrintBill on a connect-back. Empty text prints nothing.
                    objCGBRes = VerifoneGetBIll(Me.ClientIP, lBillNumber, True, iReceiptPrinterNo,
                                                iTableNumber, lBillID, szCurrentEmployee, bPayManager, False,
                                                iBillNoPos,
                                        String.Empty, eGetTrackOnly, cTransaction.eTrackType.ePed)


                    If objCGBRes.m_bError = False Then


                        If objCGBRes.BillText.Length > 0 Then
                            ' Try To Connect Back And Send Print Command.
                            If Me.ConnectBack(objClientSocket, 500) Then

                                'S0000044D
                                ' PAYMGR PRINTERMODE
                                PayMgrPrintBill(objClientSocket, objCGBRes.BillText)

                            End If

                            Me.Disconnect(objClientSocket)
                        End If

                    Else
                        cLog.Log(m_szAppPath,
                                   cLog.eLogType.Comms,
                                   Me.ClientIP & " GETBILL Case3 Part 2 paymgr Error1 " & objCGBRes.DataString)


                        ' The error path replaces the socket with a new one before connecting back
                        ' to deliver the error text and "DONE".
                        objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                        ' CONNECT BACK AND SEND ERROR
                        bIsRes = Me.ConnectBack(objClientSocket, 500)

                        If bIsRes Then

                            Me.SendData(objClientSocket, objCGBRes.DataString & vbCrLf & vbNullChar)
                            objRes = Me.GetData(objClientSocket, vbLf, 20)
                            Me.SendData(objClientSocket, "DONE" & vbCrLf)

                        Else
                            cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               "Failed To Connect To: " & Me.ClientIP)

                        End If

                        Me.Disconnect(objClientSocket)

                    End If

                    ' Runs on every bPayManager print outcome, success or error. The Exit Select
                    ' then skips the non-PayManager printing below.
                    Me.UnlockTransaction(lBillNumber)

                    Exit Select

                End If


                objCGBRes = VerifoneGetBIll(Me.ClientIP, lBillNumber, True, iReceiptPrinterNo,
                                                iTableNumber, lBillID, szCurrentEmployee, bPayManager, False,
                                                iBillNoPos,
                                        String.Empty, eGetTrackOnly, cTransaction.eTrackType.ePed)

                objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                bIsRes = Me.ConnectBack(objClientSocket, 500)
                If bIsRes Then

                    ' Collect And Reprint A Tab 
                    ' Send "P" Command
                    ' Expect ACK Back
                    ' Send Lines Of Mixed Data
                    ' Send DONE
                    ' Expect ACK Back

                    If Me.SendData(objClientSocket, "P") Then

                        objRes = Me.GetData(objClientSocket, vbCrLf, 10)

                        Me.SendBillText(objClientSocket, objCGBRes.BillText)

                        If Me.SendData(objClientSocket, "DONE") Then

                            ' Wait For An ACK
                            objRes = Me.GetData(objClientSocket, vbCrLf, 10)
                            Threading.Thread.Sleep(0)


                        Else
                            ' Fail

                            Threading.Thread.Sleep(0)

                        End If

                        Threading.Thread.Sleep(0)

                    End If

                Else
                    cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " Client Socket Connect Failed")
                    Me.UnlockTransaction(lBillNumber)


                End If

                ' The bill data is sent on a second connection regardless of how the first went.
                ' Each failed connect-back calls UnlockTransaction.
                Me.Disconnect(objClientSocket)

                ' AND DO IT AGAIN!!
                bIsRes = Me.ConnectBack(objClientSocket, 500)
                If bIsRes Then

                    cLog.Log(m_szAppPath,
                              cLog.eLogType.Comms,
                              Me.ClientIP & " ClientSocket Sent: " & objCGBRes.DataString)


                    ' Sent without a terminator, then one CRLF-terminated reply is read.
                    Me.SendData(objClientSocket, objCGBRes.DataString)
                    objRes = GetData(objClientSocket, vbCrLf, 10)

                Else
                    ' Fail
                    cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " Client Socket Connect Failed")
                    Me.UnlockTransaction(lBillNumber)

                End If

                Me.Disconnect(objClientSocket)

            Case 4


                ' Uses the same "P" print exchange as code 3 but looks the bill up with False as
                ' the third argument. It does not send the bill data afterwards.
                objCGBRes = VerifoneGetBIll(Me.ClientIP, lBillNumber, False, iReceiptPrinterNo,
                                            iTableNumber, lBillID, szCurrentEmployee, bPayManager, False,
                                            iBillNoPos,
                                        String.Empty, eGetTrackOnly, cTransaction.eTrackType.ePed)

                objClientSocket = New EposComms.ClientSocket(25000, Me.ClientIP)

                bIsRes = Me.ConnectBack(objClientSocket, 500)
                If bIsRes Then

                    If Me.SendData(objClientSocket, "P") Then

                        objRes = GetData(objClientSocket, vbCrLf, 10)

                        Me.SendBillText(objClientSocket, objCGBRes.BillText)

                        If Me.SendData(objClientSocket, "DONE" & vbCrLf) Then

                            objRes = GetData(objClientSocket, vbCrLf, 10)

                            'LINE ITEM PRINTMODE

                        End If

                    End If

                Else
                    cLog.Log(m_szAppPath,
                               cLog.eLogType.Comms,
                               Me.ClientIP & " Client Socket Connect Failed")
                    ' Unlocks by bill number when the print connection cannot be made.
                    Me.UnlockTransaction(lBillNumber)

                End If

                Me.Disconnect(objClientSocket)

            ' Also catches code 0, which results from a missing or unparsable code field or an
            ' unrecognised bPayManager command.
            Case Else
                ' UNKNOWN
                cLog.Log(m_szAppPath,
                                cLog.eLogType.Comms,
                                Me.ClientIP & " Unknown Code For GETBILL: " & bReceipt)


        End Select

    End Sub


    ''' <summary>
    ''' Returns the last stored reference for a client address, or an empty string when none is
    ''' stored. The read takes m_objTransLock, the lock guarding m_arrLastTransRef, so it does not
    ''' overlap other code holding that lock.
    ''' </summary>
    Public Function GetTransRef(ByVal szClientIP As String) As String

        Dim szResult As String = String.Empty

        SyncLock m_objTransLock

            If m_arrLastTransRef.ContainsKey(szClientIP) Then
                szResult = m_arrLastTransRef(szClientIP)
            End If

        End SyncLock

        Return szResult

    End Function

End Class
