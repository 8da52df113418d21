' Each session works one payment-terminal connection on its own named background thread, started
' by StartiLink or StartGetPayMgrResult. The pay-manager path reads a single packet from the
' client and decodes it as a payment result. It matches the result to a tracking-master row, first
' through an in-memory terminal tracker found by bill reference and otherwise through a database
' lookup. Shared hashtables keep per-terminal state across all sessions, and m_TrackUpdateLock
' makes tracking-master unlocks from different sessions run one at a time. Bill text goes to the
' terminal in ten-line blocks, and the session reads a reply after each block.
Imports System.Threading
Imports System.Net.Sockets
Imports System.text

Imports EposDatabase.cEposDB
Imports EposDatabase.cRecordset
Imports EposDatabase.cField

Imports EposComms.ClientSocket
Imports EposDatabase.cCloudLayout
Imports EposDatabase.cParam
Imports EposDatabase.cClockingEcrLink
Imports EposDatabase.cCustomer
Imports EposDatabase.cPayment
Imports EposDatabase.cDataChanges
Imports PosLink.cDedConfig
Imports EposWebComms
Imports EposWebComms.cXmlComms
Imports Newtonsoft.Json
Imports EposDatabase

Partial Public Class cILinkSession


    ''' <summary>
    ''' Shared by every session; UnlockTransaction holds it for the whole open, edit and update of a
    ''' tracking-master row.
    ''' </summary>
    Public Shared m_TrackUpdateLock As New Object
    Private Shared m_arrTerminalTracker As New Hashtable
    Private Shared m_arrLastTransRef As New HashTable
    ''' <summary>
    ''' Keyed by client IP, holding one cLastPacket per terminal; GetLastPacket creates the entries.
    ''' </summary>
    Private Shared m_szLastPacket As New Hashtable
    Private Shared m_objTransLock As New Object

#Region "Private Members"

    Public Event OnThreadComplete As OnThreadCompleteEventHandler
    ''' <summary>
    ''' Holds the thread most recently created by a Start method, or Nothing if its Start call
    ''' threw.
    ''' </summary>
    Private m_objDoWorkThread As Thread


    Private m_Client As TcpClient

    Private m_dtBusDate As Date
    Private m_iSendSalesToTerminal As Integer
    Private m_objThisEcr As cECRRec
    Private m_objEngine As cEposEngine
    Private m_bInternetOK As Boolean

    Private m_bShowClerks As Boolean

    Private m_bShowTables As Boolean
    Private m_bShowTabs As Boolean


    Private m_eBillManagerClerkType As cECRRec.eBillMgrClerkType

    Private m_iBillManagerPrinterNo As Integer
    Private m_bReceiptAlwaysOn As Boolean
    Private m_bOnlyShowTracksWithBillPrinted As Boolean
    Private m_bFromPayMgrBillLodge As Boolean
#End Region

    ' Track last packet for each IP

    Private Function GetLastPacket(szIP As String) As cLastPacket
        ' Returns the existing entry for this IP, or creates one with an empty packet and bill
        ' reference and stores it, so later calls for the same IP get the same object.
        If m_szLastPacket.ContainsKey(szIP) Then
            Return m_szLastPacket(szIP)
        Else
            Dim objLastPacket As New cLastPacket
            objLastPacket.m_szIP = szIP
            objLastPacket.m_szPacket = String.Empty
            objLastPacket.m_szLastBillRef = String.Empty
            m_szLastPacket.Add(szIP, objLastPacket)
            Return objLastPacket
        End If
    End Function

    Public Property EndSessions() As Boolean
        Get
            Return m_bEndSessions
        End Get
        Set(ByVal value As Boolean)
            m_bEndSessions = value
        End Set
    End Property

    Public Property FromPayMgrBillLodge() As Boolean
        Get
            Return m_bFromPayMgrBillLodge
        End Get
        Set(ByVal value As Boolean)
            ' Assigns only when the value changes; the result is the same either way.
            If m_bFromPayMgrBillLodge <> value Then
                m_bFromPayMgrBillLodge = value
            End If
        End Set
    End Property

    Public Function StartiLink() As Boolean

        ' Returns True only if Start succeeded, because a failed Start clears the field before the
        ' check below.
        m_objDoWorkThread = New Thread(AddressOf DoWorkiLink)
        m_objDoWorkThread.Name = "ciLinkSession.DoWorkiLink"

        Try
            m_objDoWorkThread.Start()
        Catch ex As Exception
            m_objDoWorkThread = Nothing
        End Try
        If Not m_objDoWorkThread Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function StartGetPayMgrResult() As Boolean

        ' Same pattern as StartiLink, but the thread reads one pay-manager result and then closes
        ' the connection.
        m_objDoWorkThread = New Thread(AddressOf DoWorkGetPayMgrResult)
        m_objDoWorkThread.Name = "ciLinkSession.DoWorkGetPayMgrResult"

        Try
            m_objDoWorkThread.Start()
        Catch ex As Exception
            m_objDoWorkThread = Nothing
        End Try
        If Not m_objDoWorkThread Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub SendBillText(ByRef objClientSocket As EposComms.ClientSocket, ByRef szPrintText As String)


        Dim arrLines As String()
        Dim szLine As String
        Dim szPrintBlock As String = String.Empty
        Dim reply As EposComms.ClientSocket.TcpReply.StatusTypes

        Dim iCount As Integer = 0


        ' Lines are split on LF and empty lines are dropped; character code 163 and any CR are
        ' removed. For example, 25 non-empty lines go out as blocks of 10, 10 and 5.
        arrLines = szPrintText.Split(Chr(10))

        For Each szLine In arrLines

            If szLine.Length > 0 Then

                szLine = szLine.Replace(Chr(163), "")
                szLine = szLine.Replace(vbLf, "")
                szLine = szLine.Replace(vbCr, "")

                szPrintBlock = szPrintBlock & szLine & vbLf

                iCount += 1

                If iCount >= 10 Then

                    ' A failed send of a full block abandons the rest of the text.
                    If SendData(objClientSocket, szPrintBlock) = False Then Exit Sub

                    Thread.Sleep(100)

                    ' After each full block the code waits 100 ms and reads a reply before
                    ' building the next block.
                    reply = objClientSocket.GetReplyNoDelay(vbLf, 0, 10).m_eStatus

                    szPrintBlock = String.Empty
                    iCount = 0


                End If
            End If
        Next

        If szPrintBlock.Length > 0 Then

            ' The last partial block is sent and waited on whatever SendData returns, with a
            ' 10-second timeout through GetData.
            SendData(objClientSocket, szPrintBlock)
            Thread.Sleep(100)

            reply = GetData(objClientSocket, vbLf, 10).m_eStatus

            szPrintBlock = String.Empty
            iCount = 0
        End If


    End Sub

    ''' <summary>
    ''' Waits for a reply ending in szEndMarker and logs it. Status 0 is logged as data, and any
    ''' other status is logged with the byte count. The reply is returned as received.
    ''' </summary>
    Private Function GetData(ByRef objClientSocket As EposComms.ClientSocket, szEndMarker As String, iTimeOutSec As Integer) As EposComms.ClientSocket.TcpReply
        Dim objTcpReply As TcpReply

        objTcpReply = objClientSocket.GetReply(szEndMarker, iTimeOutSec)

        If objTcpReply.m_eStatus = 0 Then
            cLog.Log(m_szAppPath, cLog.eLogType.eiLinkVerifone, ClientIP & " Got Data: " & objTcpReply.ReplyString)
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.eiLinkVerifone, ClientIP & " Error: " & _
                     objTcpReply.m_eStatus.ToString & " Got Data: " & objTcpReply.ReplyString & " Bytes: " & objTcpReply.m_lBytesRecieved)
        End If

        Return objTcpReply
    End Function

    ''' <summary>
    ''' Clears EFTLockedByEcr on the row with this ID and returns the Update result. It returns
    ''' False for ID 0 without touching the database, and also when the row is missing or the query
    ''' fails; only the query failure is logged.
    ''' </summary>
    Private Function UnlockTransaction(lTrackMasterRecID As Long) As Boolean
        Dim bRetVal As Boolean = False

        If lTrackMasterRecID <> 0 Then
            SyncLock m_TrackUpdateLock

                cLog.Log(m_szAppPath, cLog.eLogType.eiLinkVerifone, ClientIP & " Unlocking Transaction ID: " & lTrackMasterRecID)

                Dim tTrackMaster As New cTrackingMaster

                If tTrackMaster.Open("Select * From " & tTrackMaster.TableName & " Where ID=" & lTrackMasterRecID, False) = True Then
                    If tTrackMaster.EOF = False Then
                        tTrackMaster.Edit()
                        tTrackMaster.SetFields("EFTLockedByEcr", 0)
                        bRetVal = tTrackMaster.Update
                    End If
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.eiLinkVerifone, ClientIP & " Query Failed: Select * From " & tTrackMaster.TableName & " Where ID=" & lTrackMasterRecID)
                End If

                tTrackMaster.Close()

            End SyncLock
        End If
        Return bRetVal
    End Function

    ''' <summary>
    ''' Gives 1 when no ECR record is set or its number is below 1.
    ''' </summary>
    Private ReadOnly Property ThisEcrNo() As Integer
        Get
            Dim iEcrNo As Integer = 0
            If Not m_objThisEcr Is Nothing Then
                iEcrNo = m_objThisEcr.EcrNo
            End If
            If iEcrNo < 1 Then iEcrNo = 1
            Return iEcrNo
        End Get

    End Property

    ''' <summary>
    ''' The last character is the bill position and the rest is the order ID. For example, "1234"
    ''' gives pOSID 123 and iBillPos 4, and "5" gives pOSID 0 and iBillPos 5. Any part that does not
    ''' parse becomes 0.
    ''' </summary>
    Private Sub GetBillPOS(szPosBillID As String, ByRef pOSID As Long, ByRef iBillPos As Integer)

        Dim szOrderID As String = String.Empty
        Dim szBillPos As String = String.Empty

        szOrderID = Mid(szPosBillID, 1, szPosBillID.Length - 1)
        szBillPos = Mid(szPosBillID, szPosBillID.Length)

        Try
            If szOrderID.Length > 0 Then
                pOSID = CLng(szOrderID)
            Else
                pOSID = 0
            End If
        Catch ex As Exception
            pOSID = 0
        End Try

        Try
            If szBillPos.Length > 0 Then
                iBillPos = CInt(CLng(szBillPos))
            Else
                iBillPos = 0
            End If
        Catch ex As Exception
            iBillPos = 0
        End Try

    End Sub

    Public Sub DoWorkGetPayMgrResult()


        Dim objDataBuffer As New ciLinkDataBuffer(m_szAppPath)

        Dim eTrackType As EposDatabase.cTransaction.eTrackType
        ' Only pre-receipt or chit tracking rows are searched when no in-memory tracker matches.
        eTrackType = EposDatabase.cTransaction.eTrackType.ePreReceiptOrChit

        m_lThreadID = Thread.CurrentThread.ManagedThreadId

        If m_Client IsNot Nothing Then
            m_Client.NoDelay = True


            Try
                m_szClientIP = m_Client.Client.RemoteEndPoint.ToString
            Catch ex As Exception
                m_szClientIP = String.Empty
            End Try

            Dim arrIP As String() = m_szClientIP.Split(":")
            m_szClientIP = arrIP(0)

        End If
        cLog.Log(m_szAppPath, cLog.eLogType.eiLinkVerifone, ClientIP & " Started new session")
        ' Any complete packet, even an empty one, ends the session, and so does an incomplete one:
        ' data cut short, a timeout with nothing sent, a dropped link or no client at all.
        Do

            objDataBuffer.Reset()

            GetClientPacket2(objDataBuffer, 0)

            If objDataBuffer.PacketComplete = True Then


                If objDataBuffer.DataString.Length > 0 Then


                    Thread.Sleep(0)

                    Dim objRes As ciLinkResRec
                    objRes = New ciLinkResRec
                    objRes.ResultType = ciLinkResRec.eResultRecordType.eVerifonePayMgr
                    ' The packet is decoded as a pay-manager result to get its bill reference,
                    ' bill position and tracking value.
                    objRes.DecodeReply(objDataBuffer.DataString)

                    Dim newtrack As cVxTerminalTracker
                    ' An in-memory tracker found by bill reference is preferred; its
                    ' tracking-master ID and bill position are used directly.
                    newtrack = GetVXRecordFromBillRef(objRes.BillRef)

                    Dim lTrackMasterID As Long
                    Dim iBillPos As Integer

                    If newtrack Is Nothing Then
                        Dim lOffset As Long
                        lOffset = objRes.TrackMasterRecID
                        Dim tracking As New cTrackingMaster
                        ' Without a tracker, the result's TrackMasterRecID is matched against the
                        ' Offset column of non-backup rows. The first row's ID is used together
                        ' with the bill position from the decoded result.
                        If tracking.Open("Select * From " & tracking.TableName & " Where Offset=" & lOffset & " AND TrackType=" & eTrackType & " AND IsBackup=0 Order By Offset", False) = True Then
                            If tracking.EOF = False Then
                                lTrackMasterID = tracking.LongValue("ID")
                                iBillPos = objRes.BillPos
                            End If
                        End If
                        tracking.Close()
                    Else

                        lTrackMasterID = newtrack.TrackMasterID
                        iBillPos = newtrack.BillPos
                    End If

                    ' If no row matched, the ID stays 0 and the result is not processed, though
                    ' the connection is still closed.
                    If lTrackMasterID > 0 Then
                        Dim objBillRes As cProcessBillResult
                        objBillRes = ProcessBillResultPayMgr(ciLinkResRec.eResultRecordType.eVerifonePayMgr, objDataBuffer.DataString, lTrackMasterID, iBillPos)
                        If Not newtrack Is Nothing Then
                            ' Only the tracker path keeps the receipt text; in the database path
                            ' the text stays in the returned result.
                            newtrack.ReceiptText = objBillRes.m_szReceiptText
                            newtrack.BillReference = String.Empty
                        End If
                    End If

                End If


                CloseConnection(False)
                Exit Sub

            Else
                ' Incomplete data is logged only when some bytes actually arrived.
                If objDataBuffer.DataString.Length > 0 Then
                    cLog.Log(m_szAppPath, cLog.eLogType.eiLinkVerifone, ClientIP & " InComplete Packet: " & objDataBuffer.DataString)
                End If
                CloseConnection(False)
                Exit Sub
            End If

        Loop


    End Sub


    ''' <summary>
    ''' Wraps one text line and its file name in a buffer and runs it through ProcessBuffer with no
    ''' client socket.
    ''' </summary>
    Public Sub ProcessTextPacket(ByVal szLine As String, ByVal szFile As String)

        Dim objBuff As New ciLinkDataBuffer(m_szAppPath)

        objBuff.AddDataString(szLine)
        objBuff.FileName = szFile
        ProcessBuffer(objBuff, Nothing, False)

    End Sub

End Class
