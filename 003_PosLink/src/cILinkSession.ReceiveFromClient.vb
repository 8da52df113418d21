' Handles one inbound link connection. DoWorkiLink reads a single packet, screens repeated
' BILLRESULT packets against the last packet stored for the client IP, hands the packet to
' ProcessBuffer, then closes the connection and raises OnThreadComplete. ProcessBuffer dispatches
' on the job code to bill-list, get-bill, close-bill, result, waiter, receipt and PAYSENSE
' handlers. It replies on the same connection or connects back to the client on a fixed port.
' Per-terminal state lives in cVxTerminalTracker entries that GetVXRecord creates on demand, keyed
' by IP or terminal ID; they carry the locked TrackMasterID, bill position, bill reference,
' employee code and receipt text from one request to a later one. A lock or result request
' therefore has to come before the receipt, close or VAT-receipt request that reads the same
' tracker.
Imports EposDatabase
Imports EposDatabase.cLog
Imports EposDatabase.cLog.eLogType
Imports EposComms
Imports EposComms.ClientSocket
Imports EposComms.ClientSocket.TcpReply
Imports EposDatabase.cUniqueNumber
Imports System.Xml.Serialization
Imports EposDatabase.cBankAccount
Imports EposDatabase.cJobAuthorise
Imports EposDatabase.cPrinters
Imports EposDatabase.cTransaction
Imports System.Threading
Imports System.Reflection.Assembly

Partial Public Class cILinkSession

#Region "Declarations"

#End Region

