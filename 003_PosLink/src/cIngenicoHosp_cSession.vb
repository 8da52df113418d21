' Runs one TCP session with an Ingenico payment terminal. Start stores the accepted socket and
' runs DoWork on a worker thread. SendTransaction and CancelTransaction build MessageFrame3
' messages and pass them to SendData. New calls Join, which copies configuration into member
' fields that the rest of the partial class reads. Abort, Close and CloseThread set the shared
' abort flag through SetAbortSession and then release the socket and the thread reference.
Imports EposDatabase.cLog
Imports System.Net.Sockets
Imports EposDatabase
Imports System.Threading
Imports EposComms.cReceiptFormat


Partial Public Class cIngenicoHosp
    Partial Public Class cSession
        ''' <summary>
        ''' Log category used by LogData. Join and SetLogId overwrite it, and SendTransaction forces
        ''' it to EFTIngenico2.
        ''' </summary>
        Public m_eLogID As eLogType = eLogType.EFTIngenico
#Region "Enums"
        ''' <summary>
        ''' Starts as pay-at-table; SendTransaction switches it to pay-at-counter for each counter
        ''' sale or refund.
        ''' </summary>
        Private m_eMethod As eMethod = eMethod.ePayAtTable
        Public Enum eMethod
            ePayAtCounter
            ePayAtTable
        End Enum
#End Region
#Region "Session Member Vars"
        '' States
        Public Enum eState
            NotSet
            AwaitStart
            AwaitStartMarker
            AwaitLength
            AwaitData
            AwaitEndMarker
            AwaitCheckSum
            BadFrame
            CommandReceived
        End Enum

        Public Enum eCommand
            NotSet
            NewSlotSelected
            ModifierSelected
            SlotCleared
            ModifierCleared
            AddBuffDataToPackets
            EndOfReceipt
            AdditionToSlotFlagged
            EndOfTransaction
        End Enum

        ''' <summary>
        ''' Once set, ThreadRunning reports False whether or not the worker thread is still alive.
        ''' </summary>
        Private m_bAbortSession As Boolean = False
        Private m_iReadBufferSize As Integer = 0

        ''' <summary>
        ''' Key returns m_szSessionGUID, which Join regenerates, not this value.
        ''' </summary>
        Private m_szSessionID As String = Guid.NewGuid.ToString
        '' These are our table/tabs etc

        Private m_objLock As Object = New Object
        Private m_szLastPacket As String = ""
        Private m_bGotBroadcatPkt As Boolean = False
        ''' <summary>
        ''' Amount of the last SendTransaction in minor units as text, negative for a refund;
        ''' CancelTransaction reuses it.
        ''' </summary>
        Private m_szSentValue As String = ""
        Private m_bPendingTransactionOutCome As Boolean = False
        Private m_szPosLinkRef As String = ""
        Private m_arrAditionalReports As ArrayList = New ArrayList
        Private m_arrSplitRecords As ArrayList = New ArrayList
        Private m_szCardName As String = ""
        Private m_szMaskedCardNo As String = ""
        Private m_szTransRef As String = ""
        Private m_arrMerchantLines As ArrayList = New ArrayList
        Private m_arrCustomerLines As ArrayList = New ArrayList
        Private m_szAuthCode As String = ""
        Private m_dCashBackValue As Decimal = 0
        Private m_dAuthAmount As Decimal = 0
        Private m_dGratuityValue As Decimal = 0
        Private m_lClerkPinEntered As Long = 0
        Private m_bProcessedTransResult As Boolean = False
