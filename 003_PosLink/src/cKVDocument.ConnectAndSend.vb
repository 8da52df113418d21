' Delivers a kitchen document to kitchen video units by two routes: one for QSR models and one
' using cTCPClient2. For QSR units, Init and ConnectAndSendQSR build coded payloads and hand each
' to DoQSRCommsProc, which relays it through a KVConnect process on the local machine and starts
' that program if it cannot be reached. For the other route, ConnectAndSendKV2 serialises send
' lines, allergens and status rows and passes them to DoKVM2CommsProc, which talks to the unit
' directly. GetKVS and GetMasterKVS read units from the KitchenVideoNetwork table, and
' CreateSendLines turns the document's lines into an ordered, numbered list of rows. Send steps
' share one cSendToKVResult passed by reference, so later steps read and overwrite what earlier
' ones set.
Option Strict On
Option Explicit On

Imports EposDatabase
Imports EposComms

Partial Public Class cKVDocument

#Region "private vars"

    'Must include linked lines in and not send original to KV

#End Region

    ''' <summary>
    ''' Only QSR4 documents do any work here; any other model, or a QSR4 document with no lines,
    ''' returns OK with printing allowed and nothing sent. For QSR4 the document is sent only if
    ''' some line of type 0 has a correction type other than 3. If every type 0 line has correction
    ''' type 3, or no line has type 0, nothing is sent and m_bOKToPrint is cleared.
    ''' </summary>
    Public Function Init() As cSendToKVResult

        Dim objRet As New cSendToKVResult()
        objRet.m_bOK = True
        objRet.m_szError = String.Empty
        objRet.m_bOKToPrint = True
        Select Case m_objKVRec.m_eModelNo
            Case cKitchenVideo.eNumKVModels.eQSR4
                If m_arrKV2Lines.Count > 0 Then
                    Dim bAllCorrectionLines As Boolean = True
                    For Each line As cKVLine2 In m_arrKV2Lines
                        If line.m_eLineType = 0 Then
                            If line.m_eCorrectionType <> 3 Then
                                bAllCorrectionLines = False
                            End If
                        End If
                    Next
                    If bAllCorrectionLines = False Then
                        Dim arr As ArrayList = New ArrayList
                        ' GetKVS returns units ordered by KVNo, or just the test-print record when
                        ' one is set, so arr(0) is the lowest-numbered QSR4 unit; its number is
                        ' stored in m_lKVNo before sending.
                        GetKVS(m_objKVRec.m_eModelNo, arr)
                        If arr.Count > 0 Then
                            Dim objThisKVRec As cKitchenVideoRec = CType(arr(0), cKitchenVideoRec)
                            If objThisKVRec IsNot Nothing Then
                                m_lKVNo = objThisKVRec.m_lKVNo
                                ' Code "03" goes out with an empty data part; the relay result
                                ' lands in objRet, and here only the choice of log line depends on
                                ' it.
                                DoQSRCommsProc("03", "", objRet, objThisKVRec)
                                If objRet.m_bOK Then
                                    cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "PrintTCP Sent To: " & objThisKVRec.IPAddress & " NO = " & objThisKVRec.m_lKVNo)
                                Else
                                    cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "PrintTCP Sent FAILED To: " & objThisKVRec.IPAddress & " NO = " & objThisKVRec.m_lKVNo)
                                End If
                            Else
                                objRet.m_szError = "NO KV"
                                objRet.m_bOK = False
                            End If
                        Else
                            ' These failures leave m_bOKToPrint True, so the caller may still
                            ' print even though nothing reached a unit.
                            objRet.m_szError = "NO QSR KVs"
                            objRet.m_bOK = False
                        End If
                    Else
                        objRet.m_bOKToPrint = False
                    End If
                End If
            Case Else
                objRet.m_bOK = True
                objRet.m_szError = String.Empty
        End Select
        Return objRet
    End Function

    ''' <summary>
    ''' Sends up to two messages to the given QSR unit: code "01" with the document header
    ''' PosLinkQSRLine followed by each row from CreateQSRSendLines, then code "02" with every entry
    ''' of m_arrQSRStatus. iNo counts messages actually handed over, so with both lists empty the
    ''' result is "Nothing To Send". Both messages share objRet, so its final state reflects the
    ''' last message sent, and "02" is attempted even if "01" failed.
    ''' </summary>
    Private Function ConnectAndSendQSR(ByVal objKVRec As cKitchenVideoRec) As cSendToKVResult

        Dim objRet As New cSendToKVResult()

        objRet.m_szError = String.Empty
        If objKVRec IsNot Nothing Then
            Dim szData As String = String.Empty
            Dim arrQSRLines As ArrayList = CreateQSRSendLines()
            Dim szCode As String = String.Empty
            Dim iNo As Integer = 0
            If arrQSRLines.Count > 0 Then
                szData = String.Empty
                szCode = "01"
                szData = szData & PosLinkQSRLine
                For Each objLine As cKVLine2 In arrQSRLines
                    szData += objLine.PosLinkQSRLine
                Next
                ' Because the header is prepended, this check passes whenever the header or any
                ' row serialises to a non-empty string.
                If szData.Length > 0 Then
                    DoQSRCommsProc(szCode, szData, objRet, objKVRec)
                    iNo += 1
                End If
            End If
            If m_arrQSRStatus.Count > 0 Then
                szData = String.Empty
                szCode = "02"
                For Each objQSR As cQSRStatus In m_arrQSRStatus
                    szData += objQSR.PosLinkQSRLine
                Next
                If szData.Length > 0 Then
                    DoQSRCommsProc(szCode, szData, objRet, objKVRec)
                    iNo += 1
                End If
            End If
            If iNo = 0 Then
                objRet.m_bOK = False
                objRet.m_szError = "Nothing To Send"
            End If
        Else
            objRet.m_bOK = False
            objRet.m_szError = "No KV Record"
        End If
        Return objRet
    End Function

    Private Sub DoQSRCommsProc(ByVal szCode As String, ByVal szData As String, ByRef objRet As cSendToKVResult, ByVal objKVRec As cKitchenVideoRec)

        'Commands local KVConnect.exe to connect to remote KV QSR and send a string
        Dim objTCPComms As New cSocket
        'NB KVConnect uses different TCP SERVER port - NO LOADING DB so quick connection
        Dim iKVConnectServerPort As Integer = 14000
        Dim objResult As cSocket.cReadResult = Nothing
        Dim iClientReadResponseTimeOut As Integer = 10
        ' objRet is ByRef, so a Nothing argument is replaced with a new result object that the
        ' caller also receives.
        If objRet Is Nothing Then objRet = New cSendToKVResult()

        cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "In DoQSRCommsProc Code: " + szCode)

        If objTCPComms.Connect("127.0.0.1", iKVConnectServerPort) Then
            'Good - connected to KVConnected MUST Disconnect later

            Dim iKVConnectClientPort As Integer = 33333
            ' The read wait uses the unit's Timeout raised to at least 10, but the message itself
            ' carries the unclamped Timeout.
            iClientReadResponseTimeOut = objKVRec.Timeout
            If iClientReadResponseTimeOut < 10 Then iClientReadResponseTimeOut = 10
            'code | FROP IP | version | KVConnect client port | time out | KV Comms IP Address | STX command data | more commands
            '02 - "FROP IP"|V1|5001|30|"KV IP"|<STX>"STX ... data"
            szData = szCode & ChrW(31) & m_objThisEcr.IPAddress & ChrW(31) & "V1" & ChrW(31) & iKVConnectClientPort.ToString() & ChrW(31) & objKVRec.Timeout.ToString & ChrW(31) & objKVRec.IPAddress & ChrW(2) & szData
            ' The local wait is three times the clamped timeout plus 10, so it is always longer
            ' than the timeout handed to KVConnect: Timeout 5 gives 10*3+10 = 40, Timeout 30 gives
            ' 30*3+10 = 100.
            iClientReadResponseTimeOut = (iClientReadResponseTimeOut * 3) + 10
            If objTCPComms.Send(szData & vbLf) Then
                ' The reply is split into fields on ChrW(31); StringValue(1) equal to "0" means
                ' success, anything else fails with StringValue(2) as the error text, and an empty
                ' reply is treated as "No Reply".
                objResult = objTCPComms.Read(iClientReadResponseTimeOut, 10, ChrW(31))
                If objResult.m_eErrorCode = cSocket.eErrorCodes.Success Then
                    If objResult.DataString.Length > 0 Then
                        If objResult.StringValue(1) = "0" Then
                            objRet.m_bOK = True
                        Else
                            objRet.m_bOK = False
                            objRet.m_szError = objResult.StringValue(2)
                        End If
                    Else
                        objRet.m_bOK = False
                        objRet.m_szError = "No Reply"
                    End If
                Else
                    objRet.m_bOK = False
                    objRet.m_szError = objResult.ErrorString
                    cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "DoQSRCommsProc Failed No Reply On 127.0.0.1:" & iKVConnectServerPort & " Error: " & objResult.ErrorString)
                End If
            Else
                objRet.m_bOK = False
                objRet.m_szError = "Failed To Send Data"
            End If
            ' Once connected, DISCONNECT is sent and the socket closed whatever happened with the
            ' send or read, so KVConnect is released on every path past the connect.
            objTCPComms.Send("DISCONNECT" & vbLf)
            objTCPComms.Close()
        Else
            cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "DoQSRCommsProc Failed To Connect To KVConnect On 127.0.0.1:" & iKVConnectServerPort & " Code: " & szCode)
            objRet.m_bOK = False
            objRet.m_szError = "Failed To Connect To KVConnect On Port: " & iKVConnectServerPort

            ' The current call still fails, but if no KVConnect window is found and KVConnect.exe
            ' exists in the application folder, it is started minimised so a later call may
            ' connect.
            If cSendMessage.WindowOpen(cSendMessage.eApplication.KVConnect, 1) = False Then
                If cUtilities.FileExists(gblOptions.szAppPath + "KVConnect.exe") Then
                    Dim objPrg As New cRunProgram
                    objPrg.RunProgram(gblOptions.szAppPath, gblOptions.szAppPath + "KVConnect.exe", String.Empty, Nothing, cRunProgram.eWindowStyle.Minimized, String.Empty, False, False)
                End If
            End If
        End If
        cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "Out DoQSRCommsProc " + If(objRet.m_bOK, "OK", "Error: " + objRet.m_szError))
    End Sub

    ''' <summary>
    ''' Sends one job straight to a KV2 unit on port 27000: InitKVJob opens a job of the given type,
    ''' then SendAndReply sends the data. A bad status at either step gives "Failed To Send Data",
    ''' and a failed connect names the unit's IP. Disconnect runs on every path, including after a
    ''' failed connect. On success only m_bOK is set, so an earlier m_szError in objRet stays.
    ''' </summary>
    Private Sub DoKVM2CommsProc( _
            ByVal objKVRec As cKitchenVideoRec, _
            ByVal szData As String, _
            ByVal eJobType As cTCPServer2.IRCKV2JobTypes, _
            ByRef objRet As cSendToKVResult)
        Dim tcpClient2 As cTCPClient2 = Nothing
        tcpClient2 = New cTCPClient2(m_szAppPath, m_objThisEcr)

        cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "ConnectAndSendKV2 Sent To: " + objKVRec.IPAddress)
        If tcpClient2.Connect(objKVRec.IPAddress, 27000) Then
            'Init PRINT message
            If tcpClient2.InitKVJob(eJobType, "", 30).Status = cTCPDataBuffer2.StatusTypes.OK Then
                'Now Send PRINT data
                If tcpClient2.SendAndReply(szData, 0).Status = cTCPDataBuffer2.StatusTypes.OK Then
                    objRet.m_bOK = True
                Else
                    objRet.m_szError = "Failed To Send Data"
                    objRet.m_bOK = False
                End If
            Else
                objRet.m_szError = "Failed To Send Data"
                objRet.m_bOK = False
            End If
        Else
            objRet.m_szError = "Failed To Connect To: " + objKVRec.IPAddress
            objRet.m_bOK = False
        End If
        'Always disconnect the socket if you are the client
        'If you reuse the socket in a loop, ALWAYS disconnect before each connect
        tcpClient2.Disconnect()
    End Sub

    ''' <summary>
    ''' Sends the document to a KV2 unit in up to two jobs: eInsertOrAddLines2 with the header
    ''' PosLinkKVLineV2, each entry of m_arrKV2SendLines and each allergen, then
    ''' eUpdateKitchenVideos2 with every m_arrKVM2Status row. The status job runs only while
    ''' objRet.m_bOK is True, which it is from the start, so it also runs when there are no send
    ''' lines. With no lines and no status rows the result is OK and nothing is sent. LastError is
    ''' cleared on success and set to the error text on failure.
    ''' </summary>
    Private Function ConnectAndSendKV2(ByVal objKVRec As cKitchenVideoRec) As cSendToKVResult

        Dim objRet As New cSendToKVResult()
        objRet.m_szError = String.Empty
        objRet.m_bOK = True

        If objKVRec IsNot Nothing Then
            If m_arrKV2SendLines.Count > 0 Then
                Dim szData As String = PosLinkKVLineV2
                Dim iNo As Integer = 0
                For Each objLine As cKVLine2 In m_arrKV2SendLines
                    szData += objLine.PosLinkKVLine
                    If objLine.m_eLineType = cKVLine2.eNumKV2LineType.eItem Then
                        ' iNo counts every item line, but only the first six item descriptions are
                        ' written to the log.
                        If iNo < 6 Then
                            cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "ConnectAndSendKV2 Item: " + objLine.Description)
                        End If
                        iNo += 1
                    End If
                Next
                For Each objAllergen As cKVDocAllergenRec In m_arrAllergens
                    ' Each allergen is stamped with this document's m_lDocID before being
                    ' serialised, replacing whatever ID AddAllergen was given.
                    objAllergen.m_llKVDocID = m_lDocID
                    szData += objAllergen.PosLinkKVLine
                Next
                ' The header is always prepended, so the Else branch is reached only when the
                ' header and every row serialise to empty strings, and it leaves the result OK.
                If szData.Length > 0 Then
                    DoKVM2CommsProc(objKVRec, szData, cTCPServer2.IRCKV2JobTypes.eInsertOrAddLines2, objRet)
                Else
                    objRet.m_bOK = True
                End If
            End If
            If objRet.m_bOK Then
                If m_arrKVM2Status.Count > 0 Then
                    Dim szData As String = String.Empty
                    szData = String.Empty
                    For Each objLine As cKVM2Status In m_arrKVM2Status
                        szData += objLine.PosLinkKV2Line
                    Next
                    If szData.Length > 0 Then
                        DoKVM2CommsProc(objKVRec, szData, cTCPServer2.IRCKV2JobTypes.eUpdateKitchenVideos2, objRet)
                    End If
                End If
            End If
            If objRet.m_bOK Then
                LastError = String.Empty
            Else
                cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "ConnectAndSendKV2 Error: " + objRet.m_szError)
                LastError = objRet.m_szError
            End If
        Else
            objRet.m_szError = "No KV Rec"
            objRet.m_bOK = False
            cLog.Log(m_szAppPath, cLog.eLogType.Kitchen, "ConnectAndSendKV2 Error: " + objRet.m_szError)
            LastError = objRet.m_szError
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Reads every KitchenVideoNetwork row for the model in KVNo order. Each row with a non-empty
    ''' IP address is appended to arrMasterKVs when MasterKV is set, otherwise to arrOtherKVs. Both
    ''' lists must already exist; their existing contents are kept. On an open failure LastError
    ''' holds the table error and the lists are left unchanged.
    ''' </summary>
    Private Sub GetMasterKVS(ByVal eModel As cKitchenVideo.eNumKVModels, ByRef arrMasterKVs As ArrayList, ByRef arrOtherKVs As ArrayList)

        Dim objRecordSet As New cKitchenVideo

        ' The model enum is placed into the SQL as its integer value.
        If objRecordSet.Open("Select * From KitchenVideoNetwork Where ModelNo = " & CType(eModel, Integer) & " ORDER BY KVNo", True) Then
            If objRecordSet.EOF = False Then
                While objRecordSet.EOF = False
                    Dim objThisKVRec As New cKitchenVideoRec
                    objThisKVRec.InitFromDatabase(objRecordSet)
                    If objThisKVRec.IPAddress.Length > 0 Then
                        If objThisKVRec.MasterKV Then
                            arrMasterKVs.Add(objThisKVRec)
                        Else
                            arrOtherKVs.Add(objThisKVRec)
                        End If
                    End If
                    objRecordSet.MoveNext()
                End While
            End If
        Else
            LastError = "Failed To Open Table: KitchenVideoNetwork " & objRecordSet.GetLastError.Description
        End If
        ' Close is called whether or not Open succeeded.
        objRecordSet.Close()
    End Sub

    ''' <summary>
    ''' Appends the units for the model to arrMasterKVs, keeping what it already holds. When
    ''' m_objTestPrintRec is set the table is not read and that record is the only one added.
    ''' </summary>
    Private Sub GetKVS(ByVal eModel As cKitchenVideo.eNumKVModels, ByRef arrMasterKVs As ArrayList)

        Dim objRecordSet As New cKitchenVideo

        If m_objTestPrintRec Is Nothing Then
            Dim objIPHashTable As New Hashtable
            If objRecordSet.Open("Select * From KitchenVideoNetwork Where ModelNo = " & CType(eModel, Integer) & " ORDER BY KVNo", True) Then
                If objRecordSet.EOF = False Then
                    While objRecordSet.EOF = False
                        Dim objThisKVRec As New cKitchenVideoRec
                        objThisKVRec.InitFromDatabase(objRecordSet)
                        Dim bFoundOk As Boolean = False

                        ' QSR4 records are accepted even with a blank IP address; other models
                        ' need a non-empty IP.
                        If objThisKVRec.m_eModelNo = cKitchenVideo.eNumKVModels.eQSR4 Then
                            bFoundOk = True
                        ElseIf objThisKVRec.IPAddress.Length > 0 Then
                            bFoundOk = True
                        End If

                        If bFoundOk Then
                            ' The hash table is keyed on IP address, so of several rows sharing an
                            ' address only the one with the lowest KVNo is kept. For example, KVNo
                            ' 2 and 5 at the same IP yield just KVNo 2.
                            If objIPHashTable.ContainsKey(objThisKVRec.IPAddress) = False Then
                                'Only add records that have the same address and only once
                                arrMasterKVs.Add(objThisKVRec)
                                objIPHashTable.Add(objThisKVRec.IPAddress, objThisKVRec.IPAddress)
                            End If
                        End If
                        objRecordSet.MoveNext()
                    End While
                End If
            Else
                LastError = "Failed To Open Table: KitchenVideoNetwork " & objRecordSet.GetLastError.Description
            End If
            objRecordSet.Close()
        Else
            arrMasterKVs.Add(m_objTestPrintRec)
        End If
    End Sub

    Public Property RealTime() As Boolean
        Get
            Return m_bRealTime
        End Get
        Set(ByVal value As Boolean)
            m_bRealTime = value
        End Set
    End Property

    ''' <summary>
    ''' Appends one allergen record; the document ID given here is replaced with m_lDocID when
    ''' ConnectAndSendKV2 serialises the allergens.
    ''' </summary>
    Public Sub AddAllergen(ByVal lKVDocID As Long, ByVal lOffset As Long, ByVal szDescription As String, ByVal appliestoall As Boolean)
        Dim objAllergen As New cKVDocAllergenRec(lKVDocID)
        objAllergen.m_lOffset = lOffset
        objAllergen.m_szDescription = szDescription
        objAllergen.m_bAppliesToAll = appliestoall
        m_arrAllergens.Add(objAllergen)
    End Sub

    Public Property KVDocTicketType() As Integer
        Get
            Return m_iKVDocTicketType
        End Get
        Set(ByVal value As Integer)
            m_iKVDocTicketType = value
        End Set
    End Property

    Public Property LoyaltyCustomerName() As String
        Get
            ' The string properties return String.Empty instead of Nothing, so callers can
            ' concatenate or test Length without a null check.
            If m_szLoyaltyCustomerName Is Nothing Then Return String.Empty
            Return m_szLoyaltyCustomerName
        End Get
        Set(ByVal value As String)
            m_szLoyaltyCustomerName = value
        End Set
    End Property

    Public Property TillDescription() As String
        Get
            If m_szTillDescription Is Nothing Then Return String.Empty
            Return m_szTillDescription
        End Get
        Set(ByVal value As String)
            m_szTillDescription = value
        End Set
    End Property

    Public Property WebOrderNamePrintFlags() As Integer
        Get
            Return m_iWebOrderNamePrintFlags
        End Get
        Set(ByVal value As Integer)
            m_iWebOrderNamePrintFlags = value
        End Set
    End Property

    Public Property HasAllergen() As Boolean
        Get
            Return m_bHasAllergen
        End Get
        Set(ByVal value As Boolean)
            m_bHasAllergen = value
        End Set
    End Property

    Public Property DontMerge() As Boolean
        Get
            Return m_bDontMerge
        End Get
        Set(ByVal value As Boolean)
            m_bDontMerge = value
        End Set
    End Property

    Public Property DeliveryLocation() As String
        Get
            If m_szDeliveryLocation Is Nothing Then Return String.Empty
            Return m_szDeliveryLocation
        End Get
        Set(ByVal value As String)
            m_szDeliveryLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Offset added to every m_iLineSeq that CreateSendLines assigns, so numbering starts at
    ''' StartLineSequence + 1.
    ''' </summary>
    Public Property StartLineSequence() As Long
        Get
            Return m_lStartLineSequence
        End Get
        Set(ByVal value As Long)
            m_lStartLineSequence = value
        End Set
    End Property

    Public ReadOnly Property DocumentName() As String
        Get
            Return m_szDocumentName
        End Get
    End Property

#Region "Create Send Rows"

    ''' <summary>
    ''' Builds the rows to transmit from m_arrKV2Lines. In real-time mode the lines keep their order
    ''' and are only renumbered. Otherwise rows are grouped by the entries of m_arrKV2Courses: each
    ''' course with a main line emits its course line, then each main line repeated per unit of
    ''' quantity with its condiments after every copy, then the footers. Each row gets a consecutive
    ''' m_iLineSeq from StartLineSequence + 1, converted to Integer, which throws if the sum leaves
    ''' the Integer range.
    ''' </summary>
    Private Function CreateSendLines() As ArrayList

        Dim arrNew As New ArrayList()
        Dim iQty As Integer
        If RealTime Then
            'No sort or multiply out - send all lines
            Dim iSeq As Integer = 1
            For Each objLine As cKVLine2 In m_arrKV2Lines
                ' The document's own line objects are renumbered in place and added directly; for
                ' example, with StartLineSequence 100 the third line gets 103.
                objLine.m_iLineSeq = CType(iSeq + Me.StartLineSequence, Integer)
                arrNew.Add(objLine)
                iSeq += 1
            Next
        Else
            'Condiments needing their own Lines
            Dim objMainLineList As New Hashtable
            ' Main lines are those with no linked line, indexed by their own line number; if two
            ' share a line number, only the first is kept.
            For Each objMainLine As cKVLine2 In m_arrKV2Lines
                If objMainLine.m_lLinkedLineNo = 0 AndAlso objMainLineList.ContainsKey(objMainLine.m_lLineNo) = False Then
                    objMainLineList.Add(objMainLine.m_lLineNo, objMainLine)
                End If
            Next
            ' A condiment whose main line has a different m_lKPCatLinkedLineNo is unlinked by
            ' setting m_lLinkedLineNo to 0. This changes the document's line and makes it a main
            ' line of its own course below. Links to line numbers not in the table are left as
            ' they are.
            For Each objConLine As cKVLine2 In m_arrKV2Lines
                If objConLine.m_lLinkedLineNo > 0 AndAlso objMainLineList.ContainsKey(objConLine.m_lLinkedLineNo) Then
                    Dim objMainLine As cKVLine2 = CType(objMainLineList(objConLine.m_lLinkedLineNo), cKVLine2)
                    If objMainLine IsNot Nothing Then
                        If Not (objConLine.m_lKPCatLinkedLineNo = objMainLine.m_lKPCatLinkedLineNo) Then
                            'Not linked to main line in same course (e.g. Starter or Dessert) - Cancels need to be in same course
                            'Drinks could be in the main meal course and the condiment force printing in starter and dessert courses
                            objConLine.m_lLinkedLineNo = 0
                        End If
                    End If
                End If
            Next
            ' Each course entry's key becomes m_lKPCat and its value the course line. Lines belong
            ' to a course when their m_lKPCatLinkedLineNo equals the course line's; eCourseItem
            ' lines are skipped, because the course line comes from the entry itself. Lines
            ' matching no course entry are never emitted in this mode.
            Dim arrCats As New ArrayList
            For Each cat As DictionaryEntry In m_arrKV2Courses
                Dim objCat As New cKVSendCat
                objCat.m_lKPCat = CType(cat.Key, Long)
                objCat.m_objCourseLine = CType(cat.Value, cKVLine2)
                'assign main lines
                For Each line As cKVLine2 In m_arrKV2Lines
                    If line.m_lKPCatLinkedLineNo = objCat.m_objCourseLine.m_lKPCatLinkedLineNo Then
                        'Course Line { 0/1, 1/9, 1/0 }
                        If Not line.m_eLineType = cKVLine2.eNumKV2LineType.eCourseItem Then
                            If line.m_lLinkedLineNo = 0 Then
                                objCat.AddMainLine(line)
                            End If
                        End If
                    End If
                Next
                'assign condiment lines / resolve orphans
                For Each line As cKVLine2 In m_arrKV2Lines
                    If line.m_lKPCatLinkedLineNo = objCat.m_objCourseLine.m_lKPCatLinkedLineNo Then
                        If Not line.m_eLineType = cKVLine2.eNumKV2LineType.eCourseItem Then
                            ' Linked lines are offered to the course as condiments; when
                            ' AddCondimentLine returns False they are added as main lines instead,
                            ' so they are still emitted in this course.
                            If line.m_lLinkedLineNo <> 0 Then
                                'Condiment or Cancel is in SENDING course as Linked to m_arrKV2Lines but no
                                If Not objCat.AddCondimentLine(line) Then
                                    'Attach to main line in main meal as condiment not "sent in this starter/dessert order"
                                    'e.g. "forced" condiments has no Parent (Main Line - No TP etc) linked in this Starter1/Dessert1
                                    'e.g. Cancelled condiments has no Parent (Main Line - No TP) sent
                                    objCat.AddMainLine(line)
                                End If
                            End If
                        End If
                    End If
                Next
                arrCats.Add(objCat)
            Next
            'send all main / orphan lines (no condiments)
            Dim objLine2 As cKVLine2
            For Each objCat As cKVSendCat In arrCats
                ' A course with no main lines emits nothing, not even its course line.
                If objCat.m_arrMainLines IsNot Nothing AndAlso objCat.m_arrMainLines.Length > 0 Then
                    '>-------------------------------<
                    'send course line
                    objLine2 = New cKVLine2(m_lDocID, m_dtDocDate)
                    objLine2 = CType(objCat.m_objCourseLine.Clone, cKVLine2)
                    ' The course row always goes out with quantity position 1 and takes the next
                    ' sequence number.
                    objLine2.m_iQtyPos = 1
                    '***** // Seq No [ 1 0/9 0/0 ]
                    objLine2.m_iLineSeq = CType(arrNew.Count + 1 + Me.StartLineSequence, Integer)
                    arrNew.Add(objLine2)
                    '>-------------------------------<
                    'send main condiment lines (orphans)
                    For Each objMain As cKVMainLine In objCat.m_arrMainLines
                        'send required Qty of "n"times Main lines each "n" lines being "1" Qty on printer 
                        iQty = objMain.m_objLine.m_iQty
                        ' Quantities are multiplied out: 0 is sent once, and a negative quantity
                        ' as its absolute value, so -2 produces two copies just like 2.
                        If iQty = 0 Then
                            'Avoid post void issue with Qty = 0 not 1 on Original Item - -
                            'Best for Printers NOT to be sent blank QTY fields (advised by Toshiba) // avoid seeing the number "0" mistaken as a QTY flag
                            iQty = 1
                        ElseIf iQty < 0 Then
                            'Cancels (and post voids) cascading Starter Dessert Courses to the Kitchen/Bar
                            'As this may not be in original meal - abs value enables fewer cascaded condiment prints (MIXED with "+ve ve" condiments)
                            iQty = iQty * -1
                        End If
                        ' Each copy is the Clone of the main line with m_iQtyPos set to the copy
                        ' number, followed by clones of all its condiments with the same
                        ' m_iQtyPos. With StartLineSequence 0, a course holding a main line of
                        ' quantity 2 with one condiment gives course 1, main 2 (pos 1), condiment
                        ' 3 (pos 1), main 4 (pos 2), condiment 5 (pos 2).
                        For iQtyLoop As Integer = 1 To iQty
                            objLine2 = New cKVLine2(m_lDocID, m_dtDocDate)
                            objLine2 = CType(objMain.m_objLine.Clone, cKVLine2)
                            'Only Qty next to Description "1/1/0" (dont bother sending Qty onwards (multiplied out)
                            objLine2.m_iQtyPos = iQtyLoop
                            objLine2.m_iLineSeq = CType(arrNew.Count + 1 + Me.StartLineSequence, Integer)
                            arrNew.Add(objLine2)
                            '>-----------------------<
                            If objMain.m_arrCondLines IsNot Nothing AndAlso objMain.m_arrCondLines.Count > 0 Then
                                For Each objCond As cKVLine2 In objMain.m_arrCondLines
                                    objLine2 = New cKVLine2(m_lDocID, m_dtDocDate)
                                    objLine2 = CType(objCond.Clone, cKVLine2)
                                    objLine2.m_iQtyPos = iQtyLoop
                                    'Only Qty next to Description "1/1/0" (dont bother sending Qty onwards (multiplied out)
                                    objLine2.m_iLineSeq = CType(arrNew.Count + 1 + Me.StartLineSequence, Integer)
                                    arrNew.Add(objLine2)
                                Next
                            End If
                            '>-----------------------<
                        Next iQtyLoop
                    Next objMain
                End If
            Next objCat
            '>==============================================<
            'send footers
            If m_arrKV2Footers.Count > 0 Then
                ' Footers follow all courses, each cloned with quantity position 1 and the next
                ' sequence number; they are added even when no course produced rows.
                For Each objLine3 As cKVLine2 In m_arrKV2Footers
                    objLine2 = New cKVLine2(m_lDocID, m_dtDocDate)
                    objLine2 = CType(objLine3.Clone, cKVLine2)
                    objLine2.m_iQtyPos = 1
                    '***** // Seq No [ 1 0/9 0/0 ]
                    objLine2.m_iLineSeq = CType(arrNew.Count + 1 + Me.StartLineSequence, Integer)
                    arrNew.Add(objLine2)
                Next
            End If
            '>==============================================<
        End If
        Return arrNew

    End Function

#End Region


End Class
