''' <summary>
''' Holds the outcome of a request: an error code and message, a completion flag, a raw byte buffer
''' and a text payload in Data. It also decodes that payload into typed message objects. The payload
''' is a list of fields separated by Chr(4), and field 0 is normally a numeric report type;
''' ReportType reads that field so a caller can pick which nested class's decode method to call on
''' the same Data text. Each nested decoder assigns fields strictly by position, and some expand one
''' field into a second level of records. Record lists split on Chr(3) with subfields split on
''' Chr(2), while question lists split on "|" and "=". The array-building decoders append to their
''' arrays without clearing them first, so each instance should be decoded once.
''' </summary>
Public Class cGetPayScenceResult
    ''' <summary>
    ''' Public byte buffer that no member of this class reads or writes, so its contents are
    ''' whatever callers put there.
    ''' </summary>
    Public m_arrBytes() As Byte
    Private m_szData As String
    Private m_eErrorCode As eTCPErrorCodes
    Private m_szErrorMessage As String
    Private m_bPacketComplete As Boolean
    ''' <summary>
    ''' With no assignment the code reads as eNOERROR, because that member is the enum's zero value.
    ''' </summary>
    Public Property ErrorCode() As eTCPErrorCodes
        Get
            Return m_eErrorCode
        End Get
        Set(ByVal Value As eTCPErrorCodes)
            m_eErrorCode = Value
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            ' Maps Nothing to String.Empty so callers can concatenate or test Length without a
            ' null check, even though the field itself can still hold Nothing.
            If m_szErrorMessage Is Nothing Then
                Return String.Empty
            Else
                Return m_szErrorMessage
            End If
        End Get
        Set(ByVal Value As String)
            m_szErrorMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' A plain flag that callers set and read; nothing in this class changes it.
    ''' </summary>
    Public Property PacketComplete() As Boolean
        Get
            Return m_bPacketComplete
        End Get
        Set(ByVal Value As Boolean)
            m_bPacketComplete = Value
        End Set
    End Property
    Public Property Data() As String
        Get
            ' Returning String.Empty here keeps the Split calls in ReportType safe when no payload
            ' has been stored yet.
            If m_szData Is Nothing Then
                Return String.Empty
            Else
                Return m_szData
            End If
        End Get
        Set(ByVal Value As String)
            m_szData = Value
        End Set
    End Property
    Public ReadOnly Property ReportType() As eReportTypes
        Get
            ' String.Split always returns at least one element, so even an empty Data yields one
            ' empty first field to convert.
            Dim arrLines() As String = Me.Data.Split(Chr(&H4))
            ' Nothing for an enum is its zero value, eUnknown.
            Dim eReturn As PosLink.cGetPayScenceResult.eReportTypes = Nothing
            If arrLines.Length > 0 Then
                Try
                    ' CType turns the text into a number before making the enum, so "70" gives
                    ' eReceiptData. Text such as "" or "abc" throws and falls to eUnknown. A
                    ' numeric field that matches no member, such as "3", still converts without
                    ' error and gives an unnamed value.
                    eReturn = CType(arrLines(0), eReportTypes)
                Catch ex As Exception
                    eReturn = eReportTypes.eUnknown
                End Try
            End If
            Return eReturn
        End Get
    End Property
    ''' <summary>
    ''' Decodes a question message with fields 0 to 5: report type, message, question type, two
    ''' integers, and a question list in field 5.
    ''' </summary>
    Public Class cQuestionMsg
        Public m_eReportTYpe As eReportTypes
        Public m_szMessage As String
        Public m_szQuestionType As String
        Public m_iDP As Integer
        Public m_iLen As Integer
        Public m_szQuestionString As String = String.Empty
        Public m_arrQuestions() As cQuestion
        Public Sub DecodeQuestionMsg(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            ' Only indices 0 to 5 are read, and any extra fields are ignored. Missing trailing
            ' fields leave their members at their defaults, so m_szQuestionString stays
            ' String.Empty.
            For i As Integer = 0 To arrData.Length - 1
                Select Case i
                    Case 0
                        ' This is an implicit string-to-enum conversion outside any Try, so
                        ' non-numeric text throws out of DecodeQuestionMsg after the earlier
                        ' fields are set.
                        m_eReportTYpe = arrData(i)
                    Case 1
                        m_szMessage = arrData(i)
                    Case 2
                        m_szQuestionType = arrData(i)
                    Case 3
                        ' Implicit conversion to Integer: fractional text is rounded, and
                        ' non-numeric text throws out of the method.
                        m_iDP = arrData(i)
                    Case 4
                        m_iLen = arrData(i)
                    Case 5
                        m_szQuestionString = arrData(i)
                End Select
            Next
            ' Example: "A=Yes|B=No|" splits into "A=Yes", "B=No" and "". The empty piece is
            ' skipped, which leaves two cQuestion entries: A/Yes and B/No.
            If Not m_szQuestionString Is Nothing AndAlso m_szQuestionString.Length > 0 Then
                Dim arr() As String = m_szQuestionString.Split("|")
                For Each sz As String In arr
                    If Not sz Is Nothing AndAlso sz.Length > 0 Then
                        Dim arr2() As String = sz.Split("=")
                        ' A piece with no "=" or more than one, such as "A=x=y", does not split
                        ' into exactly two parts and is dropped silently.
                        If arr2.Length = 2 Then
                            Dim i As Integer
                            ' The array grows by one slot per accepted pair. Because it is not
                            ' reset at the start of the method, a second call on the same instance
                            ' appends after the earlier entries.
                            If m_arrQuestions Is Nothing Then
                                i = 0
                            Else
                                i = m_arrQuestions.Length
                            End If
                            ReDim Preserve m_arrQuestions(i)
                            m_arrQuestions(i) = New cQuestion
                            m_arrQuestions(i).m_szItemData = arr2(0)
                            m_arrQuestions(i).m_szText = arr2(1)
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' One answer choice: the text before "=" becomes m_szItemData and the text after it
        ''' becomes m_szText.
        ''' </summary>
        Public Class cQuestion
            Public m_szItemData As String
            Public m_szText As String
        End Class
    End Class
    ''' <summary>
    ''' Decodes an EFT status update. The field order is report type, message, status code, then
    ''' terminate flag, so the message comes before the status.
    ''' </summary>
    Public Class cEFTMessage
        Public m_eReportTYpe As eReportTypes
        Public m_eEFTStatus As eStatus
        Public m_szMessage As String
        Public m_bTerminate As Boolean
        Public Sub DecodeEFTMessage(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                Select Case i
                    Case 0
                        m_eReportTYpe = arrData(i)
                    Case 1
                        m_szMessage = arrData(i)
                    Case 2
                        ' The number converts straight into eStatus, so "12" becomes InsertCard.
                        ' Non-numeric text throws, because this decoder has no Try.
                        m_eEFTStatus = arrData(i)
                    Case 3
                        m_bTerminate = EposDatabase.cUtilities.StringToBool(arrData(i))
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Returns True only for InsertCard (12) and PresentCard (17). For example, status field
        ''' "17" gives True, while "21" (PleaseWait) gives False.
        ''' </summary>
        Public ReadOnly Property ShowCancel() As Boolean
            Get
                Select Case m_eEFTStatus
                    Case eStatus.InsertCard
                        Return True
                    Case eStatus.PresentCard
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property
        ''' <summary>
        ''' These members are not declared in numeric order, but each keeps a fixed number because
        ''' field 2 of the payload is converted directly by value. A number that is not listed still
        ''' converts and makes ShowCancel return False.
        ''' </summary>
        Public Enum eStatus
            Approved = 10
            Authorizing = 5
            BadSwipe = 22
            Busy = 2
            Cancelled = 7
            CardError = 13
            CardExpired = 23
            CardInsert = 3
            CardNotSupported = 19
            CommunicationFailureRetrying = 25
            Completion = 6
            Connecting = 8
            ConnectionMade = 9
            Declined = 11
            DeclinedByCard = 24
            Idle = 1
            InsertCard = 12
            PresentCard = 17
            PINVerify = 4
            PleaseWait = 21
            PresentOnlyOneCard = 20
            ProcessingError = 14
            RemoveCard = 15
            RePresentCard = 18
            Retrying = 16
            Unknown = 0
        End Enum
    End Class
    ''' <summary>
    ''' Decodes a two-field message: a report type, then a port number held as a Long.
    ''' </summary>
    Public Class cAutoSubPortNo
        Public m_eReportTYpe As eReportTypes
        Public m_lPortNo As Long
        Public Sub DecodeStatusMsg(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                ' Each field converts inside its own Try, so a bad field leaves that member
                ' unchanged and decoding goes on with the next index.
                Try
                    Select Case i
                        Case 0
                            m_eReportTYpe = arrData(i)
                        Case 1
                            ' For example, "8080" gives 8080. An empty or non-numeric field
                            ' throws, the error is swallowed, and m_lPortNo stays 0 on a new
                            ' instance.
                            m_lPortNo = CLng(arrData(i))
                    End Select
                Catch ex As Exception

                End Try

            Next
        End Sub
    End Class
    ''' <summary>
    ''' Decodes a status message laid out as report type, message text, then terminate flag, with
    ''' the same per-field Try behavior as cAutoSubPortNo.
    ''' </summary>
    Public Class cStatusMsg
        Public m_eReportTYpe As eReportTypes
        Public m_szMessage As String
        Public m_bTerminate As Boolean
        Public Sub DecodeStatusMsg(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                Try
                    Select Case i
                        Case 0
                            m_eReportTYpe = arrData(i)
                        Case 1
                            m_szMessage = arrData(i)
                        Case 2
                            m_bTerminate = EposDatabase.cUtilities.StringToBool(arrData(i))
                    End Select
                Catch ex As Exception

                End Try

            Next
        End Sub

    End Class
    ''' <summary>
    ''' This layout has no report-type field. Field 0 is the error flag and field 1 the error text;
    ''' a third field is matched by Case 2 but not stored.
    ''' </summary>
    Public Class cRegisterPATMessge
        Public m_bError As Boolean
        ''' <summary>
        ''' Starts as String.Empty, so it stays non-null when the payload has fewer than two fields.
        ''' </summary>
        Public m_szError As String = String.Empty
        Public Sub DecodeMsg(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                Select Case i
                    Case 0
                        m_bError = EposDatabase.cUtilities.StringToBool(arrData(i))
                    Case 1
                        m_szError = arrData(i)
                    Case 2

                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Decodes a report summary of twelve fields. Fields 9 and 10 are expanded into the
    ''' m_arrIssuerTotals and m_arrLines arrays, while field 11 is kept only as text in
    ''' m_szTransactionsData.
    ''' </summary>
    Public Class cReportMsg
        Public m_eReportType As eReportTypes
        Public m_eStatus As eRequestStatus
        Public m_dCashBackTotal As Decimal
        Public m_dRefundsTotal As Decimal
        Public m_bReportValid As Boolean
        Public m_dSalesTotal As Decimal
        Public m_dTotal As Decimal
        Public m_arrIssuerTotals() As cIssuerTotals
        Public m_arrLines() As cReceiptLine
        Public m_arrTransaction() As cReportTransactions

        Public m_szIssuerTotalsData As String
        Public m_szLineItemData As String
        Public m_szTransactionsData As String
        Public m_bTerminate As Boolean
        Public m_szTitle As String
        ''' <summary>
        ''' Turns m_eStatus into display text, and SendFail gives troubleshooting advice instead of
        ''' a label. A number that is not in the enum falls through and returns an empty string.
        ''' </summary>
        Public ReadOnly Property RequestStatusMessage() As String
            Get
                Select Case Me.m_eStatus
                    Case eRequestStatus.UnSent
                        Return "Un Sent"

                    Case eRequestStatus.BadRequestFormat
                        Return "Bad Request Format"

                    Case eRequestStatus.BadResponseFormat
                        Return "Bad Response Format"

                    Case eRequestStatus.BadResponseSize
                        Return "Bad Response Size"

                    Case eRequestStatus.ConnectionFail
                        Return "Connection Fail"

                    Case eRequestStatus.NoData
                        Return "No Data"

                    Case eRequestStatus.NONE
                        Return "NONE"

                    Case eRequestStatus.NotAuthenticated
                        Return "Not Authenticated"

                    Case eRequestStatus.ReceptionError
                        Return "Reception Error"

                    Case eRequestStatus.ReceptionTimeout
                        Return "Reception Timeout"

                    Case eRequestStatus.RequestSent
                        Return "Request Sent"

                    Case eRequestStatus.SendFail
                        Return "Check PDQ, Check Cables, Restart POS, Problem please call you support."

                End Select
                Return ""
            End Get
        End Property
        ''' <summary>
        ''' Uses the same numbers as cTransactionResponse.eRequestStatus but is a separate type, so
        ''' values of the two cannot be assigned to each other without conversion. Field 1 text such
        ''' as "1004" becomes ReceptionTimeout.
        ''' </summary>
        Public Enum eRequestStatus
            NONE = 0
            UnSent = -1
            SendFail = 1002
            RequestSent = 1000
            ReceptionTimeout = 1004
            ReceptionError = 1005
            NotAuthenticated = 1008
            NoData = 1009
            ConnectionFail = 1001
            BadResponseSize = 1007
            BadResponseFormat = 1006
            BadRequestFormat = 1003
        End Enum
        Public Sub DecodeMsg(ByVal szData As String)
            ' Every conversion here runs outside any Try. A malformed numeric or decimal field
            ' therefore throws before the issuer-total and line-item lists are expanded.
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                Select Case i
                    Case 0
                        m_eReportType = arrData(i)
                    Case 1
                        m_eStatus = arrData(i)
                    Case 2
                        m_szTitle = arrData(i)
                    Case 3
                        m_dCashBackTotal = arrData(i)
                    Case 4
                        m_dRefundsTotal = arrData(i)
                    Case 5
                        m_bReportValid = EposDatabase.cUtilities.StringToBool(arrData(i))
                    Case 6
                        m_dSalesTotal = arrData(i)
                    Case 7
                        m_dTotal = arrData(i)
                    Case 8
                        m_bTerminate = EposDatabase.cUtilities.StringToBool(arrData(i))
                    Case 9
                        m_szIssuerTotalsData = arrData(i)
                    Case 10
                        m_szLineItemData = arrData(i)
                    Case 11
                        m_szTransactionsData = arrData(i)
                End Select
            Next
            ' Issuer totals are records joined by Chr(3). Two records with a trailing Chr(3) split
            ' into three pieces; the empty last piece is skipped, which leaves two cIssuerTotals
            ' entries, each parsed by cIssuerTotals.Decode.
            If Not m_szIssuerTotalsData Is Nothing AndAlso m_szIssuerTotalsData.Length > 0 Then
                Dim arr() As String = m_szIssuerTotalsData.Split(Chr(&H3))
                For Each sz As String In arr
                    If Not sz Is Nothing AndAlso sz.Length > 0 Then
                        Dim i As Integer
                        ' Grows the array one slot per record and appends to any entries left from
                        ' an earlier call on the same instance.
                        If m_arrIssuerTotals Is Nothing Then
                            i = 0
                        Else
                            i = m_arrIssuerTotals.Length
                        End If
                        ReDim Preserve m_arrIssuerTotals(i)
                        m_arrIssuerTotals(i) = New cIssuerTotals
                        m_arrIssuerTotals(i).Decode(sz)
                    End If
                Next

            End If
            ' Line items use the same Chr(3) record and Chr(2) subfield layout as issuer totals,
            ' and each record is parsed by cReceiptLine.Decode.
            If Not m_szLineItemData Is Nothing AndAlso m_szLineItemData.Length > 0 Then
                Dim arr() As String = m_szLineItemData.Split(Chr(&H3))

                For Each sz As String In arr
                    If Not sz Is Nothing AndAlso sz.Length > 0 Then

                        Dim i As Integer
                        If m_arrLines Is Nothing Then
                            i = 0
                        Else
                            i = m_arrLines.Length
                        End If

                        ReDim Preserve m_arrLines(i)
                        m_arrLines(i) = New cReceiptLine

                        m_arrLines(i).Decode(sz)
                    End If
                Next
            End If
        End Sub
    End Class
    ''' <summary>
    ''' A plain holder whose outcome field uses the cTransactionResponse.eTransResp numbering; it
    ''' has no decode method of its own.
    ''' </summary>
    Public Class cReportTransactions
        Public m_szAuthCode As String
        Public m_dTransactionAmount As Decimal
        Public m_szTransactionNumber As String
        Public m_eTransactionOutcome As cTransactionResponse.eTransResp

    End Class
    ''' <summary>
    ''' One card-scheme subtotal. Its Decode reads Chr(2)-separated subfields in this order: scheme
    ''' name, refunds, sales, total.
    ''' </summary>
    Public Class cIssuerTotals
        Public m_szCardScheme As String
        Public m_dRefunds As Decimal
        Public m_dSales As Decimal
        Public m_dTotal As Decimal
        Public Sub Decode(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H2))
            For i As Integer = 0 To arrData.Length - 1

                Select Case i
                    Case 0
                        m_szCardScheme = arrData(i)

                    Case 1
                        ' The implicit conversion to Decimal has no Try, so a non-numeric subfield
                        ' throws back into cReportMsg.DecodeMsg.
                        m_dRefunds = arrData(i)

                    Case 2
                        m_dSales = arrData(i)

                    Case 3
                        m_dTotal = arrData(i)

                End Select

            Next
        End Sub
    End Class
    ''' <summary>
    ''' One printable receipt line, shared by cReportMsg and cReceiptMsg. The Chr(2) subfields are
    ''' text, line ID, barcode type, content type, graphic type and sort ID.
    ''' </summary>
    Public Class cReceiptLine
        Public m_szText As String
        Public m_lLineID As Long
        ''' <summary>
        ''' The three type members are plain Integers rather than enums, so any numeric value is
        ''' accepted.
        ''' </summary>
        Public m_eBarCodeType As Integer
        Public m_eContentType As Integer
        Public m_eGraphicType As Integer
        Public m_iSortID As Integer
        Public Sub Decode(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H2))
            For i As Integer = 0 To arrData.Length - 1

                Select Case i
                    Case 0
                        m_szText = arrData(i)

                    Case 1
                        m_lLineID = arrData(i)

                    Case 2
                        m_eBarCodeType = arrData(i)

                    Case 3
                        m_eContentType = arrData(i)

                    Case 4
                        m_eGraphicType = arrData(i)

                    Case 5
                        m_iSortID = arrData(i)

                End Select

            Next
        End Sub
    End Class
    ''' <summary>
    ''' Decodes receipt data laid out as report type, title, then line records in field 2. The
    ''' records use the same Chr(3) and Chr(2) layout as report line items.
    ''' </summary>
    Public Class cReceiptMsg
        Public m_eReportTYpe As eReportTypes

        ''' <summary>
        ''' Both text fields start as String.Empty, so a payload with only a report type still
        ''' leaves them non-null.
        ''' </summary>
        Public m_szLineData As String = String.Empty
        Public m_arrLines() As cReceiptLine
        Public m_szReportTitle As String = String.Empty
        Public Sub DecodeReceiptMsg(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                Select Case i
                    Case 0
                        m_eReportTYpe = arrData(i)
                    Case 1
                        m_szReportTitle = arrData(i)
                    Case 2
                        m_szLineData = arrData(i)

                End Select
            Next
            If Not m_szLineData Is Nothing AndAlso m_szLineData.Length > 0 Then
                Dim arr() As String = m_szLineData.Split(Chr(&H3))

                For Each sz As String In arr
                    If Not sz Is Nothing AndAlso sz.Length > 0 Then

                        Dim i As Integer
                        If m_arrLines Is Nothing Then
                            i = 0
                        Else
                            i = m_arrLines.Length
                        End If

                        ReDim Preserve m_arrLines(i)
                        m_arrLines(i) = New cReceiptLine

                        m_arrLines(i).Decode(sz)
                    End If
                Next
            End If
        End Sub

    End Class
    ''' <summary>
    ''' Decodes a cancel reply laid out as report type, a raw integer status, a cancelled flag, then
    ''' a terminate flag. Conversions are not guarded, so a bad field throws out of the method.
    ''' </summary>
    Public Class cCancelTransactionMsg
        Public m_eReportTYpe As eReportTypes
        Public m_iStatus As Integer
        Public m_bCanceled As Boolean
        Public m_bTerminate As Boolean
        Public Sub DecodeCancelTransMessage(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                Select Case i
                    Case 0
                        m_eReportTYpe = arrData(i)
                    Case 1
                        m_iStatus = arrData(i)
                    Case 2
                        m_bCanceled = EposDatabase.cUtilities.StringToBool(arrData(i))
                    Case 3
                        m_bTerminate = EposDatabase.cUtilities.StringToBool(arrData(i))
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Decodes a transaction reply of up to 21 fields (indices 0 to 20) and offers text and success
    ''' checks built from the decoded outcome. Money values here are Doubles, unlike the Decimals in
    ''' the report classes.
    ''' </summary>
    Public Class cTransactionResponse
        Public m_eReportTYpe As eReportTypes
        Public m_eRequestStatus As eRequestStatus
        Public Enum eRequestStatus
            NONE = 0
            UnSent = -1
            SendFail = 1002
            RequestSent = 1000
            ReceptionTimeout = 1004
            ReceptionError = 1005
            NotAuthenticated = 1008
            NoData = 1009
            ConnectionFail = 1001
            BadResponseSize = 1007
            BadResponseFormat = 1006
            BadRequestFormat = 1003
        End Enum
        ''' <summary>
        ''' Field 2 converts straight into this enum by number, so 1 is Authorized and 10 is
        ''' PartialAuthorized.
        ''' </summary>
        Public m_eTransactionResponse As eTransResp
        Public Enum eTransResp
            Void = 7
            Unknown = 0
            UnableToProcess = 5
            UnableToConnect = 6
            UnableToAuthorize = 4
            RequestRecieved = 9
            PartialAuthorized = 10
            NotProcessed = 3
            NotAuthorized = 2
            Cancelled = 8
            Authorized = 1
        End Enum
        Public m_dAmount As Double
        Public m_szAuthCode As String
        Public m_dCashBack As Double
        Public m_dGratuity As Double
        Public m_dTotalAmount As Double
        Public m_szDateOfStart As String
        Public m_szMerchantID As String
        Public m_szPrimaryAccountNumber As String
        Public m_szPrimaryAccountNumberSequence As String
        Public m_szTransactionDate As String
        Public m_eInputType As eTransactionInputType
        Public Enum eTransactionInputType
            Inserted = 3
            Keyed = 1
            KeyedNotPresent = 5
            None = 0
            Swiped = 2
            Waved = 4
        End Enum
        Public m_szNameOfCardScheme As String
        Public m_szDateOfExpiration As String
        Public m_szNameOfMerchant As String
        Public m_szReceiptID As String
        Public m_szTerminalID As String
        Public m_eCardVerificationMethod As eCardVerificationMethod
        Public Enum eCardVerificationMethod
            None = 1
            NotAvailable = 0
            PIN = 3
            PINBypass = 5
            Signature = 2
            SignatureAndPIN = 4
        End Enum
        Public m_szReferenceReceipt As String
        Public Sub DecodeTransactionResponse(ByVal szData As String)
            Dim arrData() As String = szData.Split(Chr(&H4))
            For i As Integer = 0 To arrData.Length - 1
                ' Empty fields are skipped and each conversion is wrapped in its own Try, so blank
                ' or malformed fields leave their members at defaults. For example, fields 0 to 3
                ' of "1", "1000", "1" and "12.50" give eTransactionResponse, RequestSent,
                ' Authorized and an amount of 12.5.
                If Not arrData(i) Is Nothing AndAlso arrData(i).Length > 0 Then
                    Try

                        Select Case i
                            Case 0
                                m_eReportTYpe = arrData(i)
                            Case 1
                                m_eRequestStatus = arrData(i)
                            Case 2
                                m_eTransactionResponse = arrData(i)
                            Case 3
                                m_dAmount = arrData(i)
                            Case 4
                                m_szAuthCode = arrData(i)
                            Case 5
                                m_dCashBack = arrData(i)
                            Case 6
                                m_dGratuity = arrData(i)
                            Case 7
                                m_dTotalAmount = arrData(i)
                            Case 8
                                m_szDateOfStart = arrData(i)
                            Case 9
                                m_szMerchantID = arrData(i)
                            Case 10
                                m_szPrimaryAccountNumber = arrData(i)
                            Case 11
                                m_szPrimaryAccountNumberSequence = arrData(i)
                            Case 12
                                m_szTransactionDate = arrData(i)
                            Case 13
                                m_eInputType = arrData(i)
                            Case 14
                                m_szNameOfCardScheme = arrData(i)
                            Case 15
                                m_szDateOfExpiration = arrData(i)
                            Case 16
                                m_szNameOfMerchant = arrData(i)
                            Case 17
                                m_szReceiptID = arrData(i)
                            Case 18
                                m_szTerminalID = arrData(i)
                            Case 19
                                ' Field 19 converts by number, so "3" gives PIN and "0" gives
                                ' NotAvailable; these numbers differ from the order the members
                                ' are declared in.
                                m_eCardVerificationMethod = arrData(i)
                            Case 20
                                m_szReferenceReceipt = arrData(i)
                        End Select
                    Catch ex As Exception
                    End Try

                End If
            Next
        End Sub
        ''' <summary>
        ''' Only Authorized (1) and PartialAuthorized (10) count as success. Every other outcome,
        ''' including Unknown when field 2 was empty, returns False.
        ''' </summary>
        Public ReadOnly Property TransactionOk() As Boolean
            Get
                Select Case m_eTransactionResponse
                    Case eTransResp.Authorized
                        Return True

                    Case eTransResp.PartialAuthorized
                        Return True
                End Select
                Return False
            End Get
        End Property
        Public ReadOnly Property RequestStatusString() As String
            Get
                ' Starts at "Unknown" so a number with no enum member still returns text, unlike
                ' cReportMsg.RequestStatusMessage, which returns "".
                Dim szReturn As String = "Unknown"
                Select Case m_eRequestStatus
                    Case eRequestStatus.UnSent
                        szReturn = "UnSent"
                    Case eRequestStatus.BadRequestFormat
                        szReturn = "Bad Request Format"

                    Case eRequestStatus.BadResponseFormat
                        szReturn = "Bad Response Format"

                    Case eRequestStatus.BadResponseSize
                        szReturn = "Bad ResponseSize"

                    Case eRequestStatus.ConnectionFail
                        szReturn = "Connection Fail"

                    Case eRequestStatus.NoData
                        szReturn = "No Data"

                    Case eRequestStatus.NONE
                        szReturn = "NONE"

                    Case eRequestStatus.NotAuthenticated
                        szReturn = "Not Authenticated"

                    Case eRequestStatus.ReceptionError
                        szReturn = "Reception Error"

                    Case eRequestStatus.ReceptionTimeout
                        szReturn = "Reception Timeout"

                    Case eRequestStatus.RequestSent
                        szReturn = "Request Sent"

                    Case eRequestStatus.SendFail
                        szReturn = "Check PDQ, Check Cables, Restart POS, Problem please call you support."

                End Select
                Return szReturn
            End Get
        End Property
        Public ReadOnly Property TransactionResponseString() As String
            Get
                Dim szReturn As String = "Unknown"
                ' A new cGlobalSettings is created and asked for its currency interface on every
                ' read, even when the chosen branch does not use it.
                Dim cs As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.Currency)
                Select Case m_eTransactionResponse
                    Case eTransResp.Authorized
                        ' The authorized wording comes from EposDatabase.cUsrTxt.AuthorizedString
                        ' for the base currency, and the negative and partial cases add a prefix
                        ' to that same word.
                        szReturn = EposDatabase.cUsrTxt.AuthorizedString(cs.BaseCurrency)
                    Case eTransResp.Cancelled
                        szReturn = "Cancelled"
                    Case eTransResp.NotAuthorized

                        szReturn = "Not " & EposDatabase.cUsrTxt.AuthorizedString(cs.BaseCurrency)
                    Case eTransResp.NotProcessed
                        szReturn = "Not Processed"

                    Case eTransResp.PartialAuthorized
                        szReturn = "Partial " & EposDatabase.cUsrTxt.AuthorizedString(cs.BaseCurrency)

                    Case eTransResp.RequestRecieved
                        szReturn = "Request Received"

                    Case eTransResp.UnableToAuthorize
                        szReturn = "Unable To " & EposDatabase.cUsrTxt.AuthorizedString(cs.BaseCurrency)

                    Case eTransResp.UnableToConnect
                        szReturn = "Unable To Connect"

                    Case eTransResp.UnableToProcess
                        szReturn = "Unable To Process"

                    Case eTransResp.Void
                        szReturn = "Void"
                    Case eTransResp.Unknown
                        ' An Unknown outcome falls back to the request status text. For example,
                        ' response 0 with request status 1001 gives "Connection Fail".
                        szReturn = RequestStatusString
                End Select
                Return szReturn
            End Get
        End Property
    End Class

    ''' <summary>
    ''' These are the numbers carried in field 0 of the payloads that ReportType and the decoders
    ''' read. The values are not contiguous, so a number in a gap converts without error but matches
    ''' no named member.
    ''' </summary>
    Public Enum eReportTypes
        eUnknown = 0
        eTransactionResponse = 1
        eGetReportReponse = 2
        eCancelTransaction = 4
        eAutoSubPortNo = 50
        eReceiptData = 70
        eQuestionForPOS = 99
        eStatusMsg = 100
        eEftStatus = 90
    End Enum
    ''' <summary>
    ''' Members are numbered implicitly from 0, from eNOERROR = 0 through eNotLoggedOn = 5, so
    ''' inserting a member in the middle changes the numbers of those after it.
    ''' </summary>
    Public Enum eTCPErrorCodes
        eNOERROR
        eSocketClosed
        eTimeOut
        eException
        eSpecificError
        eNotLoggedOn
    End Enum
End Class
