' Holds the outcome of one card payment from an EFT terminal: the error state, the transaction
' status, the amounts, the card details and the receipt print flags. DecodeSagem fills the till,
' status, value, type, currency and data fields by cutting a fixed-position reply string. Other
' fields are set directly through their public members. Every string property returns an empty
' string in place of Nothing, so callers can read them without null checks. SaleOnlyValue and
' CardExpiryDate2 are worked out on each read from fields that have already been stored.
Imports EposDatabase
Public Class cChipPinResult

    ''' <summary>
    ''' Starts as eNOError, which is the enum's zero value, until a caller stores a different
    ''' outcome.
    ''' </summary>
    Public m_eErrorCode As eErrorCode
    Private m_szErrorText As String = String.Empty

    Public m_iTillNo As Integer
    Public m_eTransStat As eTransStat
    Public m_dValue As Double
    Public m_dAuthedValue As Double
    Public m_eTransType As eTransType
    Public m_bInvalidTRecord As Boolean
    Private m_szLogJournalMessage As String = String.Empty
    Public m_szRepData As String = String.Empty
    Public m_iCurrencyCode As Integer
    Public m_szPrivData As String = String.Empty
    Public m_dCashBackTotal As Double
    Public m_dCharityDonationValue As Double
    ''' <summary>
    ''' Defaults to the cards log, so a result that is never assigned a log type still logs to
    ''' eCards.
    ''' </summary>
    Public m_eLogID As cLog.eLogType = cLog.eLogType.eCards
    Public m_dGratuityTotal As Double

    ''' <summary>
    ''' A setter given Nothing is allowed, and the getter then reports an empty string.
    ''' </summary>
    Public Property LogJournalMessage As String
        Get
            If m_szLogJournalMessage Is Nothing Then
                Return String.Empty
            Else
                Return m_szLogJournalMessage
            End If
        End Get
        Set(value As String)
            m_szLogJournalMessage = value
        End Set
    End Property

    Public ReadOnly Property SaleOnlyValue As Decimal
        Get

            ' Removes cashback and gratuity from the authorised amount before converting to
            ' Decimal. For example, 50.00 authorised with 10.00 cashback and 2.50 gratuity gives
            ' 37.50. The subtraction is done in Double, so binary rounding can carry into the
            ' result.
            Return CDec(m_dAuthedValue - (m_dCashBackTotal + m_dGratuityTotal))

        End Get
    End Property

    ''' <summary>
    ''' eNone is only an alias of eNOError, so a test against either name matches the same value.
    ''' </summary>
    Public Enum eErrorCode
        eNOError    'situation normal
        eError      'error (details in m_szErrorText
        eProcessingOnThread     '<- obsolete, shouldn't happen now
        eRestartApp 'when change is made to EFT system, calls for an restart of the App to take place to re-start the EFT devices
        eNone = eNOError
    End Enum

    ''' <summary>
    ''' Members take the values 0 to 9 in declaration order. DecodeSagem casts a single reply digit
    ''' straight onto this list, so the digit 4 becomes eTransactionRefused. Every digit from 0 to 9
    ''' lands on a defined member.
    ''' </summary>
    Public Enum eTransStat

        eTransactionAccepted    '!00
        eTransactionAuthorised  '!01
        ePhoneCall
        eTransactionForced    '!03 transaccion forcadae
        eTransactionRefused   '!04
        eCardProhibited       '!05
        eCancelledByOperator  '!06
        eTransactionNOTCompleted
        eOperationImpossible
        eRequestTakenIntoAccount
    End Enum

    ''' <summary>
    ''' Members are numbered 0 to 14 in order. DecodeSagem maps the reply letters A, C, F, M and P
    ''' onto 10 to 14, which are eAccord through eCartePinaultPrintempsRedoute.
    ''' </summary>
    Public Enum eTransType

        eIndifferent
        eBank               '! 1
        eAmex
        eAurore
        eCetelem    '!4
        eCofinoga
        eDinersClub
        ePass
        eFranfinance    '!8
        eJCB
        eAccord
        eCheque
        eFinaref
        eModeus
        eCartePinaultPrintempsRedoute

    End Enum


    ''' <summary>
    ''' The reply is read by 1-based fixed positions: 1-2 till, 3 status, 4-11 amount in hundredths,
    ''' 12 type, 13-67 rep data, 68-70 currency and 71-80 private data. If the string is short, Mid
    ''' returns a shorter or empty piece, and Val of an empty piece is 0.
    ''' </summary>
    Public Sub DecodeSagem(ByVal szData As String, ByVal bRefund As Boolean)
        Dim szBuf As String

        szBuf = Mid(szData, 1, 2)
        ' Val reads only leading digits, so a non-numeric till field decodes as till 0.
        m_iTillNo = CInt(Val(szBuf))

        szBuf = Mid(szData, 3, 1)
        ' CType does not check that the value is in range. The status digit is used as the enum
        ' position without any lookup.
        m_eTransStat = CType(CInt(Val(szBuf)), eTransStat)

        szBuf = Mid(szData, 4, 8)
        ' The amount is in hundredths, so the field 00001250 becomes 12.5.
        m_dValue = Val(szBuf) / 100

        ' A digit type code passes through unchanged, while the five letters are rewritten to
        ' 10-14. Any other letter fails Val and becomes 0, which is eIndifferent.
        szBuf = Mid(szData, 12, 1)
        Select Case szBuf
            Case "A"
                szBuf = "10"
            Case "C"
                szBuf = "11"
            Case "F"
                szBuf = "12"
            Case "M"
                szBuf = "13"
            Case "P"
                szBuf = "14"

        End Select
        ' If the conversion throws, m_eTransType keeps whatever value it held before this call.
        Try
            m_eTransType = CType(CInt(Val(szBuf)), eTransType)
        Catch ex As Exception
            'dodgy conversion, don't worry
        End Try

        ' 55 characters, covering positions 13 through 67, just before the currency field.
        m_szRepData = Mid(szData, 13, 55)

        szBuf = Mid(szData, 68, 3)
        m_iCurrencyCode = CInt(Val(szBuf))

        m_szPrivData = Mid(szData, 71, 10)

        ' The sign is flipped only after decoding, so a refund of 12.5 is stored as -12.5.
        ' m_dAuthedValue is not touched here.
        If bRefund Then
            m_dValue *= -1
        End If


    End Sub


    ''' <summary>
    ''' Drops only the space character, while tabs and other whitespace are kept. For example, "VISA
    ''' DEBIT" becomes "VISADEBIT". An empty CardType returns an empty string.
    ''' </summary>
    Public ReadOnly Property CardTypeNoSpaces As String
        Get
            Dim sztemp As String = String.Empty
            Dim sz As Char
            Dim i As Integer
            If CardType.Length > 0 Then
                For i = 0 To CardType.Length - 1
                    sz = CardType.Chars(i)
                    If CStr(sz) <> " " Then
                        sztemp &= CStr(sz)
                    End If
                Next
            End If
            Return sztemp
        End Get
    End Property


    Private m_szCardType As String

    ''' <summary>
    ''' Reads as an empty string when unset, so the Length check in CardTypeNoSpaces never meets
    ''' Nothing.
    ''' </summary>
    Public Property CardType As String
        Get
            If m_szCardType Is Nothing Then
                Return String.Empty
            Else
                Return m_szCardType
            End If
        End Get
        Set(value As String)
            m_szCardType = value
        End Set
    End Property

    Private m_szStringData1 As String


