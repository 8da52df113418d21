' Runs one terminal session on its socket. A loop reads framed packets and passes each complete
' one to HandlePacket. On a read timeout in pay-at-counter mode it asks listeners whether to
' abort. However the loop ends (disconnect, abort or exception), the finally block calls
' CompleteTrans to raise the transaction result, calls LockTransaction with a final 0 and closes
' the session. The send helpers write raw bytes, a 2-prefixed frame with a trailing BCC, or a
' single checksum byte. The nested classes decode fixed-width response frames and their tag-value
' response field, and build a base64 logo block.
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.ServiceProcess
Imports System.Threading
Imports System.ComponentModel
Imports System.Configuration.Install
Imports EposComms
Imports EposDatabase.cUtilities
Imports BiometricsV2.cBiometricsProxy

Partial Public Class cIngenicoHosp
    Partial Public Class cSession

        ''' <summary>
        ''' Holds m_objCompleteLock and tests m_bProcessedTransResult, so once a result has been
        ''' raised, further calls only log while the flag stays True. That matters because DoWork's
        ''' finally block always calls this, even when a result was already produced during the
        ''' session.
        ''' </summary>
        Private Sub CompleteTrans()
            SyncLock m_objCompleteLock
                LogData("In CompleteTrans ProcessedTransResult: " & m_bProcessedTransResult & " TrackMasterID: " & m_lTrackMasterID & " Track: " & CurrentTrack)
                If m_bProcessedTransResult = False Then
                    Dim bIsValidTrans As Boolean = False
                    ' A pay-at-counter session always counts as valid. Any other method needs a
                    ' positive m_lTrackMasterID, because that ID and its file name go to listeners
                    ' and into LockTransaction.
                    If (m_eMethod = eMethod.ePayAtCounter) Then
                        bIsValidTrans = True
                    Else
                        If (m_lTrackMasterID > 0) Then
                            bIsValidTrans = True
                        End If
                    End If
                    If bIsValidTrans Then
                        Dim ResData As New PacketArgs
                        ResData.m_dCashBackTotal = m_dCashBackValue
                        ResData.m_lTrackMasterID = m_lTrackMasterID
                        ResData.m_iTransPos = m_iTransPos
                        ResData.m_szTrackMasterFileName = m_szTrackMasterFileName
                        ResData.ClientIP = ClientIP
                        ResData.ClientPort = m_iClientPort
                        ResData.m_eLogid = m_eLogID
                        If (m_eMethod = eMethod.ePayAtCounter) Then
                            ResData.m_bIsRefund = m_bIsRefund
                            ResData.PayAtCounter = True
                        End If
                        ' Split records take precedence over the single auth amount, and only
                        ' records with HasValue become payments. Split payments pass empty strings
                        ' for the masked card number and transaction reference.
                        If m_arrSplitRecords.Count > 0 Then
                            LogData("In CompleteTrans Process Split Records")
                            For Each Rec As SplitDetailRec In m_arrSplitRecords
                                If Rec.HasValue Then
                                    ResData.AddPayment(Rec.m_szAuthCode, Rec.m_dAmount, Rec.m_szPaymentType, Rec.m_dGratuityAmount, "", "")
                                End If
                            Next
                        Else
                            ' With no split records and a zero auth amount, the event is still
                            ' raised, but ResData carries no payments.
                            If Not (m_dAuthAmount = 0) Then
                                LogData("In CompleteTrans Process Auth Amount: " & m_dAuthAmount)
                                ResData.AddPayment(m_szAuthCode, m_dAuthAmount, m_szCardName, m_dGratuityValue, m_szMaskedCardNo, m_szTransRef)
                            Else
                                LogData("In CompleteTrans Nothing To Process")
                            End If
                        End If
                        ' Set before raising the event, so handlers that read the session see that
                        ' a result has been delivered.
                        m_bGotBroadcatPkt = True
                        ' Handlers run synchronously and write back into ResData, for example
                        ' m_bSaleComplete and m_szReceiptText, which the following lines then
                        ' read.
                        RaiseEvent OnTransactionResult(Me, ResData)
                        If ResData.m_bSaleComplete Then
                            System.Threading.Thread.Sleep(0)
                            LogData("HandlePacket Trans Complete Set BillRec = NULL")
                            ' The reset runs first and the receipt text is copied afterwards, so
                            ' m_szReceiptData ends this block holding the handler's receipt text.
                            ResetMemberVars()
                            m_szReceiptData = ResData.m_szReceiptText
                        End If
                        ResetValues()
                        m_bProcessedTransResult = True
                    Else
                        If (m_dAuthAmount <> 0) Then
                            LogData("Warning Auth Amount: " & m_dAuthAmount & " But not tracking ID")
                        End If
                    End If
                End If
                LogData("Out CompleteTrans")
            End SyncLock
        End Sub

        ''' <summary>
        ''' Logs only when the value actually changes, which avoids repeated log lines from the
        ''' loop.
        ''' </summary>
        Private Sub SetAbortSession(bVal As Boolean)
            If (m_bAbortSession <> bVal) Then
                LogData("SetAbortSession: " & bVal)
                m_bAbortSession = bVal
            End If
        End Sub

        ''' <summary>
        ''' The whole session body runs under m_objWorkLock, so a second call on the same session
        ''' waits until the first has closed it. OnSessionEnd is raised only after the lock is
        ''' released.
        ''' </summary>
        Private Sub DoWork()
            SyncLock m_objWorkLock
                Try
                    SetAbortSession(False)
                    m_lThreadID = System.Threading.Thread.CurrentThread.ManagedThreadId
                    If Not (m_Client Is Nothing) Then
                        Try
                            ' Socket.ReceiveTimeout is in milliseconds, so reads return quickly
                            ' and the loop can check connection and abort state. A failure to set
                            ' it is ignored.
                            m_Client.ReceiveTimeout = 15
                        Catch ex As Exception

                        End Try
                    End If
                    LogData("Started new session")
                    RaiseEvent OnSessionStart(Me, New PacketArgs With {.ClientIP = ClientIP})

                    m_iThreadCount += 1
                    If m_iThreadCount > 1 Then
                        LogData("ThreadCount Is: " & m_iThreadCount)
                    End If
                    If m_dAuthAmount <> 0 Then
                        LogData("Auth Amount Currently: " & m_dAuthAmount)
                    End If
                    If m_lTrackMasterID > 0 Then
                        LogData("Current TrackMasterID: " & m_lTrackMasterID & " " & CurrentTrack)
                    End If

                    Dim aCPacket As cGetClientPacketResult = Nothing
                    Dim iTimeOut As Integer = DEFAULT_TIMEOUT_SECONDS
                    ' Set after each complete packet, so the "Waiting For Next Packet" line is
                    ' logged once on the next pass and then cleared.
                    Dim bWaiting As Boolean = False
                    Do
                        Dim bIsBufferEmpty As Boolean = True
                        ' aCPacket is reused across passes, so IsBufferEmpty reports the state
                        ' left by the previous read.
                        If Not (aCPacket Is Nothing) Then
                            bIsBufferEmpty = aCPacket.IsBufferEmpty
                        End If
                        If bWaiting Then
                            LogData("Waiting For Next Packet From PED " & m_szClientIP & " bIsBufferEmpty: " & bIsBufferEmpty & " Timeout = " & iTimeOut)
                            bWaiting = False
                        End If
                        ' Fills aCPacket with whatever arrived within iTimeOut between the start
                        ' and end markers. Only a complete packet is raised to listeners and
                        ' passed to HandlePacket, together with the same iTimeOut.
                        GetClientPacket(iTimeOut, m_iStartMarker, m_iEndMarker, aCPacket)
                        If aCPacket.IsComplete = True Then
                            bWaiting = True ' To Prevent Waiting Message
                            Dim ea As New cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, aCPacket.DataString, False, Nothing)
                            RaiseEvent OnPacketRecieved(Me, ea)
                            HandlePacket(aCPacket, iTimeOut)
                        Else
                            ' Incomplete data is logged but not discarded here. Whether it is kept
                            ' for the next read depends on GetClientPacket.
                            If aCPacket.TotalBytes > 0 Then
                                LogData("Got Partial Bytes " & aCPacket.TotalBytes)
                                aCPacket.LogBytes("Got Partial Bytes")
                            End If
                            ' The timeout callback fires only in pay-at-counter mode, while an
                            ' outcome is pending, the socket is connected and no abort is already
                            ' set. A handler that sets Aborted cancels the transaction and ends
                            ' the loop.
                            If m_eMethod = eMethod.ePayAtCounter Then
                                If m_bPendingTransactionOutCome Then
                                    If Not m_bAbortSession AndAlso IsConnected Then
                                        Dim args As New TimeOutArgs
                                        RaiseEvent OnTimeOut(Me, args)
                                        If args.Aborted Then
                                            CancelTransaction()
                                            SetAbortSession(True)
                                            LogData("Close As User Has Pressed Abort !!")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' A disconnect exits at once, after raising OnDisconnectError, without
                        ' waiting for the abort flag. If an outcome was still pending it is logged
                        ' as never received.
                        If Not IsConnected Then
                            LogData("Exit Main DoWhile Loop Not Connected")
                            RaiseEvent OnDisconnectError(Me, New PacketArgs With {.ClientIP = ClientIP})
                            If m_bPendingTransactionOutCome Then
                                LogData("!!! Error we never got the transaction response !!!")
                            End If
                            Exit Do
                        End If
                        If m_bAbortSession Then
                            LogData("Exit Main DoWhile Loop Abort Session")
                        End If
                    Loop Until m_bAbortSession
                Catch ex As Exception
                    LogData("DoWork ex: " & ex.Message)
                Finally
                    ' The inner Try keeps a failure in completion or close from escaping the
                    ' finally block. The order matters: the thread count is decremented, then the
                    ' result is raised, then LockTransaction is called with 0 for a tracked
                    ' transaction, then the session is closed.
                    Try
                        m_iThreadCount -= 1
                        CompleteTrans()
                        If m_lTrackMasterID > 0 Then
                            LockTransaction(m_lTrackMasterID, m_szTrackMasterFileName, m_iTransPos, 0)
                        End If
                        Close(False)
                    Catch ex As Exception
                        LogData("DoWork ex: " & ex.Message)
                    End Try
                End Try
            End SyncLock
            ' A fresh, empty PacketArgs is raised here, so listeners get no transaction data with
            ' the session-end event.
            Dim ResData As New PacketArgs
            RaiseEvent OnSessionEnd(Me, ResData)
            LogData("====== End Of This Session ======")
            LogData(" ")
        End Sub

        ''' <summary>
        ''' The string is converted one byte per character, so success means the count sent equals
        ''' szData.Length. A send exception sets the count to -1 and closes the client, so the
        ''' method raises Status and returns False.
        ''' </summary>
        Public Function SendReply(ByVal szData As String) As Boolean
            Dim Buff() As Byte = EposDatabase.cUtilities.ConvertStringToByteArray(szData, EposDatabase.cUtilities.EncodingFormat.BYTE)
            Dim iBytesSent As Integer = -1
            Try
                iBytesSent = m_Client.Send(Buff, 0, Buff.Length, SocketFlags.None)
            Catch ex As Exception
                LogData("Send EX: " & ex.Message)
                iBytesSent = -1
                CloseClient()
            End Try

            If iBytesSent = szData.Length Then
                Return True
            Else
                RaiseEvent Status(Me, New cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, "FAILED TO SEND " & szData.Length & " Bytes", True, Nothing))
                Return False
            End If
        End Function

        ''' <summary>
        ''' Builds a frame of DataBuff.Length + 2 bytes, because VB array bounds are upper indices:
        ''' byte 0 is 2, the data follows, and the last byte is the BCC of the data alone. For "AB"
        ''' this gives 4 bytes: 2, 'A', 'B', BCC.
        ''' </summary>
        Public Function SendReplyWithCheckSum(ByVal szData As String) As Boolean
            Dim DataBuff() As Byte = EposDatabase.cUtilities.ConvertStringToByteArray(szData, EposDatabase.cUtilities.EncodingFormat.BYTE)
            Dim iBcc As Integer = EposDatabase.cUtilities.CalcBCCFromBytes(DataBuff)
            Dim Buff(DataBuff.Length + 1) As Byte
            Array.Copy(DataBuff, 0, Buff, 1, DataBuff.Length)
            Buff(0) = 2
            Buff(Buff.Length - 1) = iBcc
            Dim iBytesSent As Integer = -1
            Try
                iBytesSent = m_Client.Send(Buff, 0, Buff.Length, SocketFlags.None)
            Catch ex As Exception
                LogData("Send EX: " & ex.Message)
                iBytesSent = -1
                CloseClient()
            End Try

            ' Success is judged against the framed length, which includes the prefix and checksum
            ' bytes, not szData.Length.
            If iBytesSent = Buff.Length Then
                LogData("SendData OK With CheckSum BCC: " & iBcc)
                Return True
            Else
                LogData("SendData FAILED BCC: " & iBcc)
                RaiseEvent Status(Me, New cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, "FAILED TO SEND " & Buff.Length & " Bytes", True, Nothing))
                Return False
            End If
        End Function

        ''' <summary>
        ''' Sends iBcc as a one-byte buffer. Failure handling matches the other send methods.
        ''' </summary>
        Public Function SendCheckSum(ByVal iBcc As Integer) As Boolean
            Dim Buff(0) As Byte
            Buff(0) = iBcc
            Dim iBytesSent As Integer = -1
            Try
                iBytesSent = m_Client.Send(Buff, 0, Buff.Length, SocketFlags.None)
            Catch ex As Exception
                LogData("Send EX: " & ex.Message)
                iBytesSent = -1
                CloseClient()
            End Try

            If iBytesSent = Buff.Length Then
                Return True
            Else
                RaiseEvent Status(Me, New cSimpleTCPServer.TCPServerEventArgs(m_lThreadID, ClientIP, "FAILED TO SEND " & Buff.Length & " Bytes", True, Nothing))
                Return False
            End If
        End Function


        ''' <summary>
        ''' Holds the values from the response field's tag-value entries. Amounts are kept as
        ''' strings in hundredths, and the _Value properties turn them into Decimal.
        ''' </summary>
        Public Class RepField
            Public AuthCode As String = ""
            Public CashbackAmount As String = ""
            Public GratuityAmount As String = ""
            Public FinalTransactionAmount As String = ""
            Public AvailableAmount As String = ""
            Public DCCCurrency As String = ""
            Public DCCConvertedTransactionAmount As String = ""
            Public PaymentMethod As ePaymentMethod = ePaymentMethod.NONE
            ''' <summary>
            ''' Filled from tag P through StringToInt with no range check, so a number outside 0–4
            ''' is stored as it is.
            ''' </summary>
            Public Enum ePaymentMethod
                NONE = 0
                Keyed = 1
                Swiped = 2
                Chip = 3
                Contactless = 4
            End Enum

            Public TransactionSubType As String = ""
            Public SplitSalePaidAmount As String = ""
            Public DCCOperationStatus As String = ""
            Public TableNo As Long = 0 'Table number returned in TVL 'I'

            ''' <summary>
            ''' Divides the hundredths by 100; for example, "1250" gives 1250 / 100 = 12.5. The
            ''' other _Value properties work the same way on their own fields.
            ''' </summary>
            Public ReadOnly Property SplitSalePaidAmount_Value() As Decimal
                Get
                    Dim Val As Long = EposDatabase.cUtilities.StringToLong(SplitSalePaidAmount)
                    Return Val / 100
                End Get
            End Property

            Public ReadOnly Property FinalTransactionAmount_Value() As Decimal
                Get
                    Dim Val As Long = EposDatabase.cUtilities.StringToLong(FinalTransactionAmount)
                    Return Val / 100
                End Get
            End Property

            Public ReadOnly Property GratuityAmount_Value() As Decimal
                Get
                    Dim Val As Long = EposDatabase.cUtilities.StringToLong(GratuityAmount)
                    Return Val / 100
                End Get
            End Property

            Public ReadOnly Property CashbackAmount_Value() As Decimal
                Get
                    Dim Val As Long = EposDatabase.cUtilities.StringToLong(CashbackAmount)
                    Return Val / 100
                End Get
            End Property

            Public ReadOnly Property AvailableAmount_Value() As Decimal
                Get
                    Dim Val As Long = EposDatabase.cUtilities.StringToLong(AvailableAmount)
                    Return Val / 100
                End Get
            End Property

            ''' <summary>
            ''' Prefixes each line with the client IP padded left to 15 characters, a colon, and the
            ''' port zero-padded to 5 digits (port 80 becomes "00080"), so log columns line up.
            ''' </summary>
            Private Sub LogData(ByVal szLogDta As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szClientIP As String, ByVal iClientPort As Integer, ByVal szAppPath As String)
                EposDatabase.cLog.Log(szAppPath, eLogID, szClientIP.PadLeft(15, " "c) & ":" & iClientPort.ToString.PadLeft(5, "0"c) & "|" & szLogDta)
            End Sub

            ''' <summary>
            ''' The loop ends only when szData becomes empty, which depends on GetTVL removing each
            ''' entry it reads. An entry with an empty name is skipped without logging.
            ''' </summary>
            Public Sub Decode(ByVal szData As String, ByVal szAppPath As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szClientIP As String, ByVal iClientPort As Integer)
                If szData.Length > 0 Then
                    System.Threading.Thread.Sleep(0)

                    Dim szName As String = String.Empty
                    Dim szVal As String = String.Empty
                    While szData.Length > 0
                        szVal = EposDatabase.cUtilities.GetTVL(szData, szName)
                        If szName.Length > 0 Then
                            LogData("Got TVL " & szName & " Val: " & szVal, eLogID, szClientIP, iClientPort, szAppPath)
                            ' Tag letters are matched without regard to case. A repeated tag
                            ' overwrites the earlier value, and unknown tags are logged and
                            ' otherwise ignored.
                            Select Case szName.ToUpper
                                Case "C"
                                    AuthCode = szVal
                                Case "Z"
                                    CashbackAmount = szVal
                                Case "Y"
                                    GratuityAmount = szVal
                                Case "M"
                                    FinalTransactionAmount = szVal
                                Case "A"
                                    AvailableAmount = szVal
                                Case "U"
                                    DCCCurrency = szVal
                                Case "O"
                                    DCCConvertedTransactionAmount = szVal
                                Case "P"
                                    PaymentMethod = EposDatabase.cUtilities.StringToInt(szVal)
                                Case "T"
                                    TransactionSubType = szVal
                                Case "S"
                                    SplitSalePaidAmount = szVal
                                Case "D"
                                    DCCOperationStatus = szVal
                                Case "I"
                                    TableNo = EposDatabase.cUtilities.StringToLong(szVal)
                                    LogData("Table No From TVL: " & TableNo.ToString, eLogID, szClientIP, iClientPort, szAppPath)

                                Case Else
                                    LogData("Unknown TVL type: " & szName, eLogID, szClientIP, iClientPort, szAppPath)
                            End Select
                        End If
                    End While

                End If
            End Sub

            ''' <summary>
            ''' Data starts empty and nothing is appended, so the result is always 55 spaces, the
            ''' width of the response field in the frames.
            ''' </summary>
            Public Function ResponseString() As String
                Dim Data As String = ""


                If Data.Length < 55 Then Data = Data.PadRight(55, " "c)
                Return Data
            End Function

        End Class

        '=============================================================================================================

        Public Class MakeLogo
            ''' <summary>
            ''' m_szAppPath is joined to sub-paths by plain concatenation in GetLogoString, so it
            ''' must end with a path separator.
            ''' </summary>
            Private m_szAppPath As String = ""
            Private m_szLogoFile As String = ""
            Private m_bForceCreate As Boolean = False

            Public Sub New(szAppPath As String, szLogoFile As String, bForceCreate As Boolean)
                m_szAppPath = szAppPath
                m_szLogoFile = szLogoFile
                m_bForceCreate = bForceCreate
            End Sub

            ''' <summary>
            ''' Returns the first installed encoder whose MIME type is image/bmp, or Nothing if none
            ''' matches.
            ''' </summary>
            Private Function GetTiffCodec() As System.Drawing.Imaging.ImageCodecInfo
                Dim encoders = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
                For Each e In encoders
                    If e.MimeType = "image/bmp" Then
                        Return e
                    End If
                Next
                Return Nothing
            End Function

            ''' <summary>
            ''' Returns False when the source file is missing or cannot be loaded as a bitmap.
            ''' Otherwise the image is scaled onto a white iWidth × iHeight canvas, converted to
            ''' 1-bit indexed, and saved with the codec from GetTiffCodec.
            ''' </summary>
            Private Function MakeSmallLogoFile(szFile As String, szSmallLogoFile As String, iWidth As Integer, iHeight As Integer) As Boolean
                If (EposDatabase.cUtilities.FileExists(szFile)) Then
                    Dim img As System.Drawing.Image = Nothing
                    Try
                        img = New Bitmap(szFile)
                    Catch ex As Exception

                    End Try
                    If Not img Is Nothing Then
                        Dim bmpSmall As Bitmap = New Bitmap(iWidth, iHeight)
                        Dim g As Graphics = Graphics.FromImage(bmpSmall)
                        g.Clear(System.Drawing.Color.White)
                        Dim rct = New Rectangle(0, 0, bmpSmall.Width, bmpSmall.Height)
                        CustomControl.modColorFunctions.DrawImageScale(img, rct, g)
                        Dim myImageCodecInfo As System.Drawing.Imaging.ImageCodecInfo = GetTiffCodec()
                        Dim myEncoderParameters As New System.Drawing.Imaging.EncoderParameters(1)
                        Dim myEncoderParameter As New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.ColorDepth, 8&)

                        myEncoderParameters.Param(0) = myEncoderParameter
                        Dim rctt = New Rectangle(0, 0, bmpSmall.Width, bmpSmall.Height)

                        ' Cloning to Format1bppIndexed reduces the white-backed image to two
                        ' colours, and this monochrome copy is what gets saved.
                        Dim bmp As Bitmap = bmpSmall.Clone(rctt, System.Drawing.Imaging.PixelFormat.Format1bppIndexed)

                        bmp.Save(szSmallLogoFile, myImageCodecInfo, myEncoderParameters)

                        bmp.Dispose()
                        myEncoderParameters.Dispose()
                        myEncoderParameters = Nothing
                        img.Dispose()
                        img = Nothing
                        g.Dispose()
                        g = Nothing
                        bmpSmall.Dispose()

                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End Function


            ''' <summary>
            ''' Regenerates the small logo when m_bForceCreate is set or the small file is missing,
            ''' at 384 × 128. Any failure there is swallowed, and the method then reads whatever
            ''' small file exists. If nothing can be read, the result is an empty string.
            ''' </summary>
            Public Function GetLogoString() As String
                Dim sData As String = ""
                Dim szLogoFile = m_szAppPath & "Images\PrinterLogo\" & m_szLogoFile
                Dim szSmallFile = m_szAppPath & "Images\IngenicoLogo.bmp"
                Dim bMakeSmall As Boolean = False

                If (m_bForceCreate) Then
                    bMakeSmall = True
                Else
                    If Not EposDatabase.cUtilities.FileExists(szSmallFile) Then
                        bMakeSmall = True
                    End If
                End If

                If bMakeSmall = True Then
                    Try
                        MakeSmallLogoFile(szLogoFile, szSmallFile, 384, 128)
                    Catch ex As Exception
                        'No Code Needed
                    End Try
                End If
                Dim ByteData() As Byte = Nothing
                EposDatabase.cUtilities.ReadBytes(ByteData, szSmallFile)
                If Not (ByteData Is Nothing) Then
                    Dim sSmallLogo = Convert.ToBase64String(ByteData)
                    If sSmallLogo.Length > 0 Then
                        ' LEN is the length of the base64 text, not of the file bytes. A 3-byte
                        ' file encodes to 4 characters and gives LEN="4".
                        sData = "<LO LEN=""" & sSmallLogo.Length & """>"
                        sData &= sSmallLogo
                        sData &= "</LO>"
                    End If
                End If

                Return sData
            End Function
        End Class


        Public Class MessageFrame2
            Public EposNo As String = ""
            Public TransactionStatus As eTransactionStatus
            Public Amount As String = ""
            Public PaymentMode As ePaymentMode
            Public ResponseData As New RepField
            Public Currency As String = ""
            Public PrivateData As String = ""

            ''' <summary>
            ''' Reads fixed-width fields in order: 2 + 1 + 8 + 1 + 55 + 3 + 10 = 80 characters. The
            ''' response field occupies characters 12–66 and is then decoded as tag-value entries by
            ''' RepField.
            ''' </summary>
            Public Sub Decode(ByVal szData As String, ByVal szAppPath As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szClientIP As String, ByVal iClientPort As Integer)
                Dim szResponseString As String = ""
                GetData(szData, 2, EposNo)
                GetData(szData, 1, TransactionStatus)
                GetData(szData, 8, Amount)
                GetData(szData, 1, PaymentMode)
                GetData(szData, 55, szResponseString)
                GetData(szData, 3, Currency)
                GetData(szData, 10, PrivateData)
                ResponseData.Decode(szResponseString, szAppPath, eLogID, szClientIP, iClientPort)
            End Sub

            ''' <summary>
            ''' Builds 2 + 1 + 8 + 1 + 3 + 10 = 25 characters, with no 55-character response field.
            ''' Amount is zero-padded on the left, so "1250" becomes "00001250". The other fields
            ''' are padded on the right.
            ''' </summary>
            Public Function ResponseString() As String
                Dim sData As String = ""
                PadDataRight(sData, 2, EposNo, "0")
                PadDataRight(sData, 1, TransactionStatus, "0")
                PadDataLeft(sData, 8, Amount, "0")
                PadDataRight(sData, 1, PaymentMode, "0")
                PadDataRight(sData, 3, Currency, "0")
                PadDataRight(sData, 10, PrivateData, " ")
                Return sData
            End Function
        End Class

        Partial Public Class MessageFrame3
            Public EposNo As String = ""
            Public TransactionStatus As eTransactionStatus
            Public Amount As String = ""
            Public PaymentMode As eTransPayMode
            Public PaymentType As eTransPayType
            Public ResponseData As New RepField
            Public Currency As String = ""
            ''' <summary>
            ''' These defaults stay in place unless the caller changes them, because Decode never
            ''' assigns PrivateData, ReturnRep, ImmediateAnswer, ForceOnline or ExtendedData.
            ''' </summary>
            Public PrivateData As String = "EXT01"
            Public ReturnRep As Integer = 1
            Public ImmediateAnswer As String = "A010"
            Public ForceOnline As String = "B010"
            Public ExtendedData As String = ""

            ''' <summary>
            ''' Appends "name=value;", or just "name;" when the value is empty. For example,
            ''' AddExParam("X", "1") then AddExParam("Y", "") leaves ExtendedData as "X=1;Y;".
            ''' </summary>
            Public Sub AddExParam(ByVal szParam As String, ByVal szVal As String)
                If (szVal.Length > 0) Then
                    ExtendedData &= szParam & "=" & szVal & ";"
                Else
                    ExtendedData &= szParam & ";"
                End If
            End Sub

            Public Sub Decode(ByVal szData As String, ByVal szAppPath As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szClientIP As String, ByVal iClientPort As Integer)
                Dim szResponseString As String = ""
                ' Reads the first 67 characters, in the same order as MessageFrame2: 2+1+8+1, then
                ' the 55-character response field.
                GetData(szData, 2, EposNo)
                GetData(szData, 1, TransactionStatus)
                GetData(szData, 8, Amount)
                GetData(szData, 1, PaymentMode)
                GetData(szData, 55, szResponseString)
                ' Anything after the first 67 characters is not read here, so Currency keeps its
                ' default and PrivateData stays "EXT01".
                ResponseData.Decode(szResponseString, szAppPath, eLogID, szClientIP, iClientPort)
            End Sub
        End Class

    End Class

End Class
