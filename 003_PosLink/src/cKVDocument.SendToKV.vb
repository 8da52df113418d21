' Sends a kitchen video document to its device and exchanges order status, line edits and order
' lists with KV2 devices over the network. SendToKV picks the device record (a test record if one
' was set, otherwise a cache lookup by KVNo), copies its price option, runs Init, then calls
' SendToKVProc either directly or on a new thread. SendToKVProc chooses TCP or serial output by
' the record's comms type and can queue failed documents in cPrinterErrors. The context fields
' m_szAppPath, m_objThisEcr, m_bStoreError and m_objKVRec are shared with those threads, so they
' must be assigned before a send or status update starts. UpdateDetail and GetKVOrders try each
' normal master KV2 device, then each M2 master, and stop at the first that succeeds.
Option Explicit On
Imports System.Threading
Imports EposComms
Imports EposDatabase
Imports EposDatabase.cRestaurantStatus

Partial Public Class cKVDocument
    Private m_lKVNo As Int64 = 0
    Private m_bMoveTable As Boolean = False
    Private m_iTillNo As Integer = 0
    Private m_bShowQty As Boolean = True
    Private m_dTaxTotal As Double = 0
    Private m_dTotal As Double = 0
    Private m_dSubTotal As Double = 0
    Private m_bShowCondQty As Boolean = True
    Private m_szClerkName As String = String.Empty
    Private m_lClerkID As Int64 = 0
    Private m_bRefund As Boolean = False
    ''' <summary>
    ''' Set by the constructor to a new GUID followed by ".KV", so each document gets its own name.
    ''' </summary>
    Private m_szDocumentName As String = String.Empty
    Private m_szLastError As String = String.Empty
    Private m_bKVSeatsInSeatingNumberOrder As Boolean = False
    ''' <summary>
    ''' Holds cKVLine items. PrintSerial sends them in order, SendToKVsLocalReceipt prints them, and
    ''' the ShowPrice setter pushes its flag into each one.
    ''' </summary>
    Private m_arrLines As New ArrayList
    ''' <summary>
    ''' Holds cKVLine2 items. AddTestPrintLines fills it for non-M2 devices, and the local receipt
    ''' prints only those of line type eLine.
    ''' </summary>
    Private m_arrKV2Lines As New ArrayList
    Private m_arrKV2Keys As New Hashtable
    Private m_arrKV2Footers As New ArrayList
    Private m_arrKV2Courses As New SortedList
    Private m_arrQSRStatus As New ArrayList
    Private m_arrKVM2Status As New ArrayList
    Private m_arrKV2SendLines As New ArrayList

    Private m_lOrderNo As Int64 = 0
    Private m_lDocID As Int64 = 0
    Private m_dtOrderStatusTime As New cDateClass

    Private m_bShowPrice As Boolean = True
    ''' <summary>
    ''' Set by the five-argument SendToKV and by UpdateOrderStatusThread. PrintSerial and
    ''' SendToKVsLocalReceipt read it when building their comms and print objects.
    ''' </summary>
    Private m_szAppPath As String = String.Empty
    Private m_lBillNo As Int64 = 0
    Private m_szTillDesc As String = String.Empty
    Private m_szLocationDesc As String = String.Empty
    Private m_szDocumentGUID As String = String.Empty
    ''' <summary>
    ''' When True, a send or generation failure passes this document to
    ''' cPrinterErrors.AddErrorDocument so it can be printed later.
    ''' </summary>
    Private m_bStoreError As Boolean = False

    Private m_arrAllergens As New ArrayList


#Region "Properties"

    ''' <summary>
    ''' This getter and the next three turn a Nothing field into String.Empty, so callers can use
    ''' Length without a null check.
    ''' </summary>
    Public Property QSRCourseName As String
        Get
            If m_szQSRCourseName Is Nothing Then Return String.Empty
            Return m_szQSRCourseName
        End Get
        Set(value As String)
            m_szQSRCourseName = value
        End Set
    End Property

    Public Property WebOrderPhone As String
        Get
            If m_szWebOrderPhone Is Nothing Then Return String.Empty
            Return m_szWebOrderPhone
        End Get
        Set(value As String)
            m_szWebOrderPhone = value
        End Set
    End Property

    Public Property TableDescription As String
        Get
            If m_szTableDescription Is Nothing Then Return String.Empty
            Return m_szTableDescription
        End Get
        Set(value As String)
            m_szTableDescription = value
        End Set
    End Property

    Public Property SeatingAreaDesc As String
        Get
            If m_szSeatingAreaDesc Is Nothing Then Return String.Empty
            Return m_szSeatingAreaDesc
        End Get
        Set(value As String)
            m_szSeatingAreaDesc = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the getters above, this one returns the field as stored, so it returns Nothing if
    ''' Nothing was assigned.
    ''' </summary>
    Public Property LocationDesc As String
        Get
            Return m_szLocationDesc
        End Get
        Set(value As String)
            m_szLocationDesc = value
        End Set
    End Property

    Public Property ShowCondQty As Boolean
        Get
            Return m_bShowCondQty
        End Get
        Set(value As Boolean)
            m_bShowCondQty = value
        End Set
    End Property

    Public Property ShowQty As Boolean
        Get
            Return m_bShowQty
        End Get
        Set(value As Boolean)
            m_bShowQty = value
        End Set
    End Property


    Public Property SubTotal() As Double
        Get
            Return m_dSubTotal
        End Get
        Set(Value As Double)
            m_dSubTotal = Value
        End Set
    End Property


    Public Property TaxTotal() As Double
        Get
            Return m_dTaxTotal
        End Get
        Set(Value As Double)
            m_dTaxTotal = Value
        End Set
    End Property

    Public Property Total() As Double
        Get
            Return m_dTotal
        End Get
        Set(Value As Double)
            m_dTotal = Value
        End Set
    End Property

    ''' <summary>
    ''' Existing lines are updated only when the value actually changes; lines added after the
    ''' change are not touched by this setter. SendToKV assigns this from the device record before
    ''' Init runs.
    ''' </summary>
    Public Property ShowPrice As Boolean
        Get
            Return m_bShowPrice
        End Get
        Set(value As Boolean)
            If Not m_bShowPrice = value Then
                m_bShowPrice = value

                For Each objLine As cKVLine In m_arrLines
                    objLine.m_bShowPrice = value
                Next
            End If
        End Set
    End Property