#End Region

        ''' <summary>
        ''' All configuration goes through Join, so a rejoin and a new session store fields the same
        ''' way.
        ''' </summary>
        Public Sub New(ByVal szAppPath As String, ByVal bOnlyShowTracksWithBillPrinted As Boolean, ByVal bShowClerks As Boolean, ByVal bShowTables As Boolean, ByVal bShowTabs As Boolean, ByVal dtBusDate As Date, ByVal szLocation As String, ByVal iThisEcrNo As Integer, ByVal szCurrencyCode As String, ByVal iCashMediaNo As Integer, ByVal iStartMarker As Byte, ByVal iEndMarker As Byte, ByVal bInternetOK As Boolean, ByVal iReceiptPrinterNo As Integer, ByVal objThisEcr As cECRRec, ByVal bBillManagerReceiptOnPED As Boolean, ByVal bSendLogo As Boolean, ByVal eLogId As EposDatabase.cLog.eLogType)
            Join(True, szAppPath, bOnlyShowTracksWithBillPrinted, bShowClerks, bShowTables, bShowTabs, dtBusDate, szLocation, iThisEcrNo, szCurrencyCode, iCashMediaNo, iStartMarker, iEndMarker, bInternetOK, iReceiptPrinterNo, objThisEcr, bBillManagerReceiptOnPED, bSendLogo, eLogId)
        End Sub

        Public Sub SetLogId(ByVal eLogId As eLogType)
            m_eLogID = eLogId
        End Sub

#Region "Events"
#End Region

        Private m_szTrackMasterFileName As String = "" 'set to chit no when first part of receipt has a valid logon staff no
        Private m_iTransPos As Integer = 0
        Private m_szReceiptData As String = ""
        Private m_bSendLogo As Boolean = False
        Private m_objCompleteLock As Object = New Object
        Private m_objWorkLock As Object = New Object

#Region "SQL Requests"

        ''' <summary>
        ''' Forces szRet to exactly ibytes characters, truncating or right-padding it, then appends
        ''' it to szdata. Because szRet is ByRef, the caller's variable changes too. Example: szRet
        ''' "12" with ibytes 5 becomes "12000".
        ''' </summary>
        Public Shared Sub PadDataRight(ByRef szdata As String, ByVal ibytes As Integer, ByRef szRet As String, Optional ByVal szPadChar As String = "0")
            If szRet.Length > ibytes Then szRet = Mid(szRet, 1, ibytes)
            If szRet.Length < ibytes Then szRet = szRet.PadRight(ibytes, CChar(szPadChar))
            szdata &= szRet
        End Sub
        ''' <summary>
        ''' Same as PadDataRight but pads on the left, so "12" with ibytes 5 gives "00012". A longer
        ''' value is still cut from its right end.
        ''' </summary>
        Public Shared Sub PadDataLeft(ByRef szdata As String, ByVal ibytes As Integer, ByRef szRet As String, Optional ByVal szPadChar As String = "0")
            If szRet.Length > ibytes Then szRet = Mid(szRet, 1, ibytes)
            If szRet.Length < ibytes Then szRet = szRet.PadLeft(ibytes, CChar(szPadChar))
            szdata &= szRet
        End Sub
        ''' <summary>
        ''' Consumes a fixed-width field from the front of szdata. Example: "ABCDEF" with 2 gives
        ''' szRet "AB" and leaves "CDEF". If szdata is shorter, szRet gets what is left and szdata
        ''' becomes empty.
        ''' </summary>
        Public Shared Sub GetData(ByRef szdata As String, ByVal ibytes As Integer, ByRef szRet As String)
            szRet = Mid(szdata, 1, ibytes)
            szdata = Mid(szdata, ibytes + 1)
        End Sub