#Region "Amex"
    Public Property StringData1 As String
        Get
            If m_szStringData1 Is Nothing Then
                Return String.Empty
            Else
                Return m_szStringData1
            End If
        End Get
        Set(value As String)
            m_szStringData1 = value
        End Set
    End Property
#End Region

#Region "Chase"
    Private m_szToken As String
    Private m_szCardNumberHash As String
    Private m_szTransRef As String
    Private m_szTransRef2 As String
    ''' <summary>
    ''' Declared here, but it is exposed through SuspectVersion in the Datecs region.
    ''' </summary>
    Private m_iSuspectVersion As Integer
    Public Property Token As String
        Get
            If m_szToken Is Nothing Then
                Return String.Empty
            Else
                Return m_szToken
            End If
        End Get
        Set(value As String)
            m_szToken = value
        End Set
    End Property

    Public Property TransRef As String
        Get
            If m_szTransRef Is Nothing Then
                Return String.Empty
            Else
                Return m_szTransRef
            End If
        End Get
        Set(value As String)
            m_szTransRef = value
        End Set
    End Property

    Public Property TransRef2 As String
        Get
            If m_szTransRef2 Is Nothing Then
                Return String.Empty
            Else
                Return m_szTransRef2
            End If
        End Get
        Set(value As String)
            m_szTransRef2 = value
        End Set
    End Property

#End Region

#Region "Datecs"
    Private m_szStartDate As String
    ''' <summary>
    ''' Backing field for CardExpiryDate, which is the text that CardExpiryDate2 parses.
    ''' </summary>
    Private m_szEndDate As String
    ''' <summary>
    ''' Backing field for IssueNo.
    ''' </summary>
    Private m_iissue As Integer
    Public Property StartDate As String
        Get
            If m_szStartDate Is Nothing Then
                Return String.Empty
            Else
                Return m_szStartDate
            End If
        End Get
        Set(value As String)
            m_szStartDate = value
        End Set
    End Property

    Public Property SuspectVersion As Integer
        Get
            Return m_iSuspectVersion
        End Get
        Set(value As Integer)
            m_iSuspectVersion = value
        End Set
    End Property

    Public Property CardNumberHash As String
        Get
            If m_szCardNumberHash Is Nothing Then
                Return String.Empty
            Else
                Return m_szCardNumberHash
            End If
        End Get
        Set(value As String)
            m_szCardNumberHash = value
        End Set
    End Property
#End Region

#Region "Shared Definitions"
    Private m_szAuthCode As String
    Private m_dtAuthDateTime As DateTime
    Private m_szEFTCurrency As String
    Private m_szCardIssueCode As String
    Private m_szCardIssueCodeDesc As String
    Private m_szMaskedCardNo As String
    ''' <summary>
    ''' The two print flags both start False and change only through their properties.
    ''' </summary>
    Private m_bCustomerEftPrinted As Boolean
    Private m_bMerchantEftPrinted As Boolean
    ''' <summary>
    ''' Records which EFT system produced this result.
    ''' </summary>
    Private m_eEFTType As cEFTDevices.eEFTSystem
    Public m_szReceiptText As String = String.Empty

    Public Property EFTType As cEFTDevices.eEFTSystem
        Get
            Return m_eEFTType
        End Get
        Set(value As cEFTDevices.eEFTSystem)
            m_eEFTType = value
        End Set
    End Property


    Public Property MerchantEftPrinted As Boolean
        Get
            Return m_bMerchantEftPrinted
        End Get
        Set(value As Boolean)
            m_bMerchantEftPrinted = value
        End Set
    End Property


    Public Property CustomerEFTPrinted As Boolean
        Get
            Return m_bCustomerEftPrinted
        End Get
        Set(value As Boolean)
            m_bCustomerEftPrinted = value
        End Set
    End Property


    Public Property MaskedCardNo As String
        Get
            If m_szMaskedCardNo Is Nothing Then
                Return String.Empty
            Else
                Return m_szMaskedCardNo
            End If
        End Get
        Set(value As String)
            m_szMaskedCardNo = value
        End Set
    End Property


    Public Property AuthCode As String
        Get
            If m_szAuthCode Is Nothing Then
                Return String.Empty
            Else
                Return m_szAuthCode
            End If
        End Get
        Set(value As String)
            m_szAuthCode = value
        End Set
    End Property


    Public Property AuthDateTime As DateTime
        Get
            Return m_dtAuthDateTime
        End Get
        Set(value As DateTime)
            m_dtAuthDateTime = value
        End Set
    End Property


    Public Property EFTCurrency As String
        Get
            If m_szEFTCurrency Is Nothing Then
                Return String.Empty
            Else
                Return m_szEFTCurrency
            End If
        End Get
        Set(value As String)
            m_szEFTCurrency = value
        End Set
    End Property

    Public Property CardIssueCode As String
        Get
            If m_szCardIssueCode Is Nothing Then
                Return String.Empty
            Else
                Return m_szCardIssueCode
            End If
        End Get
        Set(value As String)
            m_szCardIssueCode = value
        End Set
    End Property

    Public Property CardIssueCodeDesc As String
        Get
            If m_szCardIssueCodeDesc Is Nothing Then
                Return String.Empty
            Else
                Return m_szCardIssueCodeDesc
            End If
        End Get
        Set(value As String)
            m_szCardIssueCodeDesc = value
        End Set
    End Property

    Public Property IssueNo As Integer
        Get
            Return m_iissue
        End Get
        Set(value As Integer)
            m_iissue = value
        End Set
    End Property


    Public Property CardExpiryDate As String
        Get
            If m_szEndDate Is Nothing Then
                Return String.Empty
            Else
                Return m_szEndDate
            End If
        End Get
        Set(value As String)
            m_szEndDate = value
        End Set
    End Property


    ''' <summary>
    ''' Accepts "MM/YY" or a four-character "MMYY" and returns the first day of that month in the
    ''' 2000s. For example, "09/27" or "0927" both give day 1, month 9, year 2027. Any other shape,
    ''' or a month outside 1-12 that makes the constructor throw, returns the default
    ''' DateTime.MinValue.
    ''' </summary>
    Public ReadOnly Property CardExpiryDate2 As DateTime
        Get

            Dim dt As DateTime
            Dim sz() As String
            Dim iDay As Integer = 1
            Dim iMonth As Integer
            Dim iYear As Integer
            sz = CardExpiryDate.Split("/"c)

            ' A split into exactly two parts is treated as month and year, and the two-digit year
            ' is moved into the 2000s.
            If sz.Length = 2 Then
                iMonth = cUtilities.StringToInt(sz(0))
                iYear = cUtilities.StringToInt(sz(1))
                iYear = iYear + 2000
                ' A constructor failure is swallowed, so dt stays at its default value and is
                ' returned as it is.
                Try
                    dt = New DateTime(iYear, iMonth, iDay)
                Catch ex As Exception

                End Try
            ElseIf CardExpiryDate.Length = 4 Then
                iMonth = cUtilities.StringToInt(Mid(CardExpiryDate, 1, 2))
                iYear = cUtilities.StringToInt(Mid(CardExpiryDate, 3, 2))
                iYear = iYear + 2000
                Try
                    dt = New DateTime(iYear, iMonth, iDay)
                Catch ex As Exception

                End Try

            End If
            Return dt

        End Get
    End Property

    ''' <summary>
    ''' Meant to carry the details when m_eErrorCode is eError. Like the other string properties, it
    ''' returns an empty string in place of Nothing.
    ''' </summary>
    Public Property ErrorText As String
        Get
            If m_szErrorText Is Nothing Then
                Return String.Empty
            Else
                Return m_szErrorText
            End If
        End Get
        Set(value As String)
            m_szErrorText = value
        End Set
    End Property
#End Region

End Class