#End Region
    Public Property TillNo() As Int32
        Get
            Return m_iTillNo
        End Get
        Set(ByVal Value As Int32)
            m_iTillNo = Value
        End Set
    End Property

    Public Property OrderNo() As Int64
        Get
            Return m_lOrderNo
        End Get
        Set(ByVal Value As Int64)
            m_lOrderNo = Value
        End Set
    End Property

    Public Property PriorityOrder() As Boolean
        Get
            Return m_bPriorityOrder
        End Get
        Set(ByVal Value As Boolean)
            m_bPriorityOrder = Value
        End Set
    End Property

    Public Property ClerkName() As String
        Get
            Return m_szClerkName
        End Get
        Set(ByVal Value As String)
            m_szClerkName = Value
        End Set
    End Property

    Public Property ClerkID() As Int64
        Get
            Return m_lClerkID
        End Get
        Set(ByVal Value As Int64)
            m_lClerkID = Value
        End Set
    End Property

    Public Property Refund() As Boolean
        Get
            Return m_bRefund
        End Get
        Set(ByVal Value As Boolean)
            m_bRefund = Value
        End Set
    End Property

    ''' <summary>
    ''' Only records the identity and dates. The device record, the lines and the comms context are
    ''' supplied later through other members before SendToKV is called.
    ''' </summary>
    Public Sub New(ByVal lDocID As Int64, ByVal dtDocDate As Date, szPosLinkVersion As String, ByVal dtBusDate As Date)
        m_szDocumentName = System.Guid.NewGuid.ToString & ".KV"
        m_lDocID = lDocID
        m_dtDocDate = dtDocDate
        m_dtBusDate = dtBusDate
        m_szPosLinkVer = szPosLinkVersion
    End Sub


    Public ReadOnly Property DocID() As Int64
        Get
            Return m_lDocID
        End Get
    End Property

    ''' <summary>
    ''' Does the actual output, using m_objKVRec chosen by SendToKV. A comms type other than TCP or
    ''' RS232 matches no case, so the result object built on the first line is returned unchanged
    ''' and nothing is sent.
    ''' </summary>
    Private Function SendToKVProc() As cSendToKVResult
        Dim objResult As New cSendToKVResult

        objResult.m_szError = String.Empty

        If m_objKVRec IsNot Nothing Then

            Select Case m_objKVRec.m_eCommsType

                Case cKitchenVideo.eNumCommsType.eTCPPort
                    objResult = PrintTCP()

                Case cKitchenVideo.eNumCommsType.eRS232
                    objResult = PrintSerial()

            End Select

            ' A failed document is queued only when this document was told to store errors. A
            ' successful send is never queued.
            If m_bStoreError Then

                If objResult.m_bOK = False Then
                    'Store this document for later printing
                    cPrinterErrors.AddErrorDocument(Me)
                End If
            End If

        Else
            objResult.m_bOK = False
            objResult.m_szError = "No KV Record"
        End If

        Return objResult
    End Function

    Public ReadOnly Property RouteTo1() As Boolean
        Get
            Return m_bRouteTo1
        End Get
    End Property

    ''' <summary>
    ''' Builds dummy content for a test print on objPrinterRec. Setting m_objTestPrintRec makes
    ''' SendToKV use this record instead of looking one up in the cache. M2 devices get QSR journal
    ''' lines, and other models get a grid of KV2 item lines.
    ''' </summary>
    Public Sub AddTestPrintLines(ByVal objThisEcr As cECRRec, ByVal objPrinterRec As cKitchenVideoRec)

        Dim dtNow As Date = Date.Now()
        ' The three arrays have 17 slots (0 to 16). The loops below fill slots 1 to 16, and slot 0
        ' is never set.
        Dim bStdKVS(16) As Boolean
        Dim bJournals(16) As Boolean
        Dim iPrinterOrder(16) As Integer
        Dim iFoodCount As Integer = 1
        Dim objKVPrinter As New cKPKVOptions
        Dim iTest As Integer = -1
        ' Clears every journal flag, so none of the printer slots passed to AddKV2Line is treated
        ' as a journal.
        For i As Integer = 0 To bJournals.Length - 1
            bJournals(i) = False
        Next


        If objPrinterRec.m_eModelNo = cKitchenVideo.eNumKVModels.eKVM2 Then
            ' M2 Test Prints

            m_bRouteTo1 = True
            m_iTillNo = objThisEcr.EcrNo

            Me.SeatingAreaDesc = "Test"

            Me.TillDesc = objThisEcr.Description

            ' Fixed check number used for every test QSR line, so test tickets share one check.
            m_lQSRCheckNo = 9999999

            For i As Integer = 1 To bStdKVS.Length - 1

                ' A mapped order of 1 or more is kept for that slot. Lower values leave the slot
                ' at 0, but the slot is still marked as a standard KV.
                iTest = objKVPrinter.Mapping(cKPKVOptions.ePrinterRecType.eKVM2, i)

                If iTest >= 1 Then
                    iPrinterOrder(i) = iTest
                End If

                'Otherwise means a journal
                bStdKVS(i) = True

            Next

            m_objTestPrintRec = objPrinterRec

            ' The outer loop runs once (j = 1), so the M2 test adds exactly two journal lines,
            ' "TEST 1" and "TEST 2", with food counters 1 and 2.
            For j = 1 To 1
                For i As Integer = 1 To 2

                    Me.AddQSRLine(iFoodCount, 1, "TEST " & CStr(i), 1, 10.0#, False, False, j, cKVDocument.cKVLine2.eNumKV2LineType.eJournalLine, 0, 0, 0.00#, Date.Now, 0.00#, 0, Date.Now, String.Empty, String.Empty, iFoodCount,
                                  1, 1, iFoodCount, 0, 1, m_lQSRCheckNo, 0, 0.0, cTransItem.eCorrectionType.eNotSpecified)
                    iFoodCount += 1

                Next
            Next


        Else
            ' Not M2


            For i As Integer = 1 To bStdKVS.Length - 1

                ' Uses the same eKVM2 mapping query as the M2 branch to fill the printer order for
                ' slots 1 to 16.
                iTest = objKVPrinter.Mapping(cKPKVOptions.ePrinterRecType.eKVM2, i)

                If iTest >= 1 Then
                    iPrinterOrder(i) = iTest
                End If

                'Otherwise means a journal
                bStdKVS(i) = True

            Next


            m_objTestPrintRec = objPrinterRec


            For iSeatNo As Integer = 1 To 3

                For iLine As Integer = 1 To 4

                    AddKV2Line(iFoodCount, 1, "TEST " & iLine, 1, 10.0#, False, False, iSeatNo, 0, False, False, True, False, False, 1, False, 1, 0, Date.Now, 0, 0, 0, bStdKVS, iPrinterOrder, dtNow, String.Empty, String.Empty, False, 0, False, bJournals, 0)
                    iFoodCount += 1

                Next
            Next

        End If


    End Sub

    'Handles the sending of the KV document

    Public Function SendToKV(ByVal bOnThread As Boolean) As cSendToKVResult

        Dim objResult As New cSendToKVResult
        Dim objKV As New cKitchenVideo

        objResult.m_szError = String.Empty

        ' A test record takes priority, so a test print reaches its chosen device even when that
        ' device is not in the cache.
        If m_objTestPrintRec Is Nothing Then
            m_objKVRec = objKV.FindCache(Me.KVNo)
        Else
            m_objKVRec = m_objTestPrintRec
        End If

        If m_objKVRec IsNot Nothing Then

            'Setup any customised options for the KitchenVideo Printer
            Me.ShowPrice = m_objKVRec.ShowPrice

            'Initialise all of the required lists and read reports etc
            objResult = Init()

            ' When Init says the document should not print, its result is returned as is, with no
            ' send, no LastError update and no error storing.
            If objResult.m_bOKToPrint Then
                If objResult.m_bOK Then

                    If bOnThread Then

                        ' On the threaded path the result returned here only reports whether the
                        ' thread started. SendToKVThread discards SendToKVProc's result, so the
                        ' outcome shows only through LastError or the stored error document.
                        Dim objKVThread As New System.Threading.Thread(New ThreadStart(AddressOf SendToKVThread))

                        objKVThread.Name = "KVDOC PrintThread"

                        Try
                            objKVThread.Start()
                            objResult.m_bOK = True
                        Catch ex As Exception
                            objResult.m_bOK = False
                            objResult.m_szError = ex.Message
                        End Try

                    Else
                        ' The synchronous path returns the real send result, including any error
                        ' text from PrintTCP or PrintSerial.
                        objResult = SendToKVProc()
                    End If

                Else
                    'Failed to generate the document correctly
                    Me.LastError = objResult.m_szError

                    'Store this document for later printing incase of error
                    If m_bStoreError Then
                        ' A document is queued only if Init produced error text. A failure with an
                        ' empty message is not stored.
                        If Me.LastError.Length > 0 Then
                            cPrinterErrors.AddErrorDocument(Me)
                        End If
                    End If
                End If
            End If

        Else
            objResult.m_bOK = False
            objResult.m_szError = "No KV Record"
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Sets the context fields before delegating. When bOnThread is True the send thread reads
    ''' these fields rather than arguments, so they must be in place before it starts.
    ''' </summary>
    Public Function SendToKV(ByVal szAppPath As String, objThisEcr As cECRRec, ByVal bStoreError As Boolean, ByVal bOnThread As Boolean, bRouteTo1 As Boolean) As cSendToKVResult

        'Added this one for callers that do not go through the cash register
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_bStoreError = bStoreError
        m_bRouteTo1 = bRouteTo1

        Return SendToKV(bOnThread)

    End Function

    ''' <summary>
    ''' Runs on the thread started by SendToKV. Sends to M2 models are serialised on m_objSendLock,
    ''' while other models send without a lock. Exceptions are swallowed so the thread ends quietly.
    ''' </summary>
    Private Sub SendToKVThread()
        Dim bLock As Boolean = False

        If m_objKVRec IsNot Nothing Then
            Select Case m_objKVRec.m_eModelNo
                Case cKitchenVideo.eNumKVModels.eKVM2
                    bLock = True
            End Select
        End If

        If bLock Then

            SyncLock m_objSendLock
                Try
                    SendToKVProc()
                Catch ex As Exception
                End Try
            End SyncLock

        Else
            Try
                SendToKVProc()
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Sends the document through a serial port on another till. It connects to the till that the
    ''' device is attached to, opens that till's COM port remotely, sends every line and then the
    ''' terminator, and closes the port. LastError is cleared on success and set to the error on
    ''' failure.
    ''' </summary>
    Private Function PrintSerial() As cSendToKVResult

        Dim iThreadID As Int64
        iThreadID = Thread.CurrentThread.ManagedThreadId

        Dim nw As New cTCPClient2(m_szAppPath, m_objThisEcr)

        Dim objResult As New cSendToKVResult

        objResult.m_szError = String.Empty

        Dim objActiveTillRec As cECRRec = Nothing

        'Find an "active" running till
        objActiveTillRec = cIRCFile.FindTerminal(m_objKVRec.m_iAttachedToEcr, gblOptions.cThisECR)

        'This handles the KV devices on the correct terminal
        If Not objActiveTillRec Is Nothing Then
            ' The device hangs off the till found above, so the connection goes to that till and
            ' not to the device itself. 16000 is the value handed to Connect.
            If nw.Connect(objActiveTillRec, 16000) Then

                ' The port name is built from the record, for example a comm port of 3 gives
                ' "COM3". Handshake is CTS/RTS at the record's baud rate.
                If nw.OpenComPort("COM" & CStr(m_objKVRec.m_lCommPort), m_objKVRec.m_lBaudRate, 0, 3, cPrinters.eHandShake.eCTSRTS, 300, False, True).m_eResult = cTCPClient2.eComPortStatus.eComOpen Then


                    ' Success needs the port to open and every line and terminator send to be
                    ' answered OK.
                    objResult.m_bOK = True

                    'Actually send the data now !
                    For Each objLine As cKVDocument.cKVLine In m_arrLines
                        ' A failed line does not stop the loop: later lines and the terminator are
                        ' still sent, and the error text is the same for any failure.
                        If nw.SendAndReply(objLine.PluByteArray(), 0).Status <> cTCPDataBuffer2.StatusTypes.eOK Then
                            objResult.m_bOK = False
                            objResult.m_szError = "Failed To Send Data"
                        End If
                    Next

                    'Send the terminating code
                    If nw.SendAndReply(FinalByteArray(), 0).Status <> cTCPDataBuffer2.StatusTypes.eOK Then
                        objResult.m_bOK = False
                        objResult.m_szError = "Failed To Send Data"
                    End If

                    'Close the port - we've finished with it.
                    nw.CloseComPort()

                Else
                    objResult.m_szError = "Failed To Open Remote COM: " & CStr(m_objKVRec.m_lCommPort)
                    objResult.m_bOK = False
                End If

                ' Reached only when the connection succeeded, whether or not the port opened.
                nw.Disconnect()

            Else
                ' objActiveTillRec is known to be set here, so its address can be quoted in the
                ' message.
                objResult.m_szError = "Failed To Connect To Print Server On: " & objActiveTillRec.IPAddress
                objResult.m_bOK = False
            End If
        Else
            objResult.m_szError = "Terminal: " & CStr(m_objKVRec.m_iAttachedToEcr) & " Not Found In IRC Network"
            objResult.m_bOK = False
        End If

        If objResult.m_bOK Then
            Me.LastError = String.Empty
        Else
            Me.LastError = objResult.m_szError
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Prints the document as a kitchen ticket on printer lPrinterNo of this till instead of its
    ''' screen (the screen failed): its track, bill and covers, then each item line. False, with
    ''' LastError, when it did not print.
    ''' </summary>
    Public Function SendToKVsLocalReceipt(ByVal lPrinterNo As Long, ByVal szCurrencySymbol As String) As Boolean
        ' The document is labelled with the KV number so the printout shows which screen's order
        ' it replaces.
        Dim objDoc As New cPrintDocument
        objDoc.PrinterNo = lPrinterNo
        objDoc.CurrencyChar = szCurrencySymbol
        objDoc.DocDesc = "KV " & Me.KVNo
        Dim objLine As New cPrintDocLine
        ' The header names the table or tab by TransOffset. Other track types get no header line.
        Select Case Me.TransType
            Case cTransaction.eTrackType.CT_TABLE
                objLine.AddTableLine(cUsrTxt.Txt("Table") & ":", CStr(Me.TransOffset), Me.TransOffset, False, True, True)
                objDoc.AddLine = objLine
            Case cTransaction.eTrackType.CT_TAB
                objLine.AddTabLine(cUsrTxt.Txt("Tab") & ":", Me.TransOffset, False, True, True)
                objDoc.AddLine = objLine
        End Select
        ' Track name, bill number and covers are each printed only when present: a non-empty name,
        ' a bill above 0, covers above 0.
        If Me.TrackName.Length > 0 Then
            objLine = New cPrintDocLine
            objLine.AddTrackNameLine(Me.TrackName)
            objDoc.AddLine = objLine
        End If
        If Me.BillNo > 0 Then
            objLine = New cPrintDocLine
            objLine.AddBillNoLine(cUsrTxt.Txt("Bill") & ":", Me.BillNo, True)
            objDoc.AddLine = objLine
        End If
        If Me.Covers > 0 Then
            objLine = New cPrintDocLine
            objLine.AddCoversLine(cUsrTxt.Txt("Covers") & ":", Me.Covers, False)
            objDoc.AddLine = objLine
        End If
        objDoc.AddBlankLine()
        ' Only lines that report themselves as kitchen item lines are printed, so other line types
        ' in m_arrLines are skipped.
        For Each objKVLine As cKVLine In m_arrLines
            If objKVLine.IsKPItemLine Then
                objLine = New cPrintDocLine
                objLine.AddKPItem(szCurrencySymbol, objKVLine.m_szDesc, objKVLine.m_iQty, objKVLine.m_dValue, objKVLine.m_bSoldAsCondiment, CInt(objKVLine.m_lPrintGroup), objKVLine.m_lPluNo,
                                  objKVLine.m_bErrorCorrected, False, 0, CInt(objKVLine.m_lModifierNo), objKVLine.m_bHasCondiments, objKVLine.m_bDBLHeight, objKVLine.m_bDBLWidth,
                                  objKVLine.m_bRed, False, objKVLine.m_bBold, False, False, 0, 0, False, 0, 0)
                objDoc.AddLine = objLine
            End If
        Next
        ' KV2 lines also pass weight, seat number, ad hoc condiment flag and comp values, which
        ' the m_arrLines call above fills with zeros and False.
        For Each objKV2Line As cKVLine2 In m_arrKV2Lines
            If objKV2Line.m_eLineType = cKVLine2.eNumKV2LineType.eLine Then
                objLine = New cPrintDocLine
                objLine.AddKPItem(szCurrencySymbol, objKV2Line.Description, objKV2Line.m_iQty, objKV2Line.m_dValue, objKV2Line.m_bSoldAsCondiment, CInt(objKV2Line.m_lPrintGroup), objKV2Line.m_lPluNo,
                                  objKV2Line.m_bErrorCorrected, False, 0, CInt(objKV2Line.m_lModifierNo), objKV2Line.m_bHasCondiments, objKV2Line.m_bDBLHeight, objKV2Line.m_bDBLWidth,
                                  objKV2Line.m_bRed, False, objKV2Line.m_bBold, False, False, objKV2Line.m_dWeight, objKV2Line.m_iSeatNo, objKV2Line.m_bAdHocCondiment, objKV2Line.m_dCompValue, objKV2Line.m_dTotalValueExcludingComps)
                objDoc.AddLine = objLine
            End If
        Next
        Dim szError As String = String.Empty
        Dim bPrinted As Boolean = objDoc.Print(m_szAppPath, m_objThisEcr, False, szError, 1)
        ' LastError is overwritten either way, so a successful print clears any earlier error.
        Me.LastError = If(bPrinted, String.Empty, szError)
        Return bPrinted
    End Function

    'Handles the call in a separate thread to finish 
    Public Sub UpdateOrderStatusThread(szAppPath As String, objThisEcr As cECRRec, ByVal eStatus As cKVDocHeadRec.eOrderStatus)

        ' UpdateOrderStatusProc reads these fields and not arguments, so they are assigned before
        ' the thread is created.
        m_eStatus = eStatus
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr

        Dim objKVThread As New System.Threading.Thread(New ThreadStart(AddressOf UpdateOrderStatusProc))
        objKVThread.Start()

    End Sub

    Private Sub UpdateOrderStatusProc()

        ' m_objLock serialises the status updates started on this object's threads so they do not
        ' run at the same time.
        SyncLock m_objLock
            UpdateOrderStatus(m_szAppPath, m_objThisEcr, m_lDocID, m_eStatus)
        End SyncLock

    End Sub


    'Handles the updating of the status through the network for everyterminals
    Public Function UpdateOrderStatus(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal lKVDocID As Int64, ByVal eNewStatus As cKVDocument.cKVDocHeadRec.eOrderStatus) As cUpdateOrderStatusResult

        Dim nw As New EposComms.cTCPClient2(szAppPath, objThisEcr)
        Dim dtStatusNow As Date = Date.Now
        ' Fields are separated by Chr(2): document id, status as its underlying number, then day,
        ' month, year, hour, minute and second, without zero padding, so minute 7 is sent as "7".
        Dim szData As String = lKVDocID & Chr(2) & eNewStatus & Chr(2) & dtStatusNow.Day & Chr(2) & dtStatusNow.Month & Chr(2) & dtStatusNow.Year & Chr(2) & dtStatusNow.Hour & Chr(2) & dtStatusNow.Minute & Chr(2) & dtStatusNow.Second
        Dim objResult As New cUpdateOrderStatusResult
        Dim objKVs As Hashtable
        Dim objKVRec As cKitchenVideoRec
        Dim eJobStatus As cTCPDataBuffer2.StatusTypes

        Dim objKV As New cKitchenVideo
        objResult.m_szError = String.Empty

        objKVs = objKV.GetCache()

        If objKVs IsNot Nothing Then

            For Each objEnt As DictionaryEntry In objKVs

                objKVRec = objEnt.Value

                'Send to kitchen devices only
                If objKVRec.m_eModelNo = cKitchenVideo.eNumKVModels.eKV2 Then

                    If nw.Connect(objKVRec.IPAddress, 27000) Then
                        eJobStatus = nw.InitKVJob(cTCPServer2.IRCKV2JobTypes.eIRCGetKVLink2, szData, 30).Status
                        If eJobStatus <> cTCPDataBuffer2.StatusTypes.eOK Then
                            objResult.m_bError = True
                            objResult.m_szError = "Failed To Send Data To: " & objKVRec.IPAddress
                        End If
                    Else
                        objResult.m_bError = True
                        objResult.m_szError = "Failed To Connect To: " & objKVRec.IPAddress
                    End If

                    ' Called after every attempt, including a failed connect, so the single client
                    ' can be reused for the next device.
                    nw.Disconnect()

                End If
            Next

        Else
            ' No kitchen vdeos to send to


        End If

        Return objResult

    End Function

    'This function area handles changing of an line on a KV2 ticket, say a chicken changed to fish
    Private Function UpdateDetailProc(ByVal lKVDocID As Int64, ByVal lLineNum As Int64, ByVal iQtySubPos As Int32, ByVal szField As String, ByVal szVal As String, ByVal szIPAddress As String, ByVal szAppPath As String, ByVal objThisEcr As cECRRec) As cUpdateDetailProcResult

        Dim objData As cTCPDataBuffer2
        Dim nw As New EposComms.cTCPClient2(szAppPath, objThisEcr)
        Dim szData As String
        Dim objResult As New cUpdateDetailProcResult

        ' Chr(2)-separated: document id, line number, quantity position, field name, new value,
        ' and a constant "1" as the last field.
        szData = lKVDocID & Chr(2) & lLineNum & Chr(2) & iQtySubPos & Chr(2) & szField & Chr(2) & szVal & Chr(2) & "1"

        objResult.m_szError = String.Empty

        If nw.Connect(szIPAddress, 27000) Then

            objData = nw.InitKVJob(cTCPServer2.IRCKV2JobTypes.eIRCUpdateDetail2, szData, 30)

            If objData.Status = cTCPDataBuffer2.StatusTypes.eOK Then

                ' A reply status other than 0 or 1 matches neither case and leaves m_bResult as
                ' initialised.
                Select Case CInt(objData.GetDataArrayValue(0))
                    Case 0 ' Error Condition
                        objResult.m_szError = objData.GetDataArray(1)
                        objResult.m_bResult = False

                    Case 1 ' Success Condition
                        objResult.m_bResult = True

                End Select
            Else
                objResult.m_szError = "Failed To Send Data"
                objResult.m_bResult = False
            End If

        Else
            objResult.m_szError = "Failed To Connect To: " & szIPAddress
            objResult.m_bResult = False
        End If

        ' Disconnect runs even when Connect failed, and the result already describes the failure.
        nw.Disconnect()

        Return objResult
    End Function

    'This junction handles the reading of the KV devices, creating a KV2 "ticket" and then populating it with the file details
    Private Function GetKVOrdersProc(ByVal iType As Int32, ByVal lOffset As Int64, ByVal iOrderStatus As Int32, ByVal bOpenOnly As Boolean, ByVal szIPAddress As String,
                                    ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal lSeatingArea As Int64) As cGetKVOrdersResult

        Dim objData As cTCPDataBuffer2
        Dim nw As New EposComms.cTCPClient2(szAppPath, objThisEcr)
        Dim szData As String
        Dim objResult As New cGetKVOrdersResult
        Dim i As Int32
        Dim iOrderCnts As Int32
        Dim szPackets() As String


        ' Chr(2)-separated request. The Boolean is converted by concatenation, so it is sent as
        ' "True" or "False".
        szData = iType & Chr(2) & lOffset & Chr(2) & iOrderStatus & Chr(2) & bOpenOnly & Chr(2) & lSeatingArea

        objResult.m_szError = String.Empty

        'Connect to the kitchen printer
        If nw.Connect(szIPAddress, 27000) Then

            'Send the data to the CReader machine to get a summary of what is available
            objData = nw.InitKVJob(cTCPServer2.IRCKV2JobTypes.eIRCGetKVS2, szData, 30)

            If objData.Status = cTCPDataBuffer2.StatusTypes.eOK Then

                Select Case CInt(objData.GetDataArrayValue(0))

                    Case 0 ' Error Condition

                        objResult.m_szError = objData.GetDataArray(1)

                    Case 1 ' Success Condition


                        ' Element 1 of the summary is the order count, and each order is requested
                        ' by its zero-based index as text: a count of 3 sends "0", "1" and "2". A
                        ' count of 0 runs no requests and leaves m_bResult as initialised.
                        For i = 0 To CInt(objData.GetDataArrayValue(1)) - 1

                            Dim iCounter As Int32

                            'For each one found then get the full details and data
                            objData = nw.SendAndReply(CStr(i), 0)

                            If objData.Status = cTCPDataBuffer2.StatusTypes.eOK Then

                                ' Each good reply sets success and each failed reply clears it, so
                                ' the final flag reflects the last request. Orders already decoded
                                ' remain in the array.
                                objResult.m_bResult = True
                                Dim objOrder As New cKVDocHeadRec
                                iCounter = 0

                                ' One reply holds many Chr(2)-separated packets. Each is decoded
                                ' into the same header record, and condiments are built only after
                                ' all packets are read.
                                szPackets = objData.DataString.Split(Chr(2))

                                If szPackets IsNot Nothing AndAlso szPackets.Length > 0 Then

                                    For Each sz As String In szPackets
                                        objOrder.DecodePacket(sz)
                                    Next

                                    objOrder.MakeCondiments()

                                    If objResult.m_arrOrders Is Nothing Then
                                        iCounter = 0
                                    Else
                                        iCounter = objResult.m_arrOrders.Length
                                    End If

                                    ' Grows the array by one and stores the order at the new last
                                    ' index. For example, with 2 orders already held, iCounter is
                                    ' 2 and the array becomes three long.
                                    ReDim Preserve objResult.m_arrOrders(iCounter)
                                    objResult.m_arrOrders(iCounter) = objOrder
                                End If
                            Else
                                'Failed to get a reply packet - so move on - is the call sign screen or something like that
                                objResult.m_szError = "Failed To Send Data"
                                objResult.m_bResult = False
                            End If
                        Next

                End Select
            Else
                objResult.m_szError = "Failed To Send Data"
                objResult.m_bResult = False
            End If
        Else
            objResult.m_szError = "Failed To Connect To: " & szIPAddress
            objResult.m_bResult = False
        End If

        nw.Disconnect()

        Return objResult

    End Function

    ''' <summary>
    ''' Sends a line change to the first master KV2 device that accepts it. Normal masters are tried
    ''' in list order, then M2 masters only if none succeeded. Each attempt is logged with its
    ''' address and KV number.
    ''' </summary>
    Public Function UpdateDetail(ByVal lKVDocID As Int64, ByVal lLineNum As Int64, ByVal iQtySubPos As Int32, ByVal szField As String, ByVal szVal As String, ByVal szAppPath As String, ByVal objThisEcr As cECRRec) As cUpdateDetailProcResult

        Dim arrNormalKVs As New ArrayList
        Dim arrM2KVs As New ArrayList
        Dim objRec As cKitchenVideoRec
        Dim iTryCount As Int32 = 0
        Dim objResult As New cUpdateDetailProcResult

        objResult.m_szError = String.Empty

        ' GetMasterKVS fills the two lists passed in: normal masters into arrNormalKVs and M2
        ' masters into arrM2KVs.
        GetMasterKVS(cKitchenVideo.eNumKVModels.eKV2, arrNormalKVs, arrM2KVs)

        If arrNormalKVs.Count > 0 Then

            For Each objRec In arrNormalKVs

                iTryCount += 1

                objResult = UpdateDetailProc(lKVDocID, lLineNum, iQtySubPos, szField, szVal, objRec.IPAddress, szAppPath, objThisEcr)

                If objResult.m_bResult Then
                    cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "UpdateDetail Sent To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                    Exit For
                Else
                    cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "UpdateDetail Sent FAILED To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                End If

            Next
        End If

        ' The result holds whichever attempt ran last. If every device fails, the caller sees the
        ' last failure's message.
        If objResult.m_bResult = False Then
            If arrM2KVs.Count > 0 Then

                For Each objRec In arrM2KVs
                    iTryCount += 1
                    objResult = UpdateDetailProc(lKVDocID, lLineNum, iQtySubPos, szField, szVal, objRec.IPAddress, szAppPath, objThisEcr)
                    If objResult.m_bResult Then
                        cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "UpdateDetail Sent To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                        Exit For
                    Else
                        cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "UpdateDetail Sent FAILED To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                    End If

                Next
            End If
        End If


        ' A count of 0 means both lists were empty and no device was contacted. For example, one
        ' normal master that failed followed by an M2 success gives iTryCount = 2.
        If iTryCount = 0 Then
            objResult.m_szError = "No KVS To Send Data To"
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Fetches orders from the first master KV2 device that answers, falling back from normal
    ''' masters to M2 masters the same way UpdateDetail does. The enum status is passed on to
    ''' GetKVOrdersProc as an Int32.
    ''' </summary>
    Public Function GetKVOrders(ByVal iType As Int32, ByVal lOffset As Int64, ByVal iOrderStatus As cKVDocHeadRec.eOrderStatus, ByVal bOpenOnly As Boolean, ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal lSeatingArea As Int64) As cGetKVOrdersResult

        Dim arrNormalKVs As New ArrayList
        Dim arrM2KVs As New ArrayList
        Dim objRec As cKitchenVideoRec
        Dim iTryCount As Int32 = 0
        Dim objResult As New cGetKVOrdersResult


        objResult.m_szError = String.Empty

        GetMasterKVS(cKitchenVideo.eNumKVModels.eKV2, arrNormalKVs, arrM2KVs)

        If arrNormalKVs.Count > 0 Then

            For Each objRec In arrNormalKVs
                iTryCount += 1
                objResult = GetKVOrdersProc(iType, lOffset, iOrderStatus, bOpenOnly, objRec.IPAddress, szAppPath, objThisEcr, lSeatingArea)

                If objResult.m_bResult Then
                    cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "GetKVOrders Sent To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                    Exit For
                Else
                    cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "GetKVOrders Sent FAILED To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                End If

            Next
        End If

        ' The M2 list is tried only when no normal master returned a successful order fetch, so an
        ' earlier success skips it entirely.
        If objResult.m_bResult = False Then
            If arrM2KVs.Count > 0 Then

                For Each objRec In arrM2KVs
                    iTryCount += 1
                    objResult = GetKVOrdersProc(iType, lOffset, iOrderStatus, bOpenOnly, objRec.IPAddress, szAppPath, objThisEcr, lSeatingArea)

                    If objResult.m_bResult Then
                        cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "GetKVOrders Sent To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                        Exit For
                    Else
                        cLog.Log(szAppPath, cLog.eLogType.eKitchenVideoComms, "GetKVOrders Sent FAILED To: " & objRec.IPAddress & " NO = " & CStr(objRec.m_lKVNo))
                    End If

                Next
            End If
        End If

        ' Both lists were empty, so no request was made and this message replaces the initial
        ' empty error.
        If iTryCount = 0 Then
            objResult.m_szError = "No KVS To Send Data To"
        End If

        Return objResult

    End Function
End Class
