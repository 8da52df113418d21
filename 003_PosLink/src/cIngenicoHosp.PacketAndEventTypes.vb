' Defines the data types the session uses to build and parse terminal messages, to pass state to
' event handlers and to buffer incoming bytes. MessageFrame3 turns outbound requests into
' fixed-width fields, and MessageFrame1 reads inbound frames by position. cGetClientPacketResult
' collects raw bytes from one client and cuts out one packet per call. A packet is framed either
' by start and end marker bytes or by a two-byte length prefix, and any remainder is kept for the
' next call. PacketArgs carries a transaction through the session's events and collects
' PaymentResult entries, while BillItemRec builds BillRec entries stamped with its own track
' details.
Imports System.Web
Imports EposDatabase
Imports EposDatabase.cDatabase
Imports EposDatabase.cUtilities
Imports EposDatabase.cTransaction
Imports System.Data.SqlClient
Imports EposDatabase.cTransaction.cLine
Imports System.Threading.Thread
Imports System.ServiceProcess
Imports EposComms
Partial Public Class cIngenicoHosp
    Partial Public Class cSession

        Partial Public Class MessageFrame3

            ''' <summary>
            ''' Appends each field in a fixed order and width: 2, 8, 1, 1, 1, 3, 10, 4 and 4
            ''' characters, 34 in all. The receiver reads by position, so reordering a call or
            ''' changing a width shifts every later field. PaymentMode and PaymentType pass through
            ''' CInt, so their numeric code, not a name, fills the single character. PrivateData is
            ''' padded explicitly with spaces.
            ''' </summary>
            Public Function SendString() As String

                Dim szSend As String
                szSend = ""
                PadDataLeft(szSend, 2, EposNo)
                PadDataLeft(szSend, 8, Amount)
                PadDataRight(szSend, 1, ReturnRep)
                PadDataRight(szSend, 1, CInt(PaymentMode))
                PadDataRight(szSend, 1, CInt(PaymentType))
                PadDataRight(szSend, 3, Currency)
                PadDataRight(szSend, 10, PrivateData, " ")
                PadDataRight(szSend, 4, ImmediateAnswer)
                PadDataRight(szSend, 4, ForceOnline)

                ' ExtendedData is joined as is, with no width, so it must come last, and its
                ' length sets how far the frame runs past the 34 fixed characters.
                szSend = szSend & ExtendedData

                Return szSend


            End Function


        End Class

        ''' <summary>
        ''' New gives every string field an empty string, so none is Nothing even before Decode
        ''' runs.
        ''' </summary>
        Public Class MessageFrame1
            Public EposNo As String
            Public Amount As String
            Public ReturnRep As String
            Public PaymentMode As ePaymentMode
            Public PaymentType As String
            Public Currency As String
            Public PrivateData As String 'Our Transaction key
            Public PrivDataLen As Integer

            Public ReadOnly Property FrameValid() As Boolean

                Get

                    ' True only for exactly "000" currency and "00000000" amount; any other amount
                    ' or currency text, including spaces in place of zeros, gives False.
                    If Currency = "000" AndAlso Amount = "00000000" Then
                        Return True
                    End If

                    Return False

                End Get
            End Property

            ''' <summary>
            ''' Reads fields from the front of szData with widths 2, 8, 1, 1, 1 and 3, 16 characters
            ''' in all, and must keep this order to match the sender. Whatever remains in szData
            ''' after these calls becomes the private data.
            ''' </summary>
            Public Sub Decode(szData As String)

                GetData(szData, 2, EposNo)
                GetData(szData, 8, Amount)
                GetData(szData, 1, ReturnRep)

                ' If GetData cannot turn the PaymentMode character into the enum, the exception is
                ' swallowed, so decoding still goes on to PaymentType, Currency and PrivateData.
                Try
                    GetData(szData, 1, PaymentMode)
                Catch ex As Exception

                End Try

                GetData(szData, 1, PaymentType)
                GetData(szData, 3, Currency)

                ' The length is taken before Trim, so it counts padding; a remainder of "AB" plus
                ' 8 spaces gives PrivDataLen 10 while PrivateData holds "AB".
                PrivDataLen = szData.Length

                PrivateData = Trim(szData)

            End Sub

            Public Sub New()
                EposNo = ""
                Amount = ""
                ReturnRep = ""
                PaymentType = ""
                Currency = ""
                PrivateData = ""
                PrivDataLen = 0
            End Sub

        End Class

        ''' <summary>
        ''' AddPayment fills every field except m_szToken and m_szCardNumberHash, which then keep
        ''' their empty-string defaults.
        ''' </summary>
        Public Class PaymentResult
            Public m_dAuthValue As Decimal
            Public m_dGratuity As Decimal
            Public m_szAuthCode As String = ""
            Public m_ePaymentType As ePaymentTypeOptions
            Public m_szCardType As String = ""
            Public m_szMaskedCardNo As String = ""
            Public m_szToken As String = ""
            Public m_szCardNumberHash As String = ""
            Public m_szTransRef As String = ""
        End Class

        Public Class PrintArgs
            Public m_arrLines As ArrayList
            Public m_szPrintType As String = ""

            Public Sub New(arrLines As ArrayList, szType As String)
                m_arrLines = arrLines
                m_szPrintType = szType
            End Sub
        End Class

        ''' <summary>
        ''' m_ePromptType picks a button dialog or a numeric keypad. The defaults give 2 decimal
        ''' places, a maximum value of 10000, at most 13 entered characters and a timeout value of
        ''' 20. The response fields hold zero, False or the enum's zero value until assigned.
        ''' </summary>
        Public Class QuestionArgs
            Public m_arrButtons As ArrayList = New ArrayList
            Public m_ePromptType As ePromptType = ePromptType.eDialog
            Public m_szTitle As String = ""

            Public m_iDp As Integer = 2
            Public m_iMaxValue As Integer = 10000
            Public m_iMaxEntryLength As Integer = 13
            Public m_szPrompt As String = ""
            Public m_iTimeOut As Integer = 20
            Public m_eDefaultBtn As frmPopupBase.eButtonSelected
            Public m_eResponseBtn As frmPopupBase.eButtonSelected
            Public m_dResponseVal As Decimal
            Public m_bCancel As Boolean
            Public Enum ePromptType
                eDialog
                eNumericKeyPad
            End Enum

        End Class


        ''' <summary>
        ''' The message, attribute value and cancel flag are set only by New and exposed read-only,
        ''' so an instance cannot change once built.
        ''' </summary>
        Public Class StatusArgs
            Private m_szStatus As String = ""
            Private m_szAtribVal As String = ""
            Private m_bShowCancel As Boolean
            Public ReadOnly Property ShowCancel() As Boolean
                Get
                    Return m_bShowCancel
                End Get

            End Property
            Public ReadOnly Property StatusMessage() As String
                Get

                    Return m_szStatus

                End Get

            End Property
            Public ReadOnly Property AtribVal() As String
                Get

                    Return m_szAtribVal

                End Get

            End Property
            Public Sub New(status As String, atribval As String, bShowCancel As Boolean)
                m_szStatus = status
                m_szAtribVal = atribval
                m_bShowCancel = bShowCancel
            End Sub
        End Class


        ''' <summary>
        ''' Aborted is the only state and is writable, so a handler given this instance can set it
        ''' and the code that raised the event sees the change on the same object.
        ''' </summary>
        Public Class TimeOutArgs
            Private m_bAborted As Boolean

            Public Property Aborted() As Boolean
                Get
                    Return m_bAborted
                End Get
                Set(value As Boolean)
                    m_bAborted = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' Carries one transaction's state through the session events that take it: connection
        ''' details, received bytes, reply text, the linked cTransaction and track record, and the
        ''' gathered bills and payments. Most transaction fields are public and are read and written
        ''' directly.
        ''' </summary>
        Public Class PacketArgs : Inherits EventArgs
            Private m_lThreadID As Long
            Private m_bPayAtCounter As Boolean
            Private m_arrBytesRecieved As Byte()

            Private m_szMessage As String = String.Empty

            Private m_objclient As cSimpleTCPClient
            Private m_szClientIP As String = String.Empty
            Private m_iClientPort As Integer = 0
            Private m_bError As Boolean

            Private m_szReplyData As String
            Public m_bAfterContinue As Boolean
            Public m_dSubTotal As Decimal
            Public m_objTransaction As cTransaction
            Public m_eLogid As cLog.eLogType
            Public m_iEftLockNo As Integer
            Public m_bSaleComplete As Boolean
            Public m_objTrackRec As cTrackMasterRec
            Public m_szReceiptText As String
            Public m_arrBills As BillItemRec.BillRec()
            Public m_arrPayments As PaymentResult()
            Public m_dCashBackTotal As Decimal
            Public m_bIsRefund As Boolean
            Public m_dCharityDonationValue As Decimal
            Public m_szTransRef As String = ""
            Public m_lTrackMasterID As Long
            Public m_iTransPos As Integer
            Public m_szTrackMasterFileName As String = ""
            Public Property PayAtCounter() As Boolean
                Get
                    Return m_bPayAtCounter
                End Get
                Set(value As Boolean)
                    m_bPayAtCounter = value
                End Set
            End Property

            ''' <summary>
            ''' Sums m_dGratuity over every recorded payment; with no payments the array is Nothing
            ''' and the total is 0. Payments with gratuity 1.50 and 2.00 give 3.50.
            ''' </summary>
            Public ReadOnly Property GratuityTotal() As Decimal
                Get

                    Dim dTotal As Decimal = 0
                    If m_arrPayments IsNot Nothing Then
                        For Each objPayment In m_arrPayments
                            dTotal += objPayment.m_dGratuity
                        Next
                    End If
                    Return dTotal

                End Get

            End Property

            Public Property BytesRecieved() As Byte()
                Get
                    Return m_arrBytesRecieved
                End Get
                Set(value As Byte())
                    m_arrBytesRecieved = value
                End Set
            End Property
            ''' <summary>
            ''' Never returns Nothing: an unset reply reads as an empty string.
            ''' </summary>
            Public Property ReplyData() As String
                Get
                    If m_szReplyData Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szReplyData
                    End If

                End Get
                Set(value As String)
                    m_szReplyData = value
                End Set
            End Property

            Public Property IsError() As Boolean
                Get
                    Return m_bError
                End Get
                Set(value As Boolean)
                    m_bError = value
                End Set
            End Property
            Public ReadOnly Property Client() As cSimpleTCPClient
                Get
                    Return m_objclient

                End Get

            End Property
            Public ReadOnly Property ThreadID() As Long
                Get
                    Return m_lThreadID

                End Get

            End Property


            ''' <summary>
            ''' Grows m_arrPayments by one slot with ReDim Preserve. The new upper bound equals the
            ''' old length, so the first call makes a one-element array at index 0 and a second call
            ''' adds index 1.
            ''' </summary>
            Public Sub AddPayment(szAuthCode As String, dAmount As Decimal, szCardType As String, dGratuity As Decimal, szMaskedCardNo As String, szTransRef As String)

                Dim iCount As Integer
                If m_arrPayments Is Nothing Then
                    iCount = 0
                Else
                    iCount = m_arrPayments.Length
                End If

                ReDim Preserve m_arrPayments(iCount)
                m_arrPayments(iCount) = New PaymentResult
                m_arrPayments(iCount).m_szAuthCode = szAuthCode
                m_arrPayments(iCount).m_dAuthValue = dAmount
                m_arrPayments(iCount).m_dGratuity = dGratuity
                m_arrPayments(iCount).m_szCardType = szCardType
                m_arrPayments(iCount).m_szMaskedCardNo = szMaskedCardNo
                m_arrPayments(iCount).m_szTransRef = szTransRef

                ' Card type "OTHER" is recorded as cash; any other text, including an empty
                ' string, is recorded as card.
                If szCardType = "OTHER" Then
                    m_arrPayments(iCount).m_ePaymentType = ePaymentTypeOptions.eCash
                Else
                    m_arrPayments(iCount).m_ePaymentType = ePaymentTypeOptions.eCard
                End If

            End Sub

            ''' <summary>
            ''' Like ReplyData, an unset IP reads as an empty string rather than Nothing.
            ''' </summary>
            Public Property ClientIP() As String
                Get
                    If m_szClientIP Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szClientIP
                    End If

                End Get
                Set(value As String)
                    m_szClientIP = value
                End Set
            End Property
            Public Property ClientPort() As Integer
                Get
                    Return m_iClientPort
                End Get
                Set(value As Integer)
                    m_iClientPort = value
                End Set

            End Property

            ''' <summary>
            ''' Unlike ReplyData and ClientIP, this getter passes Nothing through, so callers must
            ''' handle a Nothing message; the field starts as String.Empty and becomes Nothing only
            ''' if set so.
            ''' </summary>
            Public Property Message() As String
                Get
                    If m_szMessage Is Nothing Then
                        Return Nothing
                    Else
                        Return m_szMessage
                    End If

                End Get
                Set(value As String)
                    m_szMessage = value
                End Set
            End Property


        End Class

        ''' <summary>
        ''' ID, FileName, TrackDescription and MultiBills are set on the container first, and
        ''' AddBill then copies them onto each new BillRec. Later changes to the container therefore
        ''' do not alter bills already added.
        ''' </summary>
        Public Class BillItemRec
            Private m_szFileName As String = String.Empty
            Private m_szTrackDescription As String = String.Empty
            Private m_lID As Long
            Private m_bMultiBills As Boolean
            Private m_eTrackType As cTransaction.eTrackType
            Private m_lTrackOffset As Long
            Public m_arrBills As ArrayList = New ArrayList

            ''' <summary>
            ''' Joins each bill's DisplayText with a trailing colon: bills described "Tbl 5 /1" and
            ''' "Tbl 5 /2" give "Tbl 5 /1:Tbl 5 /2:", and an empty list gives "". DisplayText is cut
            ''' to 10 characters, so longer descriptions add only their first 10.
            ''' </summary>
            Public ReadOnly Property Key() As String
                Get

                    Dim szText As String = ""
                    If m_arrBills IsNot Nothing Then
                        For Each objBill As BillRec In m_arrBills
                            szText = szText & objBill.DisplayText & ":"
                        Next
                    End If

                    Return szText

                End Get
            End Property

            Public Property TrackOffset() As Long
                Get
                    Return m_lTrackOffset
                End Get
                Set(value As Long)
                    m_lTrackOffset = value
                End Set

            End Property

            Public Property TrackType() As eTrackType
                Get
                    Return m_eTrackType
                End Get
                Set(value As eTrackType)
                    m_eTrackType = value
                End Set

            End Property

            Public Property ID() As Long
                Get
                    Return m_lID
                End Get
                Set(value As Long)
                    m_lID = value
                End Set
            End Property

            Public Property MultiBills() As Boolean
                Get
                    Return m_bMultiBills
                End Get
                Set(value As Boolean)
                    m_bMultiBills = value
                End Set
            End Property
            Public Property TrackDescription() As String
                Get
                    Return m_szTrackDescription
                End Get
                Set(value As String)
                    m_szTrackDescription = value
                End Set
            End Property
            Public Property FileName() As String
                Get
                    Return m_szFileName
                End Get
                Set(value As String)
                    m_szFileName = value
                End Set

            End Property
            ''' <summary>
            ''' Builds a BillRec from the arguments plus the container's current ID and file name,
            ''' then appends it to m_arrBills.
            ''' </summary>
            Public Sub AddBill(iTransPos As Integer, dTotalToPay As Decimal, szTrackName As String, bRefund As Boolean, eTrackmasterType As eTrackType, lTrackMasterOffset As Long)

                Dim objBill As BillRec = New BillRec
                objBill.m_bRefund = bRefund
                objBill.m_iTransPos = iTransPos
                objBill.m_dTotalToPay = dTotalToPay
                objBill.m_lID = m_lID
                objBill.m_eTrackMasterType = eTrackmasterType
                objBill.m_lTrackMasterOffset = lTrackMasterOffset
                objBill.m_szFileName = m_szFileName

                ' With MultiBills set, the description gains " /" and the 1-based position, so
                ' iTransPos 0 on track "Tbl 5" becomes "Tbl 5 /1"; otherwise the track description
                ' is used unchanged.
                If MultiBills = True Then
                    objBill.m_szDescription = TrackDescription + " /" + CStr(iTransPos + 1)
                Else
                    objBill.m_szDescription = TrackDescription
                End If

                m_arrBills.Add(objBill)

            End Sub

            Public Class BillRec
                Public m_iTransPos As Integer
                Public m_dTotalToPay As Decimal
                Public m_lID As Long
                Public m_szFileName As String
                Public m_eTrackMasterType As eTrackType
                Public m_lTrackMasterOffset As Long
                Public m_szDescription As String
                Public m_bRefund As Boolean
                ''' <summary>
                ''' Returns what is still owed after dPayments; overpaying gives a negative result,
                ''' e.g. 20.00 due and 25.00 paid gives -5.00.
                ''' </summary>
                Public Function OutStanding(dPayments As Decimal) As Decimal

                    Return m_dTotalToPay - dPayments

                End Function

                Public ReadOnly Property SaleText() As String
                    Get
                        If m_bRefund Then
                            Return "Refund"
                        Else
                            Return "Sale"
                        End If
                    End Get
                End Property

                ''' <summary>
                ''' Mid is 1-based, so this keeps characters 1 to 10; a description of 10 or fewer
                ''' characters is returned whole. AddBill always sets the description.
                ''' </summary>
                Public ReadOnly Property DisplayText() As String
                    Get

                        If m_szDescription.Length > 10 Then
                            Return Mid(m_szDescription, 1, 10)
                        Else
                            Return m_szDescription
                        End If

                    End Get
                End Property

            End Class

        End Class

        Public Class LockTransactionResult
            Public m_bLocked As Boolean
            Public m_objTrans As cTransaction
            Public m_lID As Long
            Public m_szError As String = String.Empty
            Public m_dTotalToPay As Decimal = 0

        End Class

        ''' <summary>
        ''' AddData appends received bytes to m_arrBytes. PacketComplete finds a packet either
        ''' between marker bytes or after a length prefix, and CompleteFrame stores its text and
        ''' cuts it from the front of the buffer. Once a packet is complete, later calls return True
        ''' without parsing until Reset.
        ''' </summary>
        Private Class cGetClientPacketResult
            Private m_szData As String
            Private m_bPktComplete As Boolean
            Private m_szError As String
            Private m_bError As Boolean
            Private m_arrBytes As Byte()    'i.e. if have incomplete packet from last time then contains all the 
            'data sofar
            Public m_bTCPPacket As Boolean
            ''' <summary>
            ''' Length announced by the two-byte prefix; 0 means it has not been read yet.
            ''' </summary>
            Public m_iExpectedBytes As Int16 = 0
            Public m_bCheckSumByte As Byte
            Public m_bCalcCheckSum As Byte
            ''' <summary>
            ''' -1 means the marker has not been located; found positions are kept across calls
            ''' until Reset.
            ''' </summary>
            Private m_iStartMarkerPos As Integer = -1
            Private m_iEndMarkerPos As Integer = -1
            Private m_szAppPath As String = ""
            Private m_szClientIP As String = ""
            Private m_iClientPort As Integer = 0
            Public m_eLogid As cLog.eLogType = 0

            ''' <summary>
            ''' Clears parse state but leaves m_arrBytes untouched, so bytes received after the last
            ''' packet stay queued for the next PacketComplete. Without this call PacketComplete
            ''' keeps reporting the packet already taken.
            ''' </summary>
            Public Sub Reset()
                DataString = String.Empty
                ErrorMessage = String.Empty
                m_iExpectedBytes = 0

                m_szData = ""
                m_bPktComplete = False
                m_szError = ""
                m_bError = False
                m_bTCPPacket = False
                m_iStartMarkerPos = -1
                m_iEndMarkerPos = -1
                m_bCheckSumByte = 0
                m_bCalcCheckSum = 0
            End Sub
            Public ReadOnly Property TotalBytes() As Long
                Get
                    If m_arrBytes IsNot Nothing Then
                        Return m_arrBytes.Length
                    Else
                        Return 0
                    End If
                End Get
            End Property
            Public Property IsError() As Boolean
                Get
                    Return m_bError
                End Get
                Set(value As Boolean)
                    m_bError = value
                End Set
            End Property

            ''' <summary>
            ''' Length-prefixed packets skip the check and always pass. Marker-framed packets are
            ''' checked by running cUtilities.CalcBCCISO over the data text plus Chr(3) and
            ''' comparing the result with the byte from AddCheckSum, so AddCheckSum must run first.
            ''' Reading this property also stores the computed value in m_bCalcCheckSum.
            ''' </summary>
            Public ReadOnly Property CheckSumValid() As Boolean
                Get
                    If m_bTCPPacket = True Then
                        Return True
                    Else
                        m_bCalcCheckSum = cUtilities.CalcBCCISO(DataString + Chr(3))
                        If m_bCalcCheckSum <> m_bCheckSumByte Then
                            Return False
                        Else
                            Return True
                        End If

                    End If

                End Get

            End Property


            ''' <summary>
            ''' Each byte is written in decimal, padded to at least two digits, so 2 prints as "02"
            ''' and 200 as "200"; nothing is logged when the buffer is Nothing.
            ''' </summary>
            Public Sub LogBytes(sStartText As String)

                Dim szData As String = ""

                If m_arrBytes IsNot Nothing Then
                    For Each b In m_arrBytes
                        szData = szData & " " & b.ToString.PadLeft(2, "0")

                    Next
                    LogData(sStartText & " Len: " & CStr(m_arrBytes.Length) & " Data: " & szData)
                End If

            End Sub

            Private Sub LogData(szLogDta As String)

                ' The IP is right-aligned in 15 characters and the port zero-padded to 5 digits,
                ' e.g. port 80 appears as "00080", so log columns line up.
                cLog.Log(m_szAppPath, m_eLogid, m_szClientIP.PadLeft(15, " ") & ":" & m_iClientPort.ToString.PadLeft(5, "0") & "|" & szLogDta)

            End Sub

            ''' <summary>
            ''' iOffset counts framing bytes that must go along with the packet, so the first
            ''' iPktLen + iOffset bytes are removed. LogBytes runs before trimming, so the log shows
            ''' the whole buffer, including any following packet.
            ''' </summary>
            Private Sub CompleteFrame(arrNewData() As Byte, bTCPPacket As Boolean, iOffset As Integer)

                'This sub called when have complete packet
                'clear packet from arrbytes so only have left over data there
                Dim iPktLen As Integer = 0
                m_szData = ConvertByteArrayToString(arrNewData, cUtilities.EncodingFormat.eASCII)
                m_bPktComplete = True

                m_bTCPPacket = bTCPPacket
                LogBytes("PacketComplete")


                If arrNewData IsNot Nothing Then
                    iPktLen = arrNewData.Length
                End If

                ' A 9-byte buffer with a 5-byte packet and offset 2 leaves 2 bytes, which become
                ' the new buffer; with nothing left the buffer becomes Nothing.
                Dim iNobytesLeft As Integer = m_arrBytes.Length - (iPktLen + iOffset)
                If iNobytesLeft > 0 Then
                    Dim arrNewBytes(iNobytesLeft - 1) As Byte
                    Array.Copy(m_arrBytes, iPktLen + iOffset, arrNewBytes, 0, iNobytesLeft)
                    m_arrBytes = arrNewBytes
                Else
                    m_arrBytes = Nothing
                End If

            End Sub

            Public ReadOnly Property IsComplete() As Boolean
                Get
                    Return m_bPktComplete
                End Get
            End Property

            ''' <summary>
            ''' A marker argument of 0 means the frame has no such marker. Marker framing is tried
            ''' first; when no start marker is found, a length prefix is tried. At most one packet
            ''' is taken per call.
            ''' </summary>
            Public Function PacketComplete(iStartMarker As Byte, iEndMarker As Byte) As Boolean

                If m_bPktComplete = False Then

                    m_szData = String.Empty
                    If m_arrBytes IsNot Nothing AndAlso m_arrBytes.Length > 0 Then

                        'could have multiple packets in last byte array

                        If iStartMarker > 0 Then
                            'packet starts with start marker
                            If m_iStartMarkerPos = -1 Then
                                ' The start marker is recognised only at index 0; a buffer
                                ' starting with any other byte keeps the position at -1 and goes
                                ' on to the length-prefix check.
                                If m_arrBytes(0) = iStartMarker Then
                                    m_iStartMarkerPos = 0
                                End If
                            End If

                        Else
                            'packet does not have a start marker its just a return value, so data in packet
                            m_iStartMarkerPos = 0
                        End If

                        ' The end marker is searched for only once a start is known, and the first
                        ' match in the buffer is used.
                        If m_iStartMarkerPos <> -1 Then
                            'get end marker pos
                            If iEndMarker > 0 Then
                                'end marker, get its pos in the data stream
                                If m_iEndMarkerPos = -1 Then
                                    For I As Integer = 0 To m_arrBytes.Length - 1
                                        If m_arrBytes(I) = iEndMarker Then
                                            m_iEndMarkerPos = I
                                            Exit For

                                        End If
                                    Next
                                End If
                            Else
                                'no end marker
                                m_iEndMarkerPos = 0
                            End If

                            ' With no end marker, the whole buffer becomes one packet and the
                            ' buffer is emptied, since CompleteFrame gets offset 0 and the full
                            ' length.
                            If iEndMarker > 0 Then

                                ' An end position of 0 or -1 counts as not received; the call
                                ' falls through and returns False until more data arrives.
                                If m_iEndMarkerPos <= 0 Then
                                    'do nothing yet, not got it
                                Else
                                    Dim arrPacket As Byte()
                                    ' Buffer [start, 'A', 'B', end, x] has start 0 and end 3, so
                                    ' iPacketLen = 3 - 1 - 1 = 1 and the array has upper bound 1,
                                    ' two bytes "AB". CompleteFrame with offset 2 then removes 2 +
                                    ' 2 = 4 bytes, leaving [x].
                                    Dim iPacketLen = m_iEndMarkerPos - 1 - (m_iStartMarkerPos + 1)
                                    ReDim arrPacket(iPacketLen)
                                    Array.Copy(m_arrBytes, m_iStartMarkerPos + 1, arrPacket, 0, iPacketLen + 1)
                                    CompleteFrame(arrPacket, False, m_iStartMarkerPos + 2)
                                    Return m_bPktComplete 'handle single packet per call
                                End If
                            Else
                                'Econly has a return value not a frame
                                CompleteFrame(m_arrBytes, False, 0)

                            End If
                        Else
                            'do nothing
                        End If

                        'check for tcp 
                        If m_iStartMarkerPos = -1 And m_iEndMarkerPos = -1 AndAlso m_arrBytes.Length >= 2 Then
                            ' The length-prefix path takes two calls. The first reads a big-endian
                            ' 16-bit length from the first two bytes: 0x00 then 0x05 gives "0005",
                            ' which is 5. A later call copies the packet once enough bytes are
                            ' buffered. This path never runs when iStartMarker is 0, because the
                            ' start position is then set to 0.
                            If m_iExpectedBytes = 0 Then
                                'Get the expected packet lengths
                                Dim szLen1 As String
                                Dim szLen2 As String
                                Dim szLen As String
                                ' Any conversion failure leaves the length at 0, so the prefix is
                                ' read again on the next call.
                                Try
                                    szLen1 = Hex(m_arrBytes(0)).PadLeft(2, "0")
                                    szLen2 = Hex(m_arrBytes(1)).PadLeft(2, "0")
                                    szLen = szLen1 & szLen2
                                    m_iExpectedBytes = hextoLong(szLen)
                                Catch ex As Exception
                                    m_iExpectedBytes = 0
                                End Try

                                'is the len > 32767 then we dont want it
                                If m_iExpectedBytes > 32767 Then
                                    m_iExpectedBytes = 0
                                End If

                            Else
                                ' With a length of 5 the buffer needs at least 7 bytes; bytes 2 to
                                ' 6 form the packet, and CompleteFrame removes 5 + 2 = 7.
                                If m_arrBytes.Length >= m_iExpectedBytes + 2 Then
                                    'if yes then treat the remining data as the packet, any returns and we handle in serversocket
                                    'as just a reply form pin pad. 
                                    Dim arrPacket(m_iExpectedBytes - 1) As Byte
                                    Array.Copy(m_arrBytes, 2, arrPacket, 0, m_iExpectedBytes)
                                    CompleteFrame(arrPacket, True, 2)
                                    Return m_bPktComplete 'just handle 1 pkt per call
                                End If
                            End If
                        End If   'end of tcp check
                    Else
                        'nothing recieved this time
                    End If ' end of have bytes
                End If
                Return m_bPktComplete

            End Function

            Public Property DataString() As String
                Get
                    If m_szData Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szData
                    End If
                End Get
                Set(value As String)
                    m_szData = value
                End Set

            End Property
            Public Property ErrorMessage() As String
                Get
                    If m_szError Is Nothing Then
                        Return String.Empty
                    Else
                        Return m_szError
                    End If
                End Get
                Set(value As String)
                    m_szError = value
                End Set

            End Property

            ''' <summary>
            ''' Only the first byte of the array is kept as the expected checksum that CheckSumValid
            ''' compares against.
            ''' </summary>
            Public Sub AddCheckSum(arrBytes As Byte())
                m_bCheckSumByte = arrBytes(0)
            End Sub
            Public ReadOnly Property IsBufferEmpty() As Boolean
                Get

                    If m_arrBytes Is Nothing Then
                        Return True
                    Else
                        If m_arrBytes.Length = 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    End If

                End Get

            End Property
            ''' <summary>
            ''' Only the first lBytesToAdd bytes of arrBytes are taken, so a caller can pass a
            ''' larger receive buffer together with the count actually read.
            ''' </summary>
            Public Sub AddData(arrBytes As Byte(), ByVal lBytesToAdd As Integer)
                AddToArray(arrBytes, m_arrBytes, lBytesToAdd)
            End Sub

            ''' <summary>
            ''' arrMain is ByRef because ReDim replaces the array. When it is Nothing, lTotalBytes
            ''' stays 0 and a new array is made; otherwise it grows with ReDim Preserve. Three
            ''' buffered bytes plus four new give upper bound 6, with the copy starting at index 3.
            ''' </summary>
            Private Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte, ByVal lBytesToAdd As Long)

                Dim lTotalBytes As Long
                If arrMain IsNot Nothing Then
                    lTotalBytes = arrMain.Length
                    ReDim Preserve arrMain(lTotalBytes + lBytesToAdd - 1)
                Else
                    ReDim arrMain(lBytesToAdd - 1)
                End If

                Array.Copy(arrToAdd, 0, arrMain, lTotalBytes, lBytesToAdd)

            End Sub

            ''' <summary>
            ''' Stores only logging context; the buffer starts as Nothing, so IsBufferEmpty is True
            ''' and TotalBytes is 0 until AddData runs.
            ''' </summary>
            Public Sub New(szAppPath As String, eLogID As cLog.eLogType, szClientIP As String, iClientPort As Integer)

                m_szAppPath = szAppPath
                m_eLogid = eLogID
                m_szClientIP = szClientIP
                m_iClientPort = iClientPort

            End Sub

        End Class

        Public Class cPrintLine
            Public m_bBold As Boolean
            Public m_szText As String
            Public m_bDblHeight As Boolean
            Public m_bDblWidth As Boolean

            Public Sub New(szText As String, bBold As Boolean, bDBLHeight As Boolean, bDBLWidth As Boolean)
                m_szText = szText
                m_bBold = bBold
                m_bDblHeight = bDBLHeight
                m_bDblWidth = bDBLWidth

            End Sub

        End Class

        Private Class AdditionalDataResponseRec
            Public m_szReport As String = ""
            Public m_szData As String = ""

        End Class


        Public Class SplitDetailRec
            Public m_dAmount As Decimal
            Public m_szPaymentType As String = ""
            Public m_szAuthCode As String = ""
            Public m_szTransactionType As String = ""
            Public m_dGratuityAmount As Decimal

            ''' <summary>
            ''' True when either the amount or the gratuity is non-zero; a split of 0 with a 2.50
            ''' gratuity counts, while one with both at zero does not.
            ''' </summary>
            Public ReadOnly Property HasValue() As Boolean
                Get
                    If m_dAmount <> 0 Then Return True
                    If m_dGratuityAmount <> 0 Then Return True
                    Return False

                End Get
            End Property


        End Class

        ''' <summary>
        ''' Each delegate pairs a sender with the args class its event delivers; session end,
        ''' transaction lock and transaction result all share PacketArgs.
        ''' </summary>
        Public Delegate Sub OnBroadCastPacketEventHandler(sender As Object, args As StatusArgs)
        Public Delegate Sub OnPacketRecievedEventHandler(sender As Object, args As cSimpleTCPServer.TCPServerEventArgs)
        Public Delegate Sub OnPrintEventHandler(sender As Object, args As PrintArgs)
        Public Delegate Sub OnQuestionEventHandler(sender As Object, args As QuestionArgs)
        Public Delegate Sub OnSessionEndEventHandler(sender As Object, args As PacketArgs)
        Public Delegate Sub OnTimeOutEventHandler(sender As Object, args As TimeOutArgs)
        Public Delegate Sub OnTransactionLockEventHandler(sender As Object, args As PacketArgs)
        Public Delegate Sub OnTransactionResultEventHandler(sender As Object, args As PacketArgs)
        Public Delegate Sub StatusEventHandler(sender As Object, e As cSimpleTCPServer.TCPServerEventArgs)

        ''' <summary>
        ''' Members take implicit values counting up from eNone = 0, so inserting or reordering
        ''' members changes their numbers.
        ''' </summary>
        Private Enum ePacketType
            eNone
            eMessageFrame1
            eTransactionOutCome  'Response from recieving device
            eAdditionalDataRequest
            eSplitSaleReport
            eTicketReport
            eBroadcastPacket
            eKeepAlive
        End Enum

        ''' <summary>
        ''' Values follow None = 0, so TableLockRequestMessage is 1 through TableListRequestMessage
        ''' at 4. This number is what MessageFrame3 writes and MessageFrame1 reads in a field one
        ''' character wide.
        ''' </summary>
        Public Enum ePaymentMode
            None = 0
            TableLockRequestMessage
            TableUnlockRequestMessage
            ReceiptRequestMessage
            TableListRequestMessage
        End Enum

        Public Enum ePaymentTypeOptions
            eNone
            eCard
            eCash
        End Enum

        ''' <summary>
        ''' Codes are explicit and sparse: eOK is 0 and the rest are 6, 7 and 9, so a received
        ''' number maps to a member only on these exact values.
        ''' </summary>
        Public Enum eTransactionStatus
            eOK
            eTransactionCancelled = 6
            eTransactionNotSuccessful = 7
            eRequestReceived = 9
        End Enum

        Public Enum eTransPayMode
            EFTApplicationWillDecideTransactionHandling = 0    ' i.e. Cash or Credit available to current transaction
            MailorderForPaymentType = 1

        End Enum

        ''' <summary>
        ''' Codes run 0 to 6 and then jump to 9 for ReferralConfirmation; each is a single digit.
        ''' </summary>
        Public Enum eTransPayType
            Sale = 0
            Refund = 1
            HotelModeCompletion = 2
            HotelModePreAuthorisation = 3
            TaxFreeCreditCardRefund = 4
            TaxFreeCashRefund = 5
            AccountVerification = 6
            ReferralConfirmation = 9
        End Enum

    End Class

    ''' <summary>
    ''' Outer-level counterparts of the cSession delegates, with their argument types qualified by
    ''' cSession.
    ''' </summary>
    Public Delegate Sub OnBroadCastPacketEventEventHandler(sender As Object, args As cSession.StatusArgs)
    Public Delegate Sub OnPrintEventEventHandler(sender As Object, args As cSession.PrintArgs)
    Public Delegate Sub OnQuestionEventEventHandler(sender As Object, args As cSession.QuestionArgs)
    Public Delegate Sub OnTimeOutEventEventHandler(sender As Object, args As cSession.TimeOutArgs)
    Public Delegate Sub OnTransactionResultEventEventHandler(sender As Object, args As cSession.PacketArgs)

End Class

Public Class cLastPacket
    Public m_szIP As String
    Public m_szPacket As String
    Public m_szLastBillRef As String
End Class

''' <summary>
''' m_szError starts as an empty string while the other fields take their type defaults; m_dAmount
''' is a Double, unlike the Decimal amounts in the session types.
''' </summary>
Public Class cLockTrackResult
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_objTrackRec As cTrackMasterRec
    Public m_dAmount As Double
    Public m_bIsRefund As Boolean
End Class
