' Decodes comma-separated reply strings from payment and bill-lookup exchanges into one result
' record, and exposes the decoded values as read-only properties. A caller sets ResultType first,
' because DecodeReply and DecodeGetBillReply both choose their field positions from it. The caller
' then runs a decode method and reads the properties. Each decode removes every ASCII ACK
' character (code 6) before splitting on commas, so field positions are counted after that
' removal. PayType and TotalValueReturned are worked out from the decoded fields each time they
' are read, while CardNoHash keeps the first non-empty hash it computes.
Imports EposDatabase

''' <summary>
''' One instance holds the state of its decodes, and no decode clears its fields except
''' TransactionOK. A field absent from a reply therefore keeps its initial value or the value from
''' an earlier decode, so reusing an instance can mix values from different replies.
''' </summary>
Public Class ciLinkResRec
    ''' <summary>
    ''' DecodeReply sets this False at its start and True only when the result-code field parses to
    ''' exactly 0. DecodeGetBillReply does not touch it.
    ''' </summary>
    Private m_bTransactionOK As Boolean
    Private m_szPEDVersion As String
    Private m_bIsRES2 As Boolean
    Private m_szTransactionError As String = String.Empty
    ''' <summary>
    ''' In DecodeReply, 0 marks success and -1 marks a result-code field that could not be parsed.
    ''' DecodeGetBillReply swallows parse failures and keeps the earlier value.
    ''' </summary>
    Private m_iResultCode As Integer = 0
    ''' <summary>
    ''' Bill record ID. In the ePosLinkBillMgr1, ePosLinkBillMgrPayMgr and eVerifonePayMgr layouts,
    ''' the last character of the field is split off as the bill position before the rest is parsed.
    ''' </summary>
    Private m_lTrackMasterRecID As Long
    Private m_szBillRef As String
    ''' <summary>
    ''' 1-based position of the paying table within a shared bill; 0 means no position was decoded.
    ''' </summary>
    Private m_iBillPos As Integer = 0
    Private m_dCashBack As Decimal = 0
    Private m_dAmountTendered As Decimal = 0
    Private m_dGratuity As Decimal = 0
    Private ReadOnly m_dCharityDonation As Decimal = 0
    ''' <summary>
    ''' Typed with the nested private enum but assigned through TransactionType, whose type is
    ''' cOciusBRecord.eTransactionType. It is read by that getter and by TotalValueReturned to
    ''' decide whether to negate a refund.
    ''' </summary>
    Private m_eTransactionType As eTransactionType
    Private m_szPTID As String = String.Empty
    Private m_lMaxBufferSize As Long = 0
    Private m_szMaskedCardNo As String = String.Empty
    Private m_szCardExpiryDate As String = String.Empty
    Private m_szAuthCode As String = String.Empty
    Private m_szCardStartDate As String = String.Empty
    Private m_iIssueNo As Integer
    Private m_szCardNoHash As String = String.Empty
    Private m_szCardType As String = String.Empty
    Private ReadOnly m_szCardToken As String = String.Empty
    ''' <summary>
    ''' Chooses the field layout the decode methods use, so it must be set before decoding.
    ''' </summary>
    Private m_eResultType As eResultRecordType
    Private m_szEmployeeID As String

    ''' <summary>
    ''' In DecodeReply, eVerifonePayMgr, ePosLinkBillMgrPayMgr and ePosLinkBillMgr1 each have their
    ''' own branch, and eVerifone falls to the Case Else layout.
    ''' </summary>
    Public Enum eResultRecordType
        eVerifone
        ePosLinkBillMgr1
        ePosLinkBillMgrPayMgr
        eVerifonePayMgr
    End Enum

    ''' <summary>
    ''' Result of PayType; eNONE when neither the masked card number nor the card type holds any
    ''' text.
    ''' </summary>
    Public Enum ePayType
        eNONE
        eCard
        eCash
    End Enum

    ''' <summary>
    ''' Like the other string getters here, this returns an empty string in place of Nothing, so
    ''' callers can test Length without a null check.
    ''' </summary>
    Public ReadOnly Property AuthCode As String
        Get
            Return If(m_szAuthCode Is Nothing, String.Empty, m_szAuthCode)
        End Get
    End Property

    Public ReadOnly Property EmployeeID As String
        Get
            Return If(m_szEmployeeID Is Nothing, String.Empty, m_szEmployeeID)
        End Get
    End Property

    Public ReadOnly Property BillRef As String
        Get
            Return If(m_szBillRef Is Nothing, String.Empty, m_szBillRef)
        End Get
    End Property

    Public Property TransactionType As cOciusBRecord.eTransactionType
        Set(value As cOciusBRecord.eTransactionType)
            m_eTransactionType = value
        End Set
        Get
            Return m_eTransactionType
        End Get
    End Property

    Public ReadOnly Property IssueNo As Integer
        Get
            Return m_iIssueNo
        End Get
    End Property

    Public ReadOnly Property MaskedCardNo As String
        Get
            Return If(m_szMaskedCardNo Is Nothing, String.Empty, m_szMaskedCardNo)
        End Get
    End Property

    Public ReadOnly Property CardExpiryDate As String
        Get
            Return If(m_szCardExpiryDate Is Nothing, String.Empty, m_szCardExpiryDate)
        End Get
    End Property

    Public ReadOnly Property CardStartDate As String
        Get
            Return If(m_szCardStartDate Is Nothing, String.Empty, m_szCardStartDate)
        End Get
    End Property

    ''' <summary>
    ''' Builds a hash from the card details so that the same card can be matched across payments
    ''' without the masked number alone.
    ''' </summary>
    Public ReadOnly Property CardNoHash As String
        Get
            ' Normalised first so that the Length test below cannot fail on Nothing.
            If m_szCardNoHash Is Nothing Then m_szCardNoHash = String.Empty
            ' The hash is computed once and cached, so a later decode that changes the card fields
            ' does not recompute it. While there is no masked card number, the hash stays empty
            ' and is retried on each read.
            If m_szCardNoHash.Length = 0 AndAlso MaskedCardNo.Length > 0 Then
                ' The inputs are joined in the order expiry, start date, masked number, issue
                ' number. For example, expiry "E", start "", masked "M" and issue 3 hash the
                ' string "EM3".
                m_szCardNoHash = EposDatabase.cUtilities.GetHashString(CardExpiryDate & CardStartDate & MaskedCardNo & CStr(IssueNo))
            End If
            Return m_szCardNoHash
        End Get
    End Property

    Public ReadOnly Property BillPos As Integer
        Get
            Return m_iBillPos
        End Get
    End Property

    Public ReadOnly Property CardToken As String
        Get
            Return If(m_szCardToken Is Nothing, String.Empty, m_szCardToken)
        End Get
    End Property

    Public ReadOnly Property AmountTendered As Decimal
        Get
            Return m_dAmountTendered
        End Get
    End Property

    Public ReadOnly Property Gratuity As Decimal
        Get
            Return m_dGratuity
        End Get
    End Property

    Public ReadOnly Property CharityDonation As Decimal
        Get
            Return m_dCharityDonation
        End Get
    End Property

    Public ReadOnly Property CashBack As Decimal
        Get
            Return m_dCashBack
        End Get
    End Property

    Public ReadOnly Property CardType As String
        Get
            Return If(m_szCardType Is Nothing, String.Empty, m_szCardType)
        End Get
    End Property

    Public ReadOnly Property TrackMasterRecID As Long
        Get
            Return m_lTrackMasterRecID
        End Get
    End Property

    Public ReadOnly Property PEDVersion As String
        Get
            Return If(m_szPEDVersion Is Nothing, String.Empty, m_szPEDVersion)
        End Get
    End Property

    Public ReadOnly Property TransactionError As String
        Get
            Return If(m_szTransactionError Is Nothing, String.Empty, m_szTransactionError)
        End Get
    End Property

    Public ReadOnly Property ResultCode As Integer
        Get
            Return m_iResultCode
        End Get
    End Property

    Public ReadOnly Property TransactionOK As Boolean
        Get
            Return m_bTransactionOK
        End Get
    End Property

    ''' <summary>
    ''' Must be assigned before DecodeReply or DecodeGetBillReply, since both select their field
    ''' positions from this value.
    ''' </summary>
    Public Property ResultType As eResultRecordType
        Get
            Return m_eResultType
        End Get
        Set(value As eResultRecordType)
            m_eResultType = value
        End Set
    End Property

    ''' <summary>
    ''' Decodes a bill-lookup reply, reading only the result code and the error text. Unlike
    ''' DecodeReply it neither resets nor sets TransactionOK, so callers read ResultCode after
    ''' calling it.
    ''' </summary>
    Public Sub DecodeGetBillReply(szData As String)

        If szData Is Nothing Then szData = String.Empty

        Dim iReplyLen As Integer
        Dim bfData As String()
        Dim szFld As String
        Dim iFld As Integer
        ' Removes every ACK character one at a time, so a reply with ACK bytes splits into the
        ' same fields as one without them.
        While True
            iReplyLen = szData.IndexOf(ChrW(6))
            If iReplyLen > -1 Then
                szData = szData.Remove(iReplyLen, 1)
            Else
                Exit While
            End If
        End While

        ' Split keeps empty entries, so consecutive commas still count as fields and the positions
        ' stay fixed.
        bfData = szData.Split(","c)
        ' All three branches read the same positions: field 0 as the result code and field 17 as
        ' the error text.
        Select Case ResultType
            Case eResultRecordType.ePosLinkBillMgr1
                For iFld = 0 To bfData.Length - 1
                    szFld = bfData(iFld)
                    ' A CInt failure is swallowed here, so an unparseable field 0 leaves
                    ' m_iResultCode at its earlier value rather than -1.
                    Try
                        Select Case iFld
                            Case 0
                                m_iResultCode = CInt(szFld)
                            Case 17
                                m_szTransactionError = szFld
                        End Select
                    Catch ex As Exception
                    End Try
                Next

            Case eResultRecordType.ePosLinkBillMgrPayMgr
                For iFld = 0 To bfData.Length - 1
                    szFld = bfData(iFld)
                    Try
                        Select Case iFld
                            Case 0
                                m_iResultCode = CInt(szFld)
                            Case 17
                                m_szTransactionError = szFld
                        End Select
                    Catch ex As Exception
                    End Try
                Next

            Case Else
                For iFld = 0 To bfData.Length - 1
                    szFld = bfData(iFld)
                    Try
                        Select Case iFld
                            Case 0
                                m_iResultCode = CInt(szFld)
                            Case 17
                                m_szTransactionError = szFld
                        End Select
                    Catch ex As Exception
                    End Try
                Next

        End Select
    End Sub

    Private Function BillPosFromBit(szBit As String) As Integer

        Dim iBillPos As Integer = 0

        If szBit IsNot Nothing AndAlso szBit.Length > 0 Then
            Select Case szBit.ToUpper
                Case "A"
                    iBillPos = 1

                Case "B"
                    iBillPos = 2

                Case "C"
                    iBillPos = 3

                Case "D"
                    iBillPos = 4

                Case "E"
                    iBillPos = 5

                Case "F"
                    iBillPos = 6

                Case "G"
                    iBillPos = 7

                Case "H"
                    iBillPos = 8

                Case "I"
                    iBillPos = 9

                Case Else
                    Try
                        iBillPos = CInt(szBit)
                    Catch ex As Exception
                        iBillPos = 0
                    End Try

            End Select
        End If
        Return iBillPos
    End Function

    ''' <summary>
    ''' Decodes a payment reply into the record's fields using the layout chosen by ResultType.
    ''' Fields are read by position after ACK removal and a comma split. The loop runs in ascending
    ''' order, so later fields can depend on the result code decoded earlier in the same pass.
    ''' </summary>
    Public Sub DecodeReply(szData As String)

        ' Reset first so that a failed or empty reply cannot report success left over from an
        ' earlier decode.
        m_bTransactionOK = False

        If szData Is Nothing Then szData = String.Empty
        ' An empty reply still goes through the split below as one empty field, which leaves
        ' m_bTransactionOK False in every branch.
        If szData.Length = 0 Then
            m_bTransactionOK = False
        End If

        Dim iReplyLen As Integer
        Dim bfData As String()
        Dim szFld As String
        Dim iFld As Integer
        ' As in DecodeGetBillReply, every ACK character is removed before splitting.
        While True
            iReplyLen = szData.IndexOf(ChrW(6))
            If iReplyLen > -1 Then
                szData = szData.Remove(iReplyLen, 1)
            Else
                Exit While
            End If
        End While

        ' Empty entries are kept, so each field's index matches its position in the reply.
        bfData = szData.Split(","c)

        Select Case ResultType
            ' Layout: 0 result code; 2 to 4 amount tendered, cash back and gratuity; 5 to 8 masked
            ' number, expiry, issue number and start date; 11 PTID; 15 auth code; 17 card number
            ' or error text; 19 employee ID; 21 bill reference with a position letter or digit.
            Case eResultRecordType.eVerifonePayMgr
                For iFld = 0 To bfData.Length - 1
                    szFld = bfData(iFld)
                    ' Empty fields are skipped only in this branch, so a blank field leaves the
                    ' earlier value of its property in place.
                    If szFld IsNot Nothing AndAlso szFld.Length > 0 Then
                        Select Case iFld
                            Case 0
                                Try
                                    m_iResultCode = CInt(szFld)
                                Catch ex As Exception
                                    '-1 indicates that the call failed or that the result couldn't be interpreted
                                    m_iResultCode = -1
                                End Try
                                If m_iResultCode = 0 Then
                                    m_bTransactionOK = True
                                End If

                            Case 2
                                m_dAmountTendered = cUtilities.StringToDouble(szFld)

                            Case 3
                                m_dCashBack = CDec(cUtilities.StringToDouble(szFld))

                            Case 4
                                m_dGratuity = CDec(cUtilities.StringToDouble(szFld))

                            Case 5
                                m_szMaskedCardNo = cUtilities.StringtoString(szFld)

                            Case 6
                                m_szCardExpiryDate = szFld

                            Case 7
                                m_iIssueNo = cUtilities.StringToInt(szFld)

                            Case 8
                                m_szCardStartDate = szFld

                            Case 11
                                m_szPTID = szFld

                            Case 15
                                m_szAuthCode = szFld

                            ' Depends on field 0 having been decoded earlier in the loop. On a
                            ' zero result, field 17 fills the masked card number only if field 5
                            ' left it empty; otherwise field 17 is kept as error text.
                            Case 17
                                If m_iResultCode = 0 Then
                                    If MaskedCardNo.Length = 0 Then m_szMaskedCardNo = szFld
                                Else
                                    m_szTransactionError = szFld
                                End If

                            Case 19
                                m_szEmployeeID = szFld

                            Case 21
                                m_szBillRef = szFld
                                If szFld.Length >= 2 Then
                                    'Both this code and the Cloud/ConvertBillToBit procedure append a { alpha } based suffix to the
                                    'trackmaster Rec ID so that if a bill payment is carried out from a pos and there are multiple
                                    '{tables} for that bill - e.g. one customer bought lunch for themselves and two colleagues and they
                                    'have asked to pay separately - then the system knows which order item records should be flagged
                                    'as being paid. If the VERIFONE app detects a bill with the same trackmaster rec id being paid
                                    'from a POS terminal that is already being taken payment for, then the user at that POS is prompted
                                    'to select the table whose items will be flagged as being paid, hence the need to pass the
                                    'suffix back from the other system
                                    'e.g. lunch for three people on bill 1001
                                    'the first person pays for their own entry 1001a or 1001A
                                    'a colleague hands over a card and payment goes through 1001b or 1001B etc
                                    Dim szSuffix As String = Mid(szFld, 1, szFld.Length - 1)
                                    ' szSuffix holds everything except the last character and
                                    ' szBit holds only that character. For example, "1001b" gives
                                    ' record ID 1001 and position 2. A digit-only value such as
                                    ' "57" also loses its last character, giving ID 5 and position
                                    ' 7.
                                    Dim szBit As String = Mid(szFld, szFld.Length)
                                    m_lTrackMasterRecID = cUtilities.StringToLong(szSuffix)
                                    m_iBillPos = BillPosFromBit(szBit)
                                Else
                                    ' A one-character value becomes the whole record ID, and
                                    ' m_iBillPos keeps its earlier value.
                                    m_lTrackMasterRecID = cUtilities.StringToLong(szFld)
                                End If

                        End Select
                    End If
                Next
                ' Sleep(0) gives up the rest of the current time slice to other ready threads
                ' before the method returns.
                System.Threading.Thread.Sleep(0)

            ' Layout: 0 marker text; 1 PTID; 2 record ID plus position digit; 3 result code; 4
            ' cash back; 5 gratuity; 6 to 9 card details; 13 card type; 16 auth code; 18 cash
            ' marker or error text; 20 employee ID; 22 amount tendered.
            Case eResultRecordType.ePosLinkBillMgrPayMgr
                For iFld = 0 To bfData.Length - 1
                    szFld = bfData(iFld)
                    Select Case iFld
                        Case 0
                            ' Continue For only moves on to field 1, and a field 0 other than
                            ' RESULT is ignored as well.
                            If szFld = "RESULT" Then
                                '"RESULT" does not indicate result or not - it is fixed text designed to help separate this response from other traffic that is flying aroud
                                Continue For
                            End If

                        Case 1
                            m_szPTID = szFld

                        Case 2
                            ' Split as in the eVerifonePayMgr branch, but the last character goes
                            ' through CLng, so a letter position gives 0. For example, "10013"
                            ' gives ID 1001 and position 3, and "1001B" gives ID 1001 and position
                            ' 0. A value under two characters gives ID 0.
                            If szFld.Length >= 2 Then
                                Dim szSuffix As String = Mid(szFld, 1, szFld.Length - 1)
                                Dim szBit As String = Mid(szFld, szFld.Length)
                                Try
                                    m_lTrackMasterRecID = CLng(szSuffix)
                                Catch ex As Exception
                                    m_lTrackMasterRecID = 0
                                End Try
                                Try
                                    m_iBillPos = CLng(szBit)
                                Catch ex As Exception
                                    m_iBillPos = 0
                                End Try
                            Else
                                m_lTrackMasterRecID = 0
                            End If

                        Case 3
                            Try
                                m_iResultCode = CInt(szFld)
                            Catch ex As Exception
                                '-1 indicates that the call failed or that the result couldn't be interpreted
                                m_iResultCode = -1
                            End Try
                            ' Fields 13 and 18 test this code, which works because field 3 is
                            ' decoded before them in the ascending loop.
                            If m_iResultCode = 0 Then
                                m_bTransactionOK = True
                            End If

                        Case 4
                            Try
                                ' Val reads only the leading numeric part, so "2.50x" gives 2.5
                                ' and "x" gives 0. The Catch is reached only when the result does
                                ' not fit a Decimal.
                                m_dCashBack = CDec(Val(szFld))
                            Catch ex As Exception
                                m_dCashBack = 0
                            End Try

                        Case 5
                            m_dGratuity = CDec(cUtilities.StringToDouble(szFld))

                        Case 6
                            m_szMaskedCardNo = cUtilities.StringtoString(szFld)

                        Case 7
                            m_szCardExpiryDate = szFld

                        Case 8
                            m_iIssueNo = cUtilities.StringToInt(szFld)

                        Case 9
                            m_szCardStartDate = szFld

                        Case 13
                            ' The card type is taken only on a non-negative result code. The
                            ' marker text is removed and the rest trimmed, so "DEBIT (Enhanced
                            ' Management Information)" becomes "DEBIT".
                            If m_iResultCode >= 0 Then
                                m_szCardType = szFld
                                If m_szCardType IsNot Nothing AndAlso m_szCardType.Length > 0 Then
                                    m_szCardType = m_szCardType.Replace("(Enhanced Management Information)", "")
                                    m_szCardType = Trim(m_szCardType)
                                End If
                            End If

                        Case 16
                            m_szAuthCode = szFld

                        Case 18
                            ' On a non-negative result, only the exact text CASH/OTHER replaces
                            ' the card type from field 13, and PayType then reads it as cash. On a
                            ' negative result, including -1 from an unparseable field 3, this
                            ' field is stored as error text.
                            If m_iResultCode >= 0 Then
                                If szFld IsNot Nothing Then
                                    If szFld = "CASH/OTHER" Then
                                        m_szCardType = Trim(szFld)
                                    End If
                                End If
                            Else
                                m_szTransactionError = szFld
                            End If

                        Case 22
                            Try
                                m_dAmountTendered = CDec(Val(szFld))
                            Catch ex As Exception
                                m_dAmountTendered = 0
                            End Try

                        Case 20
                            m_szEmployeeID = szFld

                    End Select
                Next

            ' Layout: 0 RES2 flag; 1 PTID; 5 PED version; 6 maximum buffer size; 7 record ID with
            ' position digit; 8 result code; 10 to 16 amounts and card details; 20 card type; 23
            ' auth code; 25 error text.
            Case eResultRecordType.ePosLinkBillMgr1
                For iFld = 0 To bfData.Length - 1
                    szFld = bfData(iFld)
                    Select Case iFld
                        Case 0
                            If szFld.ToUpper = "RES2" Then
                                m_bIsRES2 = True
                            Else
                                m_bIsRES2 = False
                            End If

                        Case 1
                            m_szPTID = szFld

                        Case 5
                            m_szPEDVersion = szFld

                        Case 6
                            Try
                                m_lMaxBufferSize = CLng(szFld)
                            Catch ex As Exception
                                m_lMaxBufferSize = 0
                            End Try

                        Case 7
                            ' Split as in the ePosLinkBillMgrPayMgr branch: a letter position
                            ' parses to 0, and a value under two characters gives record ID 0.
                            If szFld.Length >= 2 Then
                                Dim szSuffix As String = Mid(szFld, 1, szFld.Length - 1)
                                Dim szBit As String = Mid(szFld, szFld.Length)
                                Try
                                    m_lTrackMasterRecID = CLng(szSuffix)
                                Catch ex As Exception
                                    m_lTrackMasterRecID = 0
                                End Try
                                Try
                                    m_iBillPos = CLng(szBit)
                                Catch ex As Exception
                                    m_iBillPos = 0
                                End Try
                            Else
                                m_lTrackMasterRecID = 0
                            End If

                        Case 8
                            Try
                                m_iResultCode = CInt(szFld)
                            Catch ex As Exception
                                '-1 indicates that the call failed or that the result couldn't be interpreted
                                m_iResultCode = -1
                            End Try
                            If m_iResultCode = 0 Then
                                m_bTransactionOK = True
                            End If

                        Case 10
                            Try
                                m_dAmountTendered = CDec(Val(szFld))
                            Catch ex As Exception
                                m_dAmountTendered = 0
                            End Try

                        Case 11
                            Try
                                m_dCashBack = CDec(Val(szFld))
                            Catch ex As Exception
                                m_dCashBack = 0
                            End Try

                        Case 12
                            m_dGratuity = CDec(cUtilities.StringToDouble(szFld))

                        Case 13
                            ' Unlike the two PayMgr layouts, the masked number is stored as
                            ' received, without passing through cUtilities.StringtoString.
                            m_szMaskedCardNo = szFld

                        Case 14
                            m_szCardExpiryDate = szFld

                        Case 15
                            m_iIssueNo = cUtilities.StringToInt(szFld)

                        Case 16
                            m_szCardStartDate = szFld

                        Case 20
                            m_szCardType = szFld
                            If m_szCardType IsNot Nothing AndAlso m_szCardType.Length > 0 Then
                                m_szCardType = m_szCardType.Replace("(Enhanced Management Information)", "")
                                m_szCardType = Trim(m_szCardType)
                            End If

                        Case 23
                            m_szAuthCode = szFld

                        Case 25
                            ' The error text is stored whatever the result code, unlike the
                            ' ePosLinkBillMgrPayMgr layout, which stores it only on a negative
                            ' code.
                            m_szTransactionError = szFld

                    End Select
                Next

            ' Same positions as ePosLinkBillMgr1 except field 7. Here field 7 is the whole record
            ' ID with no bill position, so m_iBillPos keeps its earlier value.
            Case Else
                For iFld = 0 To bfData.Length - 1
                    szFld = bfData(iFld)
                    Select Case iFld
                        Case 0
                            If szFld.ToUpper = "RES2" Then
                                m_bIsRES2 = True
                            Else
                                m_bIsRES2 = False
                            End If

                        Case 1
                            m_szPTID = szFld

                        Case 5
                            m_szPEDVersion = szFld

                        Case 6
                            Try
                                m_lMaxBufferSize = CLng(szFld)
                            Catch ex As Exception
                                m_lMaxBufferSize = 0
                            End Try

                        Case 7
                            ' An empty or non-numeric field gives record ID 0.
                            If szFld.Length > 0 Then
                                Try
                                    m_lTrackMasterRecID = CLng(szFld)
                                Catch ex As Exception
                                    m_lTrackMasterRecID = 0
                                End Try
                            Else
                                m_lTrackMasterRecID = 0
                            End If

                        Case 8
                            Try
                                m_iResultCode = CInt(szFld)
                            Catch ex As Exception
                                '-1 indicates that the call failed or that the result couldn't be interpreted
                                m_iResultCode = -1
                            End Try
                            If m_iResultCode = 0 Then
                                m_bTransactionOK = True
                            End If

                        Case 10
                            Try
                                m_dAmountTendered = CDec(Val(szFld))
                            Catch ex As Exception
                                m_dAmountTendered = 0
                            End Try

                        Case 11
                            Try
                                m_dCashBack = CDec(Val(szFld))
                            Catch ex As Exception
                                m_dCashBack = 0
                            End Try

                        Case 12
                            m_dGratuity = CDec(cUtilities.StringToDouble(szFld))

                        Case 13
                            m_szMaskedCardNo = szFld

                        Case 14
                            m_szCardExpiryDate = szFld

                        Case 15
                            m_iIssueNo = cUtilities.StringToInt(szFld)

                        Case 16
                            m_szCardStartDate = szFld

                        Case 20
                            m_szCardType = szFld
                            If m_szCardType IsNot Nothing AndAlso m_szCardType.Length > 0 Then
                                m_szCardType = m_szCardType.Replace("(Enhanced Management Information)", "")
                                m_szCardType = Trim(m_szCardType)
                            End If

                        Case 23
                            m_szAuthCode = szFld

                        Case 25
                            m_szTransactionError = szFld

                    End Select
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Derives cash or card from the decoded text fields rather than from a dedicated flag.
    ''' </summary>
    Public ReadOnly Property PayType As ePayType
        Get
            Dim ePType As ePayType = ePayType.eNONE

            ' The masked card number is checked first: CASH and CASH/OTHER in any case mean cash,
            ' and any other text means card.
            If MaskedCardNo.Length > 0 Then
                Select Case MaskedCardNo.ToUpper
                    Case "CASH", "CASH/OTHER"
                        ePType = ePayType.eCash

                    Case Else
                        ePType = ePayType.eCard
                End Select
            End If

            '.. if the masked card number does not show a cash payment, check the card name for the key indicators
            If ePType <> ePayType.eCash AndAlso CardType.Length > 0 Then
                ' The card type can still turn a card result into cash. For example, masked number
                ' "****1234" with card type "cash/other" gives eCash, while an empty masked number
                ' with a non-cash card type gives eCard.
                Select Case CardType.ToUpper
                    Case "CASH", "CASH/OTHER"
                        ePType = ePayType.eCash

                    Case Else
                        ePType = ePayType.eCard
                End Select
            End If

            Return ePType
        End Get
    End Property

    ''' <summary>
    ''' Sums the amount tendered, cash back and gratuity as a Double. For example, 10.00 + 0 + 1.50
    ''' gives 11.5, or -11.5 when the transaction type is a refund.
    ''' </summary>
    Public ReadOnly Property TotalValueReturned As Double
        Get
            Dim dValReturned As Double

            dValReturned = CDbl(m_dAmountTendered + m_dCashBack + m_dGratuity)
            If m_eTransactionType = eTransactionType.eRefund Then
                'A refund may be passed back as positive, so the sign is swapped so that the pos adds the
                'value to the basket that has to be zeroed. If the refund already comes through as
                'negative then don't do anything

                If dValReturned > 0 Then dValReturned *= -1
            End If
            Return dValReturned
        End Get
    End Property

    ''' <summary>
    ''' Private to the class; it types m_eTransactionType and supplies the eRefund value that
    ''' TotalValueReturned compares against.
    ''' </summary>
    Private Enum eTransactionType
        ePurchase
        eRefund
        eCashAdvance
    End Enum
End Class