#End Region

        ''' <summary>
        ''' Overwrites this session's configuration from the caller's values and can be called again
        ''' on an existing session.
        ''' </summary>
        Public Sub Join(ByVal bFromNew As Boolean, ByVal szAppPath As String, ByVal bOnlyShowTracksWithBillPrinted As Boolean, ByVal bShowClerks As Boolean, ByVal bShowTables As Boolean, ByVal bShowTabs As Boolean, ByVal dtBusDate As Date, ByVal szLocation As String, ByVal iThisEcrNo As Integer, ByVal szCurrencyCode As String, ByVal iCashMediaNo As Integer, ByVal iStartMarker As Byte, ByVal iEndMarker As Byte, ByVal bInternetOK As Boolean, ByVal iReceiptPrinterNo As Integer, ByVal objThisEcr As cECRRec, ByVal bBillManagerReceiptOnPED As Boolean, ByVal bSendLogo As Boolean, ByVal eLogId As EposDatabase.cLog.eLogType)
            m_eLogID = eLogId
            m_iStartMarker = iStartMarker
            m_iEndMarker = iEndMarker
            m_szAppPath = szAppPath
            m_bSendLogo = bSendLogo
            m_bInternetOK = bInternetOK
            m_bBillManagerReceiptOnPED = bBillManagerReceiptOnPED

            ' A fresh GUID on every call means Key changes whenever the session is rejoined, so
            ' any lookup keyed on the old value no longer matches.
            m_szSessionGUID = Guid.NewGuid.ToString

            m_bOnlyShowTracksWithBillPrinted = bOnlyShowTracksWithBillPrinted
            m_bShowClerks = bShowClerks
            m_bShowTables = bShowTables
            m_bShowTabs = bShowTabs
            m_iCashMediaNo = iCashMediaNo
            m_szCurrencyNumberCode = szCurrencyCode
            m_iThisEcrNo = iThisEcrNo
            m_iReceiptPrinterNo = iReceiptPrinterNo
            m_objThisEcr = objThisEcr
        End Sub

        ''' <summary>
        ''' The default state (no error, empty text) means the request was handed on. Only
        ''' SendTransaction sets the error, when the device is not connected.
        ''' </summary>
        Public Class cSendTransactionResult
            Public m_bError As Boolean = False
            Public m_szError As String = ""
        End Class