#Region "Receive From Client"

    ''' <summary>
    ''' Handles one decoded packet per call. As DoWorkiLink calls it, bIgnore is true only for a
    ''' repeated BILLRESULT, so result jobs skip their processing but still send their
    ''' acknowledgements. Each job reads fixed DataArray positions, so the packet must carry at
    ''' least that many fields.
    ''' </summary>
    Private Sub ProcessBuffer(objBuffer As ciLinkDataBuffer, objLastPacket As cLastPacket, bIgnore As Boolean)
        Dim iResultID As Integer
        Dim iError As Integer = 200
        Dim objThisClient As ClientSocket
        Dim eType As eTrackType = eTrackType.ePos
        Dim szPosBillID As String
        Dim iBillPos As Integer
        Dim lTrackID As Long
        Dim iClerkID As Long
        Dim objResult As cGetBillResult
        Dim objThisTerminal As cVxTerminalTracker
        Dim bOK As Boolean
        Dim arrData() As String


        Select Case objBuffer.JobCode
            Case ciLinkDataBuffer.enumJob.PAYMGRBILLLIST
                ' PAYMGRBILLLIST and GETBILLLIST share DoGetBillList and differ only in the flag
                ' passed.
                DoGetBillList(objBuffer, True, ClientIP)

            Case ciLinkDataBuffer.enumJob.PAYMGRGETBILL
                ' The employee code comes from the tracker for this client IP, which WAITER fills
                ' in; with no earlier WAITER from this IP the tracker is newly made here.
                objThisTerminal = GetVXRecord(ClientIP)
                DoGetBillProc(objBuffer, m_iBillManagerPrinterNo, iError, True, objThisTerminal.EmployeeCode, objLastPacket)

            Case ciLinkDataBuffer.enumJob.PAYMGRCLOSEBILL
                ' In the lodge path the terminal and bill come from the packet, and replies go out
                ' on a new connection back to the client rather than over the current session.
                If Me.FromPayMgrBillLodge = True Then

                    cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, "PAYMGRCLOSEBILL - FromPayMgrBillLodge")

                    ' DataArray(4) is the terminal key and DataArray(2) the bill ID that
                    ' GetOriginalBillID parses.
                    Dim szTerminal As String = objBuffer.DataArray(4)


                    szPosBillID = objBuffer.DataArray(2)
                    ' GetOriginalBillID strips the type prefix and split-letter suffix from
                    ' szPosBillID in place, so the CANCELBILL line and tracker reference below use
                    ' the stripped ID; for example T123B gives ePos, ID 123 and bill position 2.
                    lTrackID = GetOriginalBillID(eType, szPosBillID, iBillPos)

                    objThisTerminal = GetVXRecord(szTerminal)
                    ' Releases the bill this terminal held from an earlier request before the
                    ' tracker is cleared, so the earlier bill is not left locked when the terminal
                    ' asks for another.
                    If objThisTerminal.TrackMasterID > 0 Then
                        UnlockTransaction(objThisTerminal.TrackMasterID)
                    End If
                    objThisTerminal.TrackMasterID = 0
                    objThisTerminal.BillPos = 0
                    objThisTerminal.BillReference = ""

                    ' The raw DataArray(2) is passed here alongside the stripped ID, lTrackID and
                    ' iBillPos from GetOriginalBillID.
                    objResult = VerifoneGetBIll(szTerminal, iClerkID, True, _
                    m_iBillManagerPrinterNo, iResultID, lTrackID, "", True, True, iBillPos, _
                    objBuffer.DataArray(2), eType, eTrackType.eNone)

                    ' A bill that is not found gets no reply at all; any other error is reported
                    ' to the terminal as an S line.
                    If objResult.m_bNotFound = False Then
                        ' Connects back to the client IP on port 29000 with 100 passed to
                        ' ConnectBack; if that fails nothing is sent.
                        objThisClient = New ClientSocket(29000, ClientIP)
                        If ConnectBack(objThisClient, 100) Then
                            If objResult.m_bError Then
                                If SendData(objThisClient, "S," & szTerminal & "," & objResult.DataString & vbCrLf) Then
                                    Dim objReply As ClientSocket.TcpReply = GetData(objThisClient, vbLf, 10)
                                    If objReply.m_eStatus <> StatusTypes.NoError Then
                                        ' Give up!
                                    End If
                                End If
                            Else

                                bOK = True
                                ' CANCELBILL is sent with the stripped bill ID, and its reply
                                ' decides whether the bill is handed to the terminal.
                                If SendData(objThisClient, "CANCELBILL," & szPosBillID & vbCrLf) Then
                                    Dim objReply As ClientSocket.TcpReply = GetData(objThisClient, vbLf, 10)
                                    If objReply.m_eStatus <> StatusTypes.NoError Then
                                        ' Give up!
                                        bOK = False
                                    Else
                                        ' check if Bill already being Printed
                                        arrData = objReply.ReplyString.Split(",")
                                        ' Only a reply with at least 22 comma fields is inspected;
                                        ' -77 in the first field means the bill is already in
                                        ' payment, and the terminal is told so instead of
                                        ' receiving the bill.
                                        If arrData.Length >= 22 Then
                                            Select Case arrData(0)
                                                Case "-77"
                                                    bOK = False
                                                    If SendData(objThisClient, "S," & szTerminal & ",ALREADY IN PAYMENT" & vbCrLf) Then
                                                        objReply = GetData(objThisClient, vbLf, 10)
                                                        If objReply.m_eStatus <> StatusTypes.NoError Then
                                                            ' Give up!
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    End If
                                Else
                                    bOK = False
                                End If
                                ' Only on success does the tracker record the bill, so later
                                ' result processing finds this TrackMasterID and position; the
                                ' get-bill DataString is then sent as the bill data.
                                If bOK Then

                                    objThisTerminal.TrackMasterID = objResult.m_lTrackMasterID
                                    objThisTerminal.BillPos = objResult.m_iBillPos
                                    objThisTerminal.BillReference = szPosBillID

                                    If SendData(objThisClient, objResult.DataString & vbCrLf) Then
                                        Dim objReply As ClientSocket.TcpReply = GetData(objThisClient, vbLf, 10)
                                        If objReply.m_eStatus <> StatusTypes.NoError Then
                                        End If
                                    End If
                                Else
                                    ' Any failure after the get-bill call, including a failed
                                    ' CANCELBILL send or reply, releases the track it returned.
                                    UnlockTransaction(objResult.m_lTrackMasterID)
                                End If

                            End If
                            ' The connect-back socket is closed on both the error and success
                            ' paths.
                            Disconnect(objThisClient)
                        Else
                            'No Connection
                        End If
                    End If

                Else

                    'Just Close BilL
                    objThisTerminal = GetVXRecord(ClientIP)
                    DoGetBillProc(objBuffer, m_iBillManagerPrinterNo, iError, True, objThisTerminal.EmployeeCode, objLastPacket)

                End If


            Case ciLinkDataBuffer.enumJob.PAYMGRGETPRINTBILL
                objThisTerminal = GetVXRecord(ClientIP)
                DoGetBillProc(objBuffer, m_iBillManagerPrinterNo, iError, True, objThisTerminal.EmployeeCode, objLastPacket)

            Case ciLinkDataBuffer.enumJob.PAYMGRRESULT
                ' The result is acknowledged before it is processed, and DONE is sent after,
                ' whether or not it was skipped as a duplicate.
                SendReply(Chr(6), False)
                If bIgnore = False Then

                    Dim objResponse As cProcessBillResult = ProcessBillResult(ciLinkResRec.eResultRecordType.ePosLinkBillMgrPayMgr, objBuffer.DataString)
                    objThisTerminal = GetVXRecord(ClientIP)
                    ' The receipt text is stored on this IP's tracker, where a later
                    ' PAYMGRRESULTGETVATRECEIPT reads it.
                    objThisTerminal.ReceiptText = objResponse.m_szReceiptText

                End If
                SendWaitForAck("DONE")

                ' Vatreceipt sent as normal so will get a
                ' PAYMGRRESULTGETVATRECEIPT when pressed.

            Case ciLinkDataBuffer.enumJob.PAYMGRPRINTBILL
                objThisTerminal = GetVXRecord(ClientIP)
                DoGetBillProc(objBuffer, m_iBillManagerPrinterNo, iError, True, objThisTerminal.EmployeeCode, objLastPacket)

            Case ciLinkDataBuffer.enumJob.PAYMGRRESULTGETVATRECEIPT

                If Me.FromPayMgrBillLodge = True Then
                    cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, "PAYMGRRESULTGETVATRECEIPT - FromPayMgrBillLodge")

                    ' DataArray(3) names the terminal whose stored receipt text is sent as a P
                    ' line to port 29000 on the client; the reply is read up to CrLf.
                    Dim szTerminalFromBill As String = objBuffer.DataArray(3)

                    objThisTerminal = GetVXRecord(szTerminalFromBill)

                    objThisClient = New ClientSocket(29000, ClientIP)

                    Dim bSendOK As Boolean = Me.ConnectBack(objThisClient, 100)

                    If bSendOK = True Then
                        ' Unlike the S and CANCELBILL lines, no CrLf is appended after the receipt
                        ' text.
                        If SendData(objThisClient, "P," & szTerminalFromBill & "," & objThisTerminal.ReceiptText) Then
                            Dim objReply As ClientSocket.TcpReply = GetData(objThisClient, vbCrLf, 10)
                            If objReply.m_eStatus <> StatusTypes.NoError Then
                                ' Give up!
                            End If
                        End If
                        Disconnect(objThisClient)
                    End If
                Else

                    SendReply(Chr(6), False)
                    objThisTerminal = GetVXRecord(ClientIP)
                    ' Nothing is printed, and no DONE is sent, when this IP's tracker holds no
                    ' receipt text, for example when no PAYMGRRESULT arrived first.
                    If objThisTerminal.ReceiptText.Length > 0 Then

                        ' DONE goes back on the current session before connecting to port 25000,
                        ' with 500 passed to ConnectBack.
                        objThisClient = New ClientSocket(25000, ClientIP)
                        ' Send Done back and then connect to the Printer Service
                        SendWaitForAck("DONE")

                        If ConnectBack(objThisClient, 500) Then
                            PayMgrPrintBill(objThisClient, objThisTerminal.ReceiptText)
                        Else
                            cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, "PayMgrPrintBill - Failed To Connect To: " & ClientIP & " #2")
                        End If

                        ' Disconnect runs whether or not ConnectBack succeeded.
                        Disconnect(objThisClient)

                    End If

                End If


            Case ciLinkDataBuffer.enumJob.BILLRESULT
                If bIgnore = False Then
                    ' Unlike PAYMGRRESULT, BILLRESULT is processed before it is acknowledged, and
                    ' its receipt text is not kept on a tracker.
                    Dim objResponse As cProcessBillResult = ProcessBillResult(ciLinkResRec.eResultRecordType.ePosLinkBillMgr1, objBuffer.DataString)
                End If
                SendReply(Chr(6), True)
            Case ciLinkDataBuffer.enumJob.GETBILL
                ' GETBILL passes an empty employee code and False, where the pay-manager jobs pass
                ' True and the tracker's code.
                DoGetBillProc(objBuffer, m_iBillManagerPrinterNo, iError, False, "", objLastPacket)

            Case ciLinkDataBuffer.enumJob.GETBILLLIST
                DoGetBillList(objBuffer, False, ClientIP)


            Case ciLinkDataBuffer.enumJob.WAITER

                Dim szClientIP As String = ClientIP

                Dim objWaiterThisTerminal As cVxTerminalTracker = Nothing
                Dim objWaiterThisPrinter As ClientSocket = Nothing


                If Me.FromPayMgrBillLodge = True Then

                    cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, "WAITER - FromPayMgrBillLodge")

                    ' The lodge path stores the employee code on the named terminal's tracker and
                    ' always answers INVALID without looking up a clerk.
                    Dim szTerminal As String = objBuffer.DataArray(3)
                    objWaiterThisTerminal = GetVXRecord(szTerminal)
                    objWaiterThisTerminal.EmployeeCode = objBuffer.DataArray(1)

                    SendReply("WAITER," & objWaiterThisTerminal.EmployeeCode & ",INVALID," & szTerminal, True)

                Else

                    SendReply(Chr(6), False)
                    objWaiterThisTerminal = GetVXRecord(szClientIP)
                    ' The code is stored before validation, so the tracker keeps it even when the
                    ' status comes back INVALID.
                    objWaiterThisTerminal.EmployeeCode = objBuffer.DataArray(1)

                    Dim szStatus As String = "INVALID"
                    ' An empty code stays INVALID. A ClerkID already on the tracker gives VALID
                    ' without looking up the new code; otherwise the sign-on code is tried first,
                    ' then the swipe-card code, and the first match sets ClerkID.
                    If objWaiterThisTerminal.EmployeeCode.Length > 0 Then

                        Dim cClerk As New EposDatabase.cClerk()
                        If objWaiterThisTerminal.ClerkID < 1 Then
                            If objWaiterThisTerminal.ClerkID < 1 Then
                                'get user by sign on code
                                Dim cRec As EposDatabase.cClerkRec = cClerk.FindClerkBySignOnCode(objWaiterThisTerminal.EmployeeCodeAsLong)
                                If cRec IsNot Nothing Then
                                    objWaiterThisTerminal.ClerkID = cRec.ClerkID
                                    szStatus = "VALID"
                                End If
                            End If
                            If objWaiterThisTerminal.ClerkID < 1 Then
                                'get user by swipe code
                                Dim cRec As EposDatabase.cClerkRec = cClerk.FindClerkBySwipeCardCode(objWaiterThisTerminal.EmployeeCode)
                                If cRec IsNot Nothing Then
                                    objWaiterThisTerminal.ClerkID = cRec.ClerkID
                                    szStatus = "VALID"
                                End If
                            End If
                        Else
                            szStatus = "VALID"
                        End If

                    End If

                    ' The status goes to port 25000 on the client IP as WAITER,code,,ip,status
                    ' followed by CrLf and a null character.
                    objWaiterThisPrinter = New ClientSocket(25000, szClientIP)
                    ' Send Done back and then connect to the Printer Service

                    If ConnectBack(objWaiterThisPrinter, 500) Then

                        If SendData(objWaiterThisPrinter, "WAITER," & objWaiterThisTerminal.EmployeeCode & ",," & szClientIP & "," & szStatus & vbCrLf & vbNullChar) Then
                            Dim objReply As ClientSocket.TcpReply = GetData(objWaiterThisPrinter, vbCrLf, 10)
                            If objReply.m_eStatus <> StatusTypes.NoError Then
                                ' Give up!
                            End If
                            ' A second bare DONE is sent only if the DONE line went through;
                            ' neither send waits for a reply.
                            If SendData(objWaiterThisPrinter, "DONE" & vbCrLf) = True Then
                                SendData(objWaiterThisPrinter, "DONE")
                            End If
                        End If
                        Disconnect(objWaiterThisPrinter)


                    Else
                        cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, "Failed To Connect To: " & ClientIP)
                    End If

                End If


            Case ciLinkDataBuffer.enumJob.PAYSENSE_REMOTESTATIONLOCK
                ' DataArray(1) is the terminal ID, DataArray(2) the bill reference and
                ' DataArray(3) the employee code; True asks PaySenseGetBill to lock the bill for
                ' this ECR.
                Dim objResult2 As cGetBillResult = PaySenseGetBill(objBuffer.DataArray(1), objBuffer.DataArray(2), True, m_iBillManagerPrinterNo, objBuffer.DataArray(3))

                Dim szPSReply As String = ""

                Dim objPayPalThisTerminal As cVxTerminalTracker = GetVXRecord(objBuffer.DataArray(1))

                If objResult2.m_bError = False Then
                    ' The printed bill text is kept on the tracker keyed by the terminal ID, where
                    ' PAYSENSE_GETRECEIPT reads it.
                    objPayPalThisTerminal.ReceiptText = objResult2.BillText
                    Dim lTrackMasterID2 As Long = objResult2.m_lTrackMasterID
                    ' Reply fields, each ended by Chr(4), are status 0 or 1, message, amount,
                    ' currency, TrackMasterID and bill position; on success the message field is
                    ' empty, since PaySenseGetBill sets DataString only when a check fails.
                    szPSReply = "0" & Chr(4) & objResult2.DataString & Chr(4) & CStr(objResult2.m_dValue) & Chr(4) & objResult2.Currency & Chr(4) & CStr(objResult2.m_lTrackMasterID) & Chr(4) & CStr(objResult2.m_iBillPos) & Chr(4)
                Else
                    szPSReply = "1" & Chr(4) & objResult2.DataString & Chr(4) & CStr(objResult2.m_dValue) & Chr(4) & objResult2.Currency & Chr(4) & CStr(objResult2.m_lTrackMasterID) & Chr(4) & CStr(objResult2.m_iBillPos) & Chr(4)

                End If

                SendReply(szPSReply, True)

            Case ciLinkDataBuffer.enumJob.PAYSENSE_APPBOOT
                ' The reply opens with PEDS and Chr(5), then one record per matching device, each
                ' ended by Chr(5); if the table cannot be opened only the opening is sent.
                Dim szPSReply As String = "PEDS" & Chr(5)
                Dim cRecordset As New EposDatabase.cEFTDevices
                Dim arrDevices As New ArrayList
                Dim iDeviceCount As Integer = 0

                If cRecordset.Open("Select * From EFTDevices", False) Then
                    While cRecordset.EOF = False
                        Dim objDevice As New EposDatabase.cEFTDeviceRec
                        objDevice.InitFromDatabase(cRecordset)

                        ' Only devices on the ePaySense system with the ePayPoint terminal type
                        ' are listed; DevicePOS counts listed devices from 0, so unlisted rows
                        ' leave no gaps.
                        If objDevice.m_eEftSystem = EposDatabase.cEFTDevices.eEFTSystem.ePaySense AndAlso objDevice.PaySenseTerminalType = EposDatabase.cEFTDevices.ePaySenseTerminalType.ePayPoint Then
                            Dim szDevice As String = String.Empty

                            Dim iEFTNo As Integer = objDevice.m_EFTNo
                            Dim objPaySense As New cPayScenseRecord
                            objPaySense.ReportType = cPayScenseRecord.eNumReportType.eRegisterForPAT
                            objPaySense.TerminalID = objDevice.TerminalID
                            objPaySense.TerminalType = objDevice.PaySenseTerminalType
                            objPaySense.CommsType = objDevice.CommsType
                            objPaySense.TillIP = m_objThisEcr.IPAddress
                            objPaySense.DevicePOS = iDeviceCount
                            objPaySense.EftDeviceNo = objDevice.m_EFTNo
                            ' A PortNo of 0 means a port derived from the EFT number, so EFT
                            ' number 3 gives 18103; any other PortNo is used as stored.
                            Dim iPort As Integer = iEFTNo + 18100
                            If objDevice.PortNo = 0 Then
                                objPaySense.PortNo = iPort
                            Else
                                objPaySense.PortNo = objDevice.PortNo
                            End If

                            szDevice = objPaySense.SendString()
                            ' Line feeds are removed so a record cannot break the Chr(5)-separated
                            ' list.
                            szDevice = szDevice.Replace(vbLf, String.Empty)
                            szPSReply &= szDevice
                            szPSReply &= Chr(5)

                            iDeviceCount += 1
                        End If

                        cRecordset.MoveNext()
                    End While
                End If
                cRecordset.Close()

                SendReply(szPSReply, True)

            Case ciLinkDataBuffer.enumJob.PAYSENSE_REMOTESTATIONUNLOCK
                ' Same status-first layout as the lock reply, but with only message, TrackMasterID
                ' and bill position, and no Chr(4) after the last field.
                Dim objResult2 As cGetBillResult = PaySenseUnlockBill(objBuffer.DataArray(1), objBuffer.DataArray(2))

                Dim szPSReply As String = ""

                If objResult2.m_bError = False Then
                    szPSReply = "0" & Chr(4) & objResult2.DataString & Chr(4) & CStr(objResult2.m_lTrackMasterID) & Chr(4) & CStr(objResult2.m_iBillPos)
                Else
                    szPSReply = "1" & Chr(4) & objResult2.DataString & Chr(4) & CStr(objResult2.m_lTrackMasterID) & Chr(4) & CStr(objResult2.m_iBillPos)
                End If

                SendReply(szPSReply, True)

            Case ciLinkDataBuffer.enumJob.PAYSENSE_GETREMOTESTATIONLIST
                Dim objListResult As cPaySenseGetBillListResult = PaySenseGetBillList(objBuffer.DataArray(1))
                Dim szResult As String = String.Empty
                If objListResult.m_bError = False Then
                    ' Header fields are status and error text, each ended by Chr(4), then Chr(5);
                    ' each bill line that follows is ended by Chr(4) and Chr(5).
                    szResult = "0" & Chr(4) & objListResult.m_szError & Chr(4) & Chr(5)
                Else
                    szResult = "1" & Chr(4) & objListResult.m_szError & Chr(4) & Chr(5)
                End If

                If objListResult.m_arrBills IsNot Nothing AndAlso objListResult.m_arrBills.Count > 0 Then
                    For Each Bill As cBillItem In objListResult.m_arrBills
                        For Each Line As String In Bill.PaySenseLines
                            szResult &= Line & Chr(4) & Chr(5)
                        Next
                    Next
                End If

                SendReply(szResult, True)

            Case ciLinkDataBuffer.enumJob.PAYSENSE_REMOTESTATIONOUTCOME
                ' Segments are split on Chr(5); index 0 is decoded as the header and the rest as
                ' detail lines. Empty segments are skipped but still count, so an empty first
                ' segment means no header is decoded.
                Dim arrDetail() As String = objBuffer.DataString.Split(Chr(5))
                Dim szDetail As String
                Dim objPSEFTResult As New cPaySenseEFTResult
                For i As Integer = 0 To arrDetail.Length - 1
                    szDetail = arrDetail(i)
                    If szDetail.Length > 0 AndAlso szDetail IsNot Nothing Then
                        If i = 0 Then
                            objPSEFTResult.DecodeHeader(szDetail)
                        Else
                            objPSEFTResult.DecodeDetail(szDetail)
                        End If
                    End If
                Next
                ProcessPaySenseBillResult(objPSEFTResult)

                Dim szPSReply As String = String.Empty
                ' The terminal always gets a success reply, whatever ProcessPaySenseBillResult
                ' did.
                szPSReply = "0" & Chr(4) & Chr(4)
                SendReply(szPSReply, True)

            Case ciLinkDataBuffer.enumJob.PAYSENSE_GETRECEIPT
                Dim objPayPalThisTerminal As cVxTerminalTracker = GetVXRecord(objBuffer.DataArray(1))
                Dim szReceiptText As String = objPayPalThisTerminal.ReceiptText
                ' Line feeds become Chr(5), the same separator used between records in the other
                ' PAYSENSE replies.
                szReceiptText = szReceiptText.Replace(vbLf, Chr(5))
                Dim szPSReply As String = String.Empty
                szPSReply = szReceiptText
                SendReply(szPSReply, True)

            Case ciLinkDataBuffer.enumJob.PAYSENSE_REMOTESTATIONEOD
                ' Each non-empty Chr(5) segment goes to DecodeData in order.
                Dim arrDetail() As String = objBuffer.DataString.Split(Chr(5))
                Dim szDetail As String
                Dim objPSEODResult As New cPaySenseEODResult
                For i As Integer = 0 To arrDetail.Length - 1
                    szDetail = arrDetail(i)
                    If szDetail.Length > 0 AndAlso szDetail IsNot Nothing Then
                        objPSEODResult.DecodeData(szDetail)
                    End If
                Next

                ' Printing needs a receipt printer set on this ECR and at least one decoded
                ' receipt line; the success reply is sent either way.
                If gblOptions.cThisECR.ReceiptPrinter > 0 AndAlso objPSEODResult.m_arrReceiptLines IsNot Nothing AndAlso objPSEODResult.m_arrReceiptLines.Length > 0 Then
                    Dim cPrintDoc As New cPrintDocument
                    cPrintDoc.DocDesc = "PaymentSense EFT Receipt"
                    cPrintDoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                    cPrintDoc.SendLogo = False

                    Dim line2 As cPrintDocLine
                    For Each line As cPaySenseEODResult.cReceiptLine In objPSEODResult.m_arrReceiptLines
                        Dim szLine As String = line.TextLine
                        ' # becomes a pound sign only on lines containing amount or total in any
                        ' letter case, so other # characters print as received.
                        If szLine.ToLower.IndexOf("amount") > -1 Then
                            szLine = szLine.Replace("#", "£")
                        End If
                        If szLine.ToLower.IndexOf("total") > -1 Then
                            szLine = szLine.Replace("#", "£")
                        End If
                        line2 = New cPrintDocLine
                        line2.AddLine(szLine, cPrintDocLine.enumJustify.eLeft, False, False, False, False, False, cPrintDocLine.eTemplateLineType.eNone)
                        cPrintDoc.AddLine = line2
                    Next

                    cPrintDoc.PrintOnThread(gblOptions.szAppPath, gblOptions.cThisECR)
                End If

                Dim szPSReply As String = String.Empty
                szPSReply = "0" & Chr(4) & Chr(4)
                SendReply(szPSReply, True)

            Case Else
                ' Unknown job codes are only logged; no reply is sent before the connection
                ' closes.
                cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, ClientIP & " Unknown Job Code: " & CStr(objBuffer.JobCode))

        End Select

    End Sub

    ''' <summary>
    ''' Handles a single packet per connection: the session reads once, processes, closes, and
    ''' raises OnThreadComplete on every path, whether or not the packet was complete.
    ''' </summary>
    Public Sub DoWorkiLink()
        Dim objBuffer As New ciLinkDataBuffer(m_szAppPath)
        Dim szRemoteEndPoint As String = String.Empty
        Dim objLastPacket As cLastPacket
        Dim bIgnore As Boolean
        m_lThreadID = Thread.CurrentThread.ManagedThreadId
        If m_Client IsNot Nothing Then
            m_Client.NoDelay = True
            Try
                szRemoteEndPoint = m_Client.Client.RemoteEndPoint.ToString()
            Catch ex As Exception
                szRemoteEndPoint = String.Empty
            End Try
            ' The part before the first colon of the endpoint text becomes the client IP; if the
            ' endpoint could not be read, the empty string splits to one empty element and
            ' m_szClientIP becomes empty.
            Dim arrEndPoint() As String = szRemoteEndPoint.Split(":")
            If arrEndPoint.Length >= 1 Then
                m_szClientIP = arrEndPoint(0)
            End If
        End If
        cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, szRemoteEndPoint & " Started new session")

        bIgnore = False

        objBuffer.Reset()
        GetClientPacket(objBuffer, 0)

        If objBuffer.PacketComplete = True Then

            bIgnore = False

            ' The last packet is tracked per client IP, so a repeat is judged only against the
            ' previous packet from the same IP.
            objLastPacket = GetLastPacket(ClientIP)
            If objLastPacket.m_szPacket = objBuffer.DataString Then       'Check Dup
                ' Only ignore if the last packet that was received was BILLRESULT
                If objBuffer.JobCode = ciLinkDataBuffer.enumJob.BILLRESULT Then 'Only ignore dup Bill Result as the power gets turned off and it sends dups
                    bIgnore = True
                    cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, ClientIP & " Ignoring Packet: " & objBuffer.DataString)
                Else
                    cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, ClientIP & " Got Packet: " & objBuffer.DataString)
                    ' A repeat of any other job is still processed, and the stored packet is
                    ' refreshed.
                    objLastPacket.m_szPacket = objBuffer.DataString
                End If
            Else
                cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, ClientIP & " Got Packet: " & objBuffer.DataString)
                objLastPacket.m_szPacket = objBuffer.DataString
            End If
            ProcessBuffer(objBuffer, objLastPacket, bIgnore)

            ' The session closes as soon as ProcessBuffer returns, so any reply must be sent
            ' inside it.
            CloseConnection(False)


        Else
            ' NOT A COMPLETE PACKET
            If objBuffer.DataString.Length > 0 Then
                cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, ClientIP & " InComplete Packet: " & objBuffer.DataString)
            End If
            CloseConnection(False)
        End If

        RaiseEvent OnThreadComplete(Me)

    End Sub


    ''' <summary>
    ''' Prints the stored receipt on a socket that is already connected. It sends a P header, pauses
    ''' 500 ms, then reads a reply up to a line feed; only a good reply lets the bill text and DONE
    ''' through. Null or empty text sends nothing.
    ''' </summary>
    Private Sub PayMgrPrintBill(objClientSocket As ClientSocket, szText As String)

        If szText IsNot Nothing AndAlso szText.Length > 0 Then

            Dim szHeader As String = "P" & vbCrLf
            Dim bSentOk As Boolean

            bSentOk = SendData(objClientSocket, szHeader)
            ' Do we need to wait for the VAT Receipt Request?

            Thread.Sleep(500)
            Dim objReply As ClientSocket.TcpReply = GetData(objClientSocket, vbLf, 20)

            If objReply.m_eStatus = ClientSocket.TcpReply.StatusTypes.NoError Then
                ' Verifone are sending DONE back on it's own once the printing has been completed
                SendBillText(objClientSocket, szText)
                ' Now send the DONE row
                'Sporadically DONE not being sent so get the whole print
                ' cut off....... (Cut because out of order???)

                bSentOk = SendData(objClientSocket, "DONE" & vbCrLf)
                If bSentOk = True Then

                    ' After DONE it waits 500 ms and reads one more reply, whose status does not
                    ' change what happens next.
                    Thread.Sleep(500)
                    Dim objMyReply As ClientSocket.TcpReply = GetData(objClientSocket, vbLf, 10)
                    If objMyReply.m_eStatus = ClientSocket.TcpReply.StatusTypes.NoError Then
                        ' may need an OK reply from the Printer Driver
                    End If
                Else
                    Thread.Sleep(0)
                End If
                Thread.Sleep(0)
            Else
                ' didn't receive VAT Receipt / DONE Flag
                cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, "PayMgrPrintBill - Failed To Connect To: " & ClientIP)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies a bill result sent by a terminal: the bill is the one its tracker holds (found by
    ''' the result's bill reference, else by the sending terminal), and its reference is cleared
    ''' once the result is stored, as the pay-manager path does.
    ''' </summary>
    Private Function ProcessBillResult(ByVal eResultType As ciLinkResRec.eResultRecordType, ByVal szDataString As String) As cProcessBillResult
        Dim objRes As New ciLinkResRec
        objRes.ResultType = eResultType
        objRes.DecodeReply(szDataString)
        Dim objTerminal As cVxTerminalTracker = GetVXRecordFromBillRef(objRes.BillRef)
        If objTerminal Is Nothing Then objTerminal = GetVXRecord(ClientIP)
        ' Decoding above serves only the bill-reference lookup; ProcessBillResultPayMgr gets the
        ' raw string along with the tracker's TrackMasterID and bill position.
        Dim objResult As cProcessBillResult = ProcessBillResultPayMgr(eResultType, szDataString, objTerminal.TrackMasterID, objTerminal.BillPos)
        If objTerminal.TrackMasterID > 0 Then objTerminal.BillReference = String.Empty
        Return objResult
    End Function

    ' Honeywell override
    Private Function GetVXRecordFromBillRef(szBillRef As String) As cVxTerminalTracker
        ' Walks every tracker and returns the first whose BillReference equals the reference
        ' exactly; with no match it returns Nothing, and ProcessBillResult then falls back to the
        ' sender's IP.
        Dim objThisTerminal As cVxTerminalTracker = Nothing

        For Each cRec As DictionaryEntry In m_arrTerminalTracker
            objThisTerminal = CType(cRec.Value, cVxTerminalTracker)
            If objThisTerminal.BillReference = szBillRef Then
                Return objThisTerminal
            End If
        Next

        Return Nothing

    End Function

    ' Honeywell override
    Private Function GetVXRecord(szIP As String) As cVxTerminalTracker

        ' Never returns Nothing: an unknown key gets a new tracker stored under it, with IP set to
        ' the key even when the key is a terminal ID rather than an address.
        Dim objThisTerminal As cVxTerminalTracker = Nothing
        If m_arrTerminalTracker.ContainsKey(szIP) Then
            objThisTerminal = CType(m_arrTerminalTracker.Item(szIP), cVxTerminalTracker)
        Else
            objThisTerminal = New cVxTerminalTracker
            objThisTerminal.IP = szIP
            m_arrTerminalTracker.Add(szIP, objThisTerminal)
        End If
        Return objThisTerminal
    End Function

    ' Honeywell override
    Private Function GetOriginalBillID(ByRef eType As EposDatabase.cTransaction.eTrackType, ByRef szPosBillID As String, ByRef iBillPos As Integer) As Long
        Dim lReturn As Long = 0

        eType = eTrackType.ePos
        If szPosBillID.Length > 0 Then

            ' Honeywell assume that any post fix is the Bill Pos
            If szPosBillID.Length >= 2 Then
                ' The suffix is taken from the ID before any prefix is dropped, so for CA the
                ' prefix leaves A, the suffix then empties it, and the conversion below fails and
                ' returns 0.
                Dim szBillPos As String = Mid(szPosBillID, szPosBillID.Length, 1)
                Select Case Mid(szPosBillID, 1, 1).ToUpper
                    Case "C"
                        eType = eTrackType.eCashier
                        szPosBillID = Mid(szPosBillID, 2)
                    Case "T"
                        eType = eTrackType.ePos
                        szPosBillID = Mid(szPosBillID, 2)
                    Case "B"
                        eType = eTrackType.eBooked
                        szPosBillID = Mid(szPosBillID, 2)
                End Select

                Select Case szBillPos.ToUpper
                    Case "A"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 1
                    Case "B"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 2
                    Case "C"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 3
                    Case "D"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 4
                    Case "E"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 5
                    Case "F"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 6
                    Case "G"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 7
                    Case "H"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 8
                    Case "I"
                        szPosBillID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
                        iBillPos = 9
                End Select
            End If

            ' get the TrackMaster ID
            Try
                ' CLng fails on an empty or non-numeric remainder, and the empty Catch turns that
                ' into a return of 0.
                lReturn = CLng(szPosBillID)
            Catch ex As Exception

            End Try

        End If
        Return lReturn
    End Function


    Private Function SendData(ByRef objClientSocket As ClientSocket, szData As String) As Boolean
        ' Every payload is logged in full before sending, receipt text included; the result is the
        ' success flag from SendTCPData.
        cLog.Log(m_szAppPath, eLogType.LinkCommsDebug, ClientIP & " Sending Data: " & szData)
        Return objClientSocket.SendTCPData(szData)
    End Function

    ''' <summary>
    ''' Clamps the configured timeout into 5 to 20 seconds and stores the clamped value back, so 3
    ''' becomes 5 and 30 becomes 20.
    ''' </summary>
    Private ReadOnly Property TimeoutSeconds As Integer
        Get
            If m_iTimeOut < 5 Then
                m_iTimeOut = 5
            End If
            If m_iTimeOut > 20 Then
                m_iTimeOut = 20
            End If
            Return m_iTimeOut
        End Get
    End Property

#End Region

End Class