#Region "Check Sums"

        ''' <summary>
        ''' Sends a Sale-type frame with an extra CMD=CANCEL parameter, using the current currency
        ''' and ECR number. The returned result is never marked as an error.
        ''' </summary>
        Public Function CancelTransaction() As cSendTransactionResult
            Dim objReturn As New cSendTransactionResult

            Dim objMsg As New MessageFrame3
            objMsg.Amount = 0
            objMsg.Currency = m_szCurrencyNumberCode
            objMsg.EposNo = m_iThisEcrNo
            ' Overrides the zero set above, so the cancel carries the same amount text as the last
            ' SendTransaction.
            objMsg.Amount = m_szSentValue
            objMsg.PaymentMode = eTransPayMode.EFTApplicationWillDecideTransactionHandling
            objMsg.PaymentType = eTransPayType.Sale
            objMsg.AddExParam("CMD", "CANCEL")
            SendData(objMsg.SendString, True)

            Return objReturn
        End Function

        Public Function SendTransaction(ByVal dValue As Decimal, ByVal bRefund As Boolean, ByVal iEcrNo As Integer, ByVal szRef As String, ByVal objDevice As cEFTDeviceRec, ByVal objCurrencyObj As cCurrencylist) As cSendTransactionResult
            Dim objReturn As New cSendTransactionResult
            ' Clears per-transaction state before anything is sent, so stale packets or results
            ' from a previous sale are not mixed into this one.
            m_eMethod = eMethod.ePayAtCounter

            m_szLastPacket = ""
            m_bGotBroadcatPkt = False


            m_bIsRefund = bRefund
            m_iThisEcrNo = iEcrNo
            m_bProcessedTransResult = False

            m_objDevice = objDevice
            m_szPosLinkRef = szRef

            m_dSentCashBackVal = 0
            m_eLogID = eLogType.EFTIngenico2

            If objCurrencyObj IsNot Nothing Then
                m_szCurrencyNumberCode = objCurrencyObj.NumericCode
            Else
                ' 826 is the ISO 4217 numeric code for pound sterling, used when no currency
                ' object is given.
                m_szCurrencyNumberCode = "826"
            End If

            ' These resets happen before the connection check, so a "Device Not Connected" result
            ' still leaves the session cleared.
            ResetValues()
            ResetMemberVars()

            If Not m_bIsRefund Then
                ' Converts to minor units with CLng rounding. Example: 12.34 gives "1234", and the
                ' same refund gives "-1234". Invariant culture keeps the digits free of group
                ' separators.
                m_szSentValue = CLng(dValue * 100).ToString(System.Globalization.CultureInfo.InvariantCulture)
            Else
                m_szSentValue = CLng((dValue * 100) * -1).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            If IsConnected Then
                '' Prompt for cashback..
                If Not m_bIsRefund AndAlso m_objDevice.PromptForCashBack Then
                    Dim objOrder As New QuestionArgs
                    objOrder.m_ePromptType = QuestionArgs.ePromptType.eDialog
                    objOrder.m_szTitle = "Cashback"
                    objOrder.m_szPrompt = "Cashback Required"
                    objOrder.m_arrButtons.Add("Yes")
                    objOrder.m_arrButtons.Add("No")
                    objOrder.m_iTimeOut = 30
                    objOrder.m_eDefaultBtn = frmPopupBase.eButtonSelected.eButton2
                    RaiseEvent OnQuestion(Me, objOrder)
                    ' The same QuestionArgs object is reused for the keypad prompt, so only the
                    ' prompt type, decimal places and title change. The entered value is taken as
                    ' a currency amount with two decimals.
                    If objOrder.m_eResponseBtn = frmPopupBase.eButtonSelected.eButton1 Then
                        objOrder.m_ePromptType = QuestionArgs.ePromptType.eNumericKeyPad
                        objOrder.m_iDp = 2
                        objOrder.m_szTitle = "Enter CashBack Value"
                        RaiseEvent OnQuestion(Me, objOrder)
                        m_dSentCashBackVal = objOrder.m_dResponseVal
                    End If
                End If

                ' Only reached when connected; cashback, if any, is already in m_dSentCashBackVal.
                SendTransProc(True)
            Else
                objReturn.m_bError = True
                objReturn.m_szError = "Device Not Connected"
            End If

            Return objReturn
        End Function

        Public ReadOnly Property Key() As String
            Get
                Return m_szSessionGUID
            End Get
        End Property

        ''' <summary>
        ''' True only when the abort flag is clear and a worker thread exists and is alive.
        ''' </summary>
        Private Function ThreadRunning() As Boolean
            If m_bAbortSession = True Then
                Return False
            Else
                If m_objDoWorkThread IsNot Nothing Then
                    Return m_objDoWorkThread.IsAlive
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Raises the abort flag, then polls up to eight times, one second apart, and stops as soon
        ''' as the thread is not in the Running state. A sleeping or blocked thread leaves the loop
        ''' at once. The reference is dropped even if the thread never stops; it is not killed.
        ''' </summary>
        Private Sub CloseThread()
            If m_objDoWorkThread IsNot Nothing Then

                SetAbortSession(True)
                'wait until there is no thread running or game over..
                Try
                    For l As Integer = 1 To 8
                        If m_objDoWorkThread.ThreadState <> ThreadState.Running Then Exit For
                        Thread.Sleep(1000)
                    Next
                    If m_objDoWorkThread.ThreadState <> ThreadState.Stopped Then
                        'the thread could still be running but stuck in code..
                    End If
                Catch ex As Exception
                End Try
                m_objDoWorkThread = Nothing
            End If
        End Sub

        ''' <summary>
        ''' A dead worker is cleared along with its socket before the new socket is stored. A live
        ''' worker is kept and simply picks up the new m_Client.
        ''' </summary>
        Public Sub Start(ByVal objclient As System.Net.Sockets.Socket, ByVal szClientIP As String, ByVal iPortNo As Integer)
            If m_objDoWorkThread IsNot Nothing Then
                If m_objDoWorkThread.IsAlive = False Then
                    LogData("CloseThread as not alive")
                    CloseThread()
                    CloseClient()
                End If
            End If

            m_Client = objclient
            m_szClientIP = szClientIP
            m_iClientPort = iPortNo
            LogData("Session Start IP: " & m_szClientIP & " ClientPort: " & m_iClientPort)
            ' A failed Thread.Start leaves m_objDoWorkThread as Nothing, so the next Start tries
            ' again with a new thread.
            If m_objDoWorkThread Is Nothing Then
                m_objDoWorkThread = New Thread(AddressOf DoWork)
                m_objDoWorkThread.Name = "Ingenico TCPSession Start"
                Try
                    LogData("Session Creating Worker Thread")
                    m_objDoWorkThread.Start()
                Catch ex As Exception
                    LogData("DoWorkThread EX: " & ex.Message)
                    m_objDoWorkThread = Nothing
                End Try

                If m_objDoWorkThread Is Nothing Then
                    LogData("DoWorkThread NOT NULL 2")
                End If
            Else
                LogData("DoWorkThread NOT NULL so keeping this thread")
                ' Yields the rest of the time slice to the running worker.
                Thread.Sleep(0)
            End If
        End Sub

        ''' <summary>
        ''' Prefixes each line with the client IP padded to 15 characters and the port zero-padded
        ''' to 5. Example: port 9100 is written as "09100|" before the text.
        ''' </summary>
        Private Sub LogData(ByVal szLogDta As String)
            cLog.Log(m_szAppPath, m_eLogID, ClientIP.PadLeft(15, " ") & ":" & m_iClientPort.ToString.PadLeft(5, "0") & "|" & szLogDta)
        End Sub

        Public Property ClientIP() As String
            Get
                ' Never returns Nothing, so LogData can pad it even before Start has run.
                If m_szClientIP Is Nothing Then Return String.Empty
                Return m_szClientIP
            End Get
            Set(ByVal value As String)
                m_szClientIP = value
            End Set
        End Property

        ''' <summary>
        ''' The socket is closed before the thread wait, so a worker blocked on the socket can fail
        ''' out and end within CloseThread's polling time.
        ''' </summary>
        Public Sub Abort()
            Close(False)
            CloseThread()
            LogData(">> Abort Active Session Was Found <<")
        End Sub

        ''' <summary>
        ''' Disconnect and Close each have their own Try, so a failed Disconnect still lets Close
        ''' run. m_Client keeps its reference afterwards.
        ''' </summary>
        Private Sub CloseClient()
            If m_Client IsNot Nothing Then
                LogData("CloseConnection: IsConnected: " & IsConnected)

                Try
                    m_Client.Disconnect(False)
                Catch ex As Exception
                End Try

                Try
                    m_Client.Close()

                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The abort flag is raised before the socket closes, so the worker can tell a deliberate
        ''' close from a read error.
        ''' </summary>
        Private Sub Close(ByVal bWasTimeOut As Boolean)
            SetAbortSession(True)
            CloseClient()
        End Sub

        Public Enum eSetMode
            eNoChangeRoundOff
            eRoundOffToZero
            eSetToNForThisTrans
        End Enum

        ''' <summary>
        ''' A clerk with a positive offset gets its cached description, falling back to the generic
        ''' track text. Tables return just the number and tabs get a "TAB " prefix. Example: offset
        ''' 12 gives "12" for a table and "TAB 12" for a tab.
        ''' </summary>
        Private Function GetTrackDescription(ByVal eType As EposDatabase.cTransaction.eTrackType, ByVal lOffset As Long) As String
            Dim szRet As String = String.Empty

            If eType = EposDatabase.cTransaction.eTrackType.CT_CLERK Then
                If lOffset > 0 Then
                    Dim objD As EposDatabase.cClerkRec = New EposDatabase.cClerk().FindCache(lOffset)
                    If objD IsNot Nothing Then szRet = objD.Description
                End If
                If szRet.Length = 0 Then szRet = EposDatabase.cTransaction.TrackTypeDescription(eType, lOffset)
            Else
                Select Case eType
                    Case EposDatabase.cTransaction.eTrackType.CT_TABLE
                        szRet = CType(lOffset, String)
                    Case EposDatabase.cTransaction.eTrackType.CT_TAB
                        szRet = "TAB " & CType(lOffset, String)
                    Case Else
                        szRet = EposDatabase.cTransaction.TrackTypeDescription(eType, lOffset)
                End Select
            End If
            Return szRet
        End Function

#End Region

    End Class
End Class
