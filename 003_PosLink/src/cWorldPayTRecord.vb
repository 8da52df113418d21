' Represents one card-payment transaction exchanged with a payment terminal as newline-separated
' "number=value" lines. SendString builds a request from the properties the caller sets, and
' DecodeReply parses a reply into private fields that are exposed mostly through read-only
' properties. The enums hold the numeric codes used on both sides: request codes are written with
' CType, and reply codes are cast straight from the parsed numbers. Most reply amounts are divided
' by 100 on decode, and the refund sign is applied on read by TotalValue, CashBackValue and
' GratuityValue. CardNoHash, TransactionAccepted, TransactionError and AuthDateTime are derived
' from stored fields, so they reflect whatever the last decode or setter left there.
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog

Public Class cWorldPayTRecord

    ''' <summary>
    ''' Codes read from reply field 2 by DecodeReply. TotalValue makes the amount negative for
    ''' eRefund and eRefundWithToken. CType does not check enum membership, so a code missing from
    ''' this list is still stored as its bare number.
    ''' </summary>
    Public Enum eTransTypeResult
        eSale = 0                      '*
        eCancel = 3                    '*
        eSaleWithCashBack = 9          '*
        eSaleWithToken = 12             '*
        eRefundWithToken = 13           '*
        eRefund = 20                   '*
        eEFTInfo = 26                   '*
        ePollTransactionStatus = 40    '*
        eDeleteTransactions = 41       '*
        ePollCloseTableRequests = 42   '*
        eCloseTransaction = 43         '*
        eAccountVerification = 58         '*New Operation code for Validating whether the provided Payment card is valid or not.This operation only validates that the Payment card is currently active on the payment system and doesn't perform any financial transaction.
        eCashbackTransactionResponse = 64   '*  Starting the Cash Back over the counter on request
        eSignatureVerificationResponse = 66   '*
    End Enum

    ''' <summary>
    ''' Result codes read from reply field 3. TransactionAccepted and TransactionError both switch
    ''' on these values. eTransactionPerformed, the two pinpad-connection values and the gift-card
    ''' values have no case in TransactionError, so they read "Unknown".
    ''' </summary>
    Public Enum eTransResult
        ''' <summary>
        ''' DecodeReply resets the result to this value before parsing, so it remains here when a
        ''' reply carries no field 3.
        ''' </summary>
        eUnknown = 0                  '*
        eApprovedOnline = 1           '*
        eApprovedOffline = 2          '*
        eApprovedManual = 3           '*
        eDeclinedOnline = 4           '*
        eDeclinedOffLine = 5          '*
        eCancelled = 9                '*
        eTransactionPerformed = 10         '*TransactionPerformed(Say where the transaction that needed to be performed status is needed for Last transaction)
        eCaptureCardDeclinedOnLine = 16    '*
        eTransactionAborted = 19           '*
        ePreSalesCompleted = 20            '*
        ePreSalesRejected = 21             '*
        eCardNumberNotMatched = 22         '*
        eExpiryDateNotMatched = 23         '*
        eInvalidTransactionState = 24      '*
        eTransactionNotValidForRequestOperation = 25  '*
        eInvalidPGTR = 26                   '*
        eInvalidMerchant = 27               '*
        eInvalidTerminal = 28               '*
        eMerchantStatusNotValid = 29        '*
        eInvalidCardNumber = 30             '*
        eExpiredCard = 31                   '*
        ePreValidCard = 32                  '*
        eInvalidIssueNumber = 33            '*
        eInvalidCardExpiryDate = 34         '*
        eInvalidStartDate = 35              '*
        eCardNotAccepted = 36               '*
        eTransactionNotAllowed = 37         '*
        eCashBackNotAllowed = 38            '*
        eStatusBusy = 42                    '*
        eStatusNotBusy = 43                 '*
        ePinpadNotConnected = 44            '*
        ePinpadConnected = 45               '*
        eAVSDetailsRequired = 50            '*

        eCardActivated_GiftCard = 60         '
        eCardAlreadyActivated_GiftCard = 61  '
        eCardNotActivated_GiftCard = 62      '
        eHotListedCard_GiftCard = 63         'Card hotlisted
        eInsufficientBalance_GiftCard = 64   'In sufficient balance left in card
        eInvalidSecurityCode_GiftCard = 65   'Invalid Security Code on the card

    End Enum

    ''' <summary>
    ''' Request codes that SendString writes as field 2 through CType(TransType, Integer). A member
    ''' without an initializer takes the previous value plus one, so eCancelTransaction is 3 and
    ''' eShowEFTWindow is 91. Inserting or reordering a member therefore changes the code sent for
    ''' every later implicit member, up to the next explicit one.
    ''' </summary>
    Public Enum eTransactionType
        eSale = 0           '     Sale with or without cashback
        ePreAuth                        '1     '     "01" for a pre-auth
        eSalesCompletion               '2     '     "02" for a Sales completion
        eCancelTransaction '3     '     "03" for a trans cancellation transaction
        eTaxFreeVoucher = 8         '8     '     "08" for a tax free voucher transaction
        ePurchasewithCashBack = 9     '9     '     "09" for a purchase with cash back transaction
        eVoidTransaction = 10    '10       '     "10" void transaction
        eCreateMerchantSubscriptionWallet  '11    '     "11" Create merchant subscription wallet
        eSaleWithMerchantSubscriptionWallet   '12   '     "12" sale with merchant subscription wallet
        eRefundWithMerchantSubscriptionWallet    '13   '     "13" refund with merchant subscription wallet
        eRefund = 20                       '20    '     "20" Refund transactions

        ePrintingDuplicateMerchantReceipt = 22 '
        ePrintingDuplicateCustomerReceipt       '23 '
        eCheckPinpadConnection                       '24 '
        eGetTotalNumberOfOfflineStoredTransactions    '25 '
        eGetSerialNumberOfConnectedPinpad = 26         '26 '
        eEPOSReceiptDataPrinting                  '27 '
        eCheckCard = 30                 '30     Check the state of the pin pad
        eCheckStatus = 34               '34     Similar to check card
        eLastTransactionResult '35       Last transaction result
        eXReport '36       X Report
        eZReport '37       Z Report (all transactions since last Z Report)
        ePollForTransactionResult = 40 '40   Poll for transaction result
        eSaleGiftCard = 51       '51
        eRefundGiftCard '52
        eLoadGiftCard '53
        eActivationGiftCard '54
        eBalanceEnquiryGiftCard '55

        eHideEFTWindow = 90
        eShowEFTWindow
        eCloseEVT = 99
    End Enum

    ''' <summary>
    ''' Stored from reply field 1. No property in this class exposes it.
    ''' </summary>
    Public Enum ePosEntryMode
        eXZReportAndTransactionTypeCancel = 0 'Default value if not present

        eKeyedTransaction = 1 'Key through keys on the PED
        eStripeTransaction = 2 'When reference to the track data is in nontransit format.
        'Track data may be sent in case of sales refund.
        eChipTransaction = 5 'When reference to the track data is in nontransit format
        'Track data may be sent in case of sales refund.
        eCashTransaction = 21  'Not implemented
        eCardHolderNotPresent = 81
    End Enum

    ''' <summary>
    ''' Stored from reply field 41 but not exposed. The CardType property returns the text of field
    ''' 6, not this value.
    ''' </summary>
    Public Enum eCardType
        eNonFuelCard = 0
        eFuelCardType = 1
        eCardNotSupportedOnEasyVTerminal = 2
    End Enum

    ''' <summary>
    ''' Stored from reply field 14. No property in this class exposes it.
    ''' </summary>
    Public Enum eCardVerificationMethod
        eUnknown = 0                 'Unknown result
        eSignatureVerified = 1
        ePinVerified = 2
        eCardHolderNotPresent = 7
        eNoCVM = 8
        eSignatureAndPinVerified = 10
    End Enum

    ''' <summary>
    ''' Chooses which optional fields SendString adds. eCardNotPresentTransaction adds the card
    ''' details 5 to 12, eTransactionTypeSaleCompletion adds 5, 6 and 13, the wallet sub-type adds
    ''' 19, and eMandatoryForCashTransaction adds 20 and 28. The implicit members take the values 2
    ''' to 5.
    ''' </summary>
    Public Enum eSubType
        eNone = 0
        eTransactionTypeIsPurchaseWithCashBack = 1 '
        eCardNotPresentTransaction '2 'Card not present transaction
        eTransactionTypeSaleCompletion '3 'Sales completion
        eTransactionSaleRefundWithMerchantSubscriptionWallet '4 'Sale/ Refund with merchant subscription wallet
        eMandatoryForCashTransaction '5 'Cash transaction
    End Enum

    ''' <summary>
    ''' Sent as request field 1. DecodeReply overwrites it with reply field 98.
    ''' </summary>
    Private m_szTransRef As String = String.Empty
    Private m_eTransType As eTransactionType
    Private ReadOnly m_eOriginalTransType As eTransactionType
    Private m_szMerchantSubscriptionWalletRef As String = String.Empty
    ''' <summary>
    ''' Transaction amount. The caller sets it before SendString, and DecodeReply replaces it with
    ''' reply field 38 divided by 100, so 1250 gives 12.5.
    ''' </summary>
    Private m_dTransValve As Double
    Private m_szCheckCardIndicator As String = String.Empty
    Private m_szConvertedCurrencyName As String = String.Empty
    ''' <summary>
    ''' Reply fields 71 and 72 are stored as parsed, without the division by 100 used for the other
    ''' amounts. Neither has a property.
    ''' </summary>
    Private m_dConvertedAmount As Double
    Private m_dCurrencyConversionRate As Double
    Private m_dBalanceAmountForGiftCard As Double
    Private m_dPenniesDonationAmount As Double
    ''' <summary>
    ''' Set and read through PAN, but neither sent by SendString nor filled by DecodeReply. Both of
    ''' those use m_szCardNumber for field 5.
    ''' </summary>
    Private m_szPAN As String = String.Empty
    Private m_szCVV As String = String.Empty
    Private m_szAddress As String = String.Empty
    Private m_szPostCode As String = String.Empty
    Private m_szStartDate As String = String.Empty
    ''' <summary>
    ''' Filled both by the caller and by reply field 30. It is part of the CardNoHash input and is
    ''' sent as field 11 only when greater than zero.
    ''' </summary>
    Private m_iIssueNo As Integer = 0
    Private ReadOnly m_szPayToken As String = String.Empty
    Private m_eTransSubType As eSubType = eSubType.eNone
    Private m_szTransRef2 As String = String.Empty 'Optional value 2 for Reference
    Private m_eTransResult As eTransResult
    Private m_ePosEntryMode As ePosEntryMode 'To indicate the mode of POS entry used
    Private m_eTransTypeResult As eTransTypeResult
    Private m_eCardVerificationMethod As eCardVerificationMethod
    Private m_eCardType As eCardType
    ''' <summary>
    ''' Reply field 59, exposed as Token.
    ''' </summary>
    Private m_szSHA1 As String = String.Empty
    Private m_szCurrency As String = String.Empty
    Private m_szCardIssueCode As String = String.Empty
    Private m_szRetrievalReferenceNumber As String = String.Empty
    Private m_szSerialNumberOfConnectedPinPad As String = String.Empty
    ''' <summary>
    ''' Hash used to determine if the card has already been used so that
    ''' payments can be anonomised.
    ''' Calculated from card expiry date + card start date + card number + issue number.
    ''' </summary>
    Private m_szCardNoHash As String = String.Empty
    ''' <summary>
    ''' Computed on the first read once a card number exists, then cached. Later changes to
    ''' CardNumber, CardExpiryDate or IssueNo do not refresh it, and a read while CardNumber is
    ''' empty returns empty without caching. The parts are joined with no separator: expiry EXP, an
    ''' empty start date, card 1234 and issue 0 hash the string EXP12340.
    ''' </summary>
    Public ReadOnly Property CardNoHash() As String
        Get
            If m_szCardNoHash Is Nothing Then m_szCardNoHash = String.Empty
            If m_szCardNoHash.Length = 0 AndAlso CardNumber.Length > 0 Then
                m_szCardNoHash = GetHashString(CardExpiryDate & CardStartDate & CardNumber & IssueNo)
            End If
            Return m_szCardNoHash
        End Get
    End Property
    Private m_lTotalNumberOfOfflineStoredTransactions As Long
    Private m_szAuthCode As String = String.Empty
    Private m_szCardNumber As String = String.Empty
    Private m_szCardDescription As String = String.Empty
    ''' <summary>
    ''' Reply field 7, used by CardStartDate and the hash. It is separate from m_szStartDate, which
    ''' holds reply field 15 and feeds request field 10.
    ''' </summary>
    Private m_szCardStartDate As String = String.Empty
    Private m_szAuthDate As String = String.Empty
    Private m_szAuthTime As String = String.Empty
    Private m_szCardHolderName As String = String.Empty
    Private m_szCardHolderNameEx As String = String.Empty
    Private m_szMerchantID As String = String.Empty
    Private m_szTerminalID As String = String.Empty
    Private m_lEFTSeqNo As Long = 0
    Private m_szMerchantAddress As String = String.Empty
    Private m_szMerchantName As String = String.Empty
    Private m_szReferalTelNo1 As String = String.Empty
    Private m_szReferalTelNo2 As String = String.Empty
    Private m_szPGTRReferance As String = String.Empty
    Private m_szAID As String = String.Empty
    Private m_szTransStatus As String = String.Empty
    ''' <summary>
    ''' Sent as request field 97 when non-empty, and refilled from reply field 97.
    ''' </summary>
    Private m_szBillLodgeRef As String 'Not to be used for worldpay only added to aid debugging
    Private m_szTerminalVerificationResults As String = String.Empty
    Private m_szRetentionReminder As String = String.Empty
    Private m_szCustomerDeclaration As String 'Customer declaration
    Private m_szAdditionalResponseData As String 'Additional response data
    Private m_szReceiptNumber As String 'Receipt number
    Private m_szCardExpiryDate As String = String.Empty
    ''' <summary>
    ''' Set only when DecodeReply meets field 99, the same number SendString writes as its data-end
    ''' line.
    ''' </summary>
    Private m_bPacketOK As Boolean = False
    Private m_dCashBackValue As Double = 0
    Private m_dGratuity As Double = 0
    Private ReadOnly m_dCashTenderAmount As Double = 0
    Private m_szReceiptData As String = String.Empty
    ''' <summary>
    ''' Like most string getters here, this one maps Nothing to an empty string, so SendString and
    ''' callers can test Length without a null check.
    ''' </summary>
    Public Property ReceiptData() As String
        Get
            If m_szReceiptData Is Nothing Then Return String.Empty
            Return m_szReceiptData
        End Get
        Set(value As String)
            m_szReceiptData = value
        End Set
    End Property

    ReadOnly Property TransResult() As eTransResult
        Get
            Return m_eTransResult
        End Get
    End Property

    Public Property PGTRReferance() As String
        Get
            If m_szPGTRReferance Is Nothing Then Return String.Empty
            Return m_szPGTRReferance
        End Get
        Set(sz As String)
            m_szPGTRReferance = sz
        End Set
    End Property

    Public Property PAN() As String
        Get
            If m_szPAN Is Nothing Then Return String.Empty
            Return m_szPAN
        End Get
        Set(sz As String)
            m_szPAN = sz
        End Set
    End Property

    Public Property IssueNo() As Integer
        Get
            Return m_iIssueNo
        End Get
        Set(num As Integer)
            m_iIssueNo = num
        End Set
    End Property

    Public Property CVV() As String
        Get
            If m_szCVV Is Nothing Then Return String.Empty
            Return m_szCVV
        End Get
        Set(sz As String)
            m_szCVV = sz
        End Set
    End Property

    Public Property Address() As String
        Get
            If m_szAddress Is Nothing Then Return String.Empty
            Return m_szAddress
        End Get
        Set(sz As String)
            m_szAddress = sz
        End Set
    End Property

    Public Property PostCode() As String
        Get
            If m_szPostCode Is Nothing Then Return String.Empty
            Return m_szPostCode
        End Get
        Set(sz As String)
            m_szPostCode = sz
        End Set
    End Property

    Public Property RetrievalReferenceNumber() As String
        Get
            If m_szRetrievalReferenceNumber Is Nothing Then Return String.Empty
            Return m_szRetrievalReferenceNumber
        End Get
        Set(value As String)
            m_szRetrievalReferenceNumber = value
        End Set
    End Property

    'Card start date
    Public Property StartDate() As String
        Get
            If m_szStartDate Is Nothing Then Return String.Empty
            Return m_szStartDate
        End Get
        Set(sz As String)
            m_szStartDate = sz
        End Set
    End Property

    Public Property BillLodgeRef() As String
        Get
            If m_szBillLodgeRef Is Nothing Then Return String.Empty
            Return m_szBillLodgeRef
        End Get
        Set(value As String)
            m_szBillLodgeRef = value
        End Set
    End Property

    ''' <summary>
    ''' Reply field 74, parsed by GetWPValue, so it accepts both whole pence and a decimal amount.
    ''' </summary>
    ReadOnly Property CharityDonationValue() As Double
        Get
            Return m_dPenniesDonationAmount
        End Get
    End Property

    'Transaction Signature SHA1
    ReadOnly Property Token() As String  '***
        Get
            If m_szSHA1 Is Nothing Then Return String.Empty
            Return m_szSHA1
        End Get
    End Property

    ''' <summary>
    ''' Maps the three-character issue code of reply field 60 to a scheme name by exact match. "5"
    ''' and "0005" give UNKNOWN, as do Nothing, an empty string and any code absent from the list,
    ''' such as 018.
    ''' </summary>
    Public Shared Function GetCardType(szType As String) As String
        If Not szType Is Nothing Then
            If szType.Length > 0 Then
                Select Case szType
                    Case "001"
                        Return "Visa Debit"
                    Case "002"
                        Return "UK Electron"
                    Case "003"
                        Return "Visa Purchasing"
                    Case "004"
                        Return "Visa"
                    Case "005"
                        Return "Mastercard"
                    Case "006"
                        Return "UK Maestro"
                    Case "007"
                        Return "Solo"
                    Case "008"
                        Return "JCB"
                    Case "009"
                        Return "Maestro"
                    Case "010"
                        Return "Visa ATM"
                    Case "011"
                        Return "ARVAL PHH"
                    Case "012"
                        Return "AMEX"
                    Case "013"
                        Return "Diners Club International"
                    Case "014"
                        Return "Laser"
                    Case "015"
                        Return "Duet"
                    Case "016"
                        Return "HN MasterCard"
                    Case "017"
                        Return "HN PLCC"
                    Case "020"
                        Return "Discover"
                    Case "021"
                        Return "US Debit"
                    Case "022"
                        Return "Debit Mastercard"
                    Case "023"
                        Return "MasterCard Purchasing"
                    Case Else
                End Select
            End If
        End If
        Return "UNKNOWN"
    End Function

    ''' <summary>
    ''' The sign follows TransType, the request code, and not the decoded reply type that TotalValue
    ''' uses. With TransType eRefund a stored 5 reads as -5. SendString writes the raw field, not
    ''' this property.
    ''' </summary>
    Public Property CashBackValue() As Double
        Get
            If m_eTransType = eTransactionType.eRefund Then Return m_dCashBackValue * -1
            Return m_dCashBackValue
        End Get
        Set(value As Double)
            m_dCashBackValue = value
        End Set
    End Property

    Public ReadOnly Property CardType() As String
        Get
            If m_szCardDescription Is Nothing Then Return String.Empty
            Return m_szCardDescription
        End Get
    End Property

    ''' <summary>
    ''' Negated under the same rule as CashBackValue. The value comes only from reply field 40,
    ''' since there is no setter.
    ''' </summary>
    Public ReadOnly Property GratuityValue() As Double
        Get
            If m_eTransType = eTransactionType.eRefund Then Return m_dGratuity * -1
            Return m_dGratuity
        End Get
    End Property

    'Need to determine if transaction is acceptable or not
    'if approved or approved offline or  in effect a success
    Public ReadOnly Property TransactionAccepted() As Boolean
        Get
            Dim tr As Boolean = False
            Select Case m_eTransResult
                Case eTransResult.eApprovedManual : tr = True
                Case eTransResult.eApprovedOffline : tr = True
                Case eTransResult.eApprovedOnline : tr = True
                Case eTransResult.ePreSalesCompleted : tr = True
            End Select
            Return tr
        End Get

    End Property

    ''' <summary>
    ''' Returns the stored amount without the refund negation that TotalValue applies. SendString
    ''' writes this as field 3.
    ''' </summary>
    Public Property TransValue() As Double
        Get
            Return m_dTransValve
        End Get
        Set(value As Double)
            m_dTransValve = value
        End Set
    End Property

    ''' <summary>
    ''' SendString may change this to ePurchasewithCashBack as a side effect when a positive
    ''' cashback is set.
    ''' </summary>
    Public Property TransType() As eTransactionType
        Get
            Return m_eTransType
        End Get
        Set(value As eTransactionType)
            m_eTransType = value
        End Set
    End Property

    Public Property TransRef() As String
        Get
            Return m_szTransRef
        End Get
        Set(value As String)
            m_szTransRef = value
        End Set
    End Property

    Public Property TransSubType() As eSubType
        Get
            Return m_eTransSubType
        End Get
        Set(value As eSubType)
            m_eTransSubType = value
        End Set
    End Property

    ''' <summary>
    ''' eUnknown reads "Cancelled", the same text as eCancelled. Any value without a case reads
    ''' "Unknown".
    ''' </summary>
    ReadOnly Property TransactionError() As String
        Get
            Select Case m_eTransResult
                Case eTransResult.eApprovedManual
                    Return "Approved Manual"
                Case eTransResult.eApprovedOffline
                    Return "Approved OffLine"
                Case eTransResult.eApprovedOnline
                    Return "Approved Online"
                Case eTransResult.eCancelled
                    Return "Cancelled"
                Case eTransResult.eCaptureCardDeclinedOnLine
                    Return "Capture Card Declined OnLine"
                Case eTransResult.eCardNumberNotMatched
                    Return "Card Number Not Matched"
                Case eTransResult.eDeclinedOffLine
                    Return "Declined OffLine"
                Case eTransResult.eDeclinedOnline
                    Return "Declined Online"
                Case eTransResult.ePreSalesCompleted
                    Return "PreSales Completed"
                Case eTransResult.ePreSalesRejected
                    Return "PreSales Rejected"
                Case eTransResult.eTransactionAborted
                    Return "Transaction Aborted"
                Case eTransResult.eExpiryDateNotMatched
                    Return "Expiry Date Not Matched"
                Case eTransResult.eInvalidTransactionState
                    Return "Invalid Transaction State"
                Case eTransResult.eTransactionNotValidForRequestOperation
                    Return "Transaction Not Valid For Request Operation"
                Case eTransResult.eInvalidPGTR
                    Return "Invalid PGTR"
                Case eTransResult.eInvalidMerchant
                    Return "Invalid Merchant"
                Case eTransResult.eInvalidTerminal
                    Return "Invalid Terminal"
                Case eTransResult.eMerchantStatusNotValid
                    Return "Merchant Status Is Not Valid"
                Case eTransResult.eInvalidCardNumber
                    Return "Invalid Card Number"
                Case eTransResult.eExpiredCard
                    Return "Expired Card"
                Case eTransResult.ePreValidCard
                    Return "Pre Valid Card"
                Case eTransResult.eInvalidIssueNumber
                    Return "Invalid Issue Number"
                Case eTransResult.eInvalidCardExpiryDate
                    Return "Invalid Card Expiry Date"
                Case eTransResult.eInvalidStartDate
                    Return "Invalid Card Start Date"
                Case eTransResult.eCardNotAccepted
                    Return "Card Not Accepted"
                Case eTransResult.eTransactionNotAllowed
                    Return "Transaction Not Allowed"
                Case eTransResult.eCashBackNotAllowed
                    Return "Cash Back Not Allowed"
                Case eTransResult.eStatusBusy
                    Return "Status Busy"
                Case eTransResult.eStatusNotBusy
                    Return "Status Not Busy"
                Case eTransResult.eAVSDetailsRequired
                    Return "AVS Details Required"
                Case eTransResult.eUnknown
                    Return "Cancelled"
                Case Else
                    Return "Unknown"
            End Select
        End Get
    End Property

    Public ReadOnly Property SerialNumberOfConnectedPinPad() As String
        Get
            If m_szSerialNumberOfConnectedPinPad Is Nothing Then Return String.Empty
            Return m_szSerialNumberOfConnectedPinPad
        End Get
    End Property

    Public Property CardExpiryDate() As String
        Get
            If m_szCardExpiryDate Is Nothing Then Return String.Empty
            Return m_szCardExpiryDate
        End Get
        Set(value As String)
            m_szCardExpiryDate = value
        End Set
    End Property

    Public ReadOnly Property CardStartDate() As String
        Get
            If m_szCardStartDate Is Nothing Then Return String.Empty
            Return m_szCardStartDate
        End Get
    End Property

    ''' <summary>
    ''' Reads szDate as DDMMYYYY and szTime as HHMMSS, using Mid's 1-based positions. Each half is
    ''' parsed in its own Try, so a bad time still keeps a good date. A string that is too short,
    ''' Nothing or non-numeric leaves the defaults in place.
    ''' </summary>
    Public Shared Function MakeAuthDateTime(szDate As String, szTime As String) As DateTime
        Dim day As Integer = 1
        Dim month As Integer = 1
        Dim year As Integer = 1900
        Dim hour As Integer = 0
        Dim minute As Integer = 0
        Dim second As Integer = 0
        Try
            ' The parse can be partial: if the month fails after the day succeeded, the day keeps
            ' its parsed value and the month stays 1.
            If szDate.Length >= 8 Then
                day = CInt(Mid(szDate, 1, 2))
                month = CInt(Mid(szDate, 3, 2))
                year = CInt(Mid(szDate, 5, 4))
            End If
        Catch ex As Exception
        End Try
        Try
            If szTime.Length >= 6 Then
                hour = CInt(Mid(szTime, 1, 2))
                minute = CInt(Mid(szTime, 3, 2))
                second = CInt(Mid(szTime, 5, 2))
            End If
        Catch ex As Exception
        End Try
        Dim auth As New DateTime(1900, 1, 1)
        ' Only years above 2000 are used, so the default 1900 and 2000 itself both return the
        ' fallback New DateTime(1900, 1, 1). The same fallback is returned when the constructor
        ' rejects a combination such as month 13.
        If year > 2000 Then
            Try
                auth = New DateTime(year, month, day, hour, minute, second)
            Catch ex As Exception
            End Try
        End If
        Return auth
    End Function

    Public ReadOnly Property AuthCode() As String
        Get
            If m_szAuthCode Is Nothing Then Return String.Empty
            Return m_szAuthCode
        End Get
    End Property

    Public ReadOnly Property AuthDate() As String
        Get
            If m_szAuthDate Is Nothing Then Return String.Empty
            Return m_szAuthDate
        End Get
    End Property

    Public ReadOnly Property ConvertedCurrencyName() As String
        Get
            If m_szConvertedCurrencyName Is Nothing Then Return String.Empty
            Return m_szConvertedCurrencyName
        End Get
    End Property

    ''' <summary>
    ''' Combines reply fields 8 and 9.
    ''' </summary>
    ReadOnly Property AuthDateTime() As DateTime
        Get
            Return MakeAuthDateTime(AuthDate, AuthTime)
        End Get
    End Property

    Public ReadOnly Property CardIssueCodeDesc As String
        Get
            Return GetCardType(CardIssueCode)
        End Get
    End Property

    Public ReadOnly Property CardIssueCode() As String
        Get
            If m_szCardIssueCode Is Nothing Then Return String.Empty
            Return m_szCardIssueCode
        End Get
    End Property

    Public ReadOnly Property AuthTime() As String
        Get
            If m_szAuthTime Is Nothing Then Return String.Empty
            Return m_szAuthTime
        End Get
    End Property

    ''' <summary>
    ''' Negates the amount for reply type codes 20 and 13 from field 2, so a decoded 12.5 on a
    ''' refund reads -12.5. Before any reply is decoded, the type result is eSale (0) and the amount
    ''' is returned as set.
    ''' </summary>
    Public ReadOnly Property TotalValue() As Double
        Get
            Dim val As Double = m_dTransValve
            If m_eTransTypeResult = eTransTypeResult.eRefund OrElse m_eTransTypeResult = eTransTypeResult.eRefundWithToken Then val = m_dTransValve * -1
            Return val
        End Get
    End Property

    Public ReadOnly Property EFTSequenceNo() As Long ' EFT Sequence No
        Get
            Return m_lEFTSeqNo
        End Get
    End Property

    Public ReadOnly Property TerminalID() As String
        Get
            If m_szTerminalID Is Nothing Then Return String.Empty
            Return m_szTerminalID
        End Get
    End Property

    ''' <summary>
    ''' Terminal T1 with sequence 7 gives T1_007. PadLeft never truncates, so sequence 1234 gives
    ''' T1_1234.
    ''' </summary>
    Public ReadOnly Property TerminalIDAndSequence() As String
        Get
            Return TerminalID & "_" & EFTSequenceNo.ToString.PadLeft(3, "0"c)
        End Get
    End Property

    Public Property CardNumber() As String  'Card Number
        Get
            If m_szCardNumber Is Nothing Then Return String.Empty
            Return m_szCardNumber
        End Get
        Set(value As String)
            m_szCardNumber = value
        End Set
    End Property

    ''' <summary>
    ''' A value with no decimal point is taken as pence and divided by 100, so 1250 gives 12.5. A
    ''' value with a point, such as 12.50, is used as it stands. Nothing or an empty string gives 0.
    ''' </summary>
    Private Function GetWPValue(szVal As String) As Double
        Dim tmp As Double = 0
        If Not szVal Is Nothing Then
            If szVal.Length > 0 Then
                If szVal.Contains(".") Then
                    tmp = StringToDouble(szVal)
                Else
                    tmp = StringToDouble(szVal) / 100
                End If
            End If
        End If

        Return tmp
    End Function

    'Reply line as written to the log, with the card number shown by its last four digits only
    Private Shared Function MaskReplyLine(szLine As String) As String
        Dim iPos As Integer = szLine.IndexOf("="c)
        ' The line is returned unchanged when it has no '=' or when '=' is its first character.
        If iPos <= 0 Then Return szLine
        Dim iField As Integer
        ' Only field 5 is masked. The key is trimmed before parsing, so " 5 =" also matches.
        If Not Integer.TryParse(szLine.Substring(0, iPos).Trim(), iField) OrElse iField <> 5 Then Return szLine
        Dim szVal As String = szLine.Substring(iPos + 1).Trim()
        ' A value of four characters or fewer is kept whole, and 5=12345678 logs as 5=****5678.
        ' The trimmed value is rebuilt, so spaces around it are dropped from the logged text.
        Dim iKeep As Integer = Math.Min(4, szVal.Length)
        Return szLine.Substring(0, iPos + 1) & New String("*"c, szVal.Length - iKeep) & szVal.Substring(szVal.Length - iKeep)
    End Function

    'Decode and load transaction data into owner object
    Public Function DecodeReply(szAppPath As String, szData As String) As Boolean
        ' szData must not be Nothing, because its Length is read outside any Try. Only this flag
        ' and the result are reset, so reusing the object keeps earlier values of any fields the
        ' new reply omits. The function returns True only when a field 99 line was seen.
        m_bPacketOK = False
        m_eTransResult = eTransResult.eUnknown
        If szData.Length = 0 Then Return False
        Dim lines() As String = szData.Split(CChar(vbLf))
        For Each szLine In lines
            If Not szLine Is Nothing Then
                If szLine.Length > 0 Then
                    ' Each line is logged through MaskReplyLine before parsing, so this entry
                    ' shows the card number masked even when parsing then fails.
                    Log(szAppPath, eLogType.WorldPay, "DecodeTRec: " & MaskReplyLine(szLine))
                    ' A Try around each line means a bad line is logged as a warning and the loop
                    ' carries on with the next one.
                    Try
                        Dim part() As String = szLine.Split(New Char() {"="c}, 2)
                        ' A line is split only at its first '=', so a value may itself contain '='.
                        ' A line with no '=' is skipped without a "Not Handled" entry.
                        If part.Length = 2 Then
                            Dim field As Integer = StringToInt(part(0))
                            Dim fieldval As String = StringtoString(part(1))
                            Select Case field
                                ' These field numbers are accepted and ignored, so they do not
                                ' produce the Not Handled log entry.
                                Case 62
                                Case 63
                                Case 77
                                Case 81
                                Case 95
                                Case 1 : m_ePosEntryMode = CType(StringToLong(fieldval), ePosEntryMode)
                                Case 2 : m_eTransTypeResult = CType(StringToLong(fieldval), eTransTypeResult)   '*
                                Case 3 : m_eTransResult = CType(StringToLong(fieldval), eTransResult)    '*
                                Case 4 : m_szAuthCode = fieldval
                                ' The full card number is kept here. Only the log line is masked.
                                Case 5 : m_szCardNumber = fieldval ' PAN
                                Case 6 : m_szCardDescription = fieldval
                                Case 7 : m_szCardStartDate = fieldval '**
                                Case 8 : m_szAuthDate = fieldval
                                Case 9 : m_szAuthTime = fieldval    '**
                                Case 10 : m_szCardHolderName = fieldval
                                Case 11 : m_szCardHolderNameEx = fieldval
                                Case 12 : m_szMerchantID = fieldval '**
                                Case 13 : m_szTerminalID = fieldval '**
                                Case 14 : m_eCardVerificationMethod = CType(StringToLong(fieldval), eCardVerificationMethod)
                                ' Fills StartDate, the same field a request sends as field 10,
                                ' while field 7 fills CardStartDate.
                                Case 15 : m_szStartDate = fieldval 'PAN Start date
                                Case 21 : m_lEFTSeqNo = StringToLong(fieldval)  '**
                                Case 22 : m_szMerchantAddress = fieldval
                                Case 23 : m_szMerchantName = fieldval
                                Case 26 : m_szReferalTelNo1 = fieldval
                                Case 27 : m_szReferalTelNo2 = fieldval
                                Case 28 : m_szPGTRReferance = fieldval '**
                                Case 29 : m_szAID = fieldval
                                Case 30 : m_iIssueNo = StringToInt(fieldval)
                                Case 31 : m_szTransStatus = fieldval
                                Case 32 : m_szTerminalVerificationResults = fieldval
                                Case 33 : m_szRetentionReminder = fieldval
                                Case 34 : m_szCustomerDeclaration = fieldval
                                Case 35 : m_szAdditionalResponseData = fieldval
                                Case 36 : m_szReceiptNumber = fieldval
                                Case 37 : m_szCardExpiryDate = fieldval
                                ' Fields 38, 39, 40 and 73 are always divided by 100 whatever
                                ' their form. Field 74 goes through GetWPValue, which divides only
                                ' when there is no decimal point.
                                Case 38 : m_dTransValve = StringToDouble(fieldval) / 100   '*
                                Case 39 : m_dCashBackValue = StringToDouble(fieldval) / 100
                                Case 40 : m_dGratuity = StringToDouble(fieldval) / 100
                                Case 41 : m_eCardType = CType(StringToLong(fieldval), eCardType)
                                Case 54 : m_szCurrency = fieldval
                                Case 59 : m_szSHA1 = fieldval
                                Case 60 : m_szCardIssueCode = fieldval
                                Case 61 : m_szMerchantSubscriptionWalletRef = fieldval
                                Case 64 : m_szCheckCardIndicator = fieldval
                                Case 70 : m_szConvertedCurrencyName = fieldval
                                Case 71 : m_dConvertedAmount = StringToDouble(fieldval)
                                Case 72 : m_dCurrencyConversionRate = StringToDouble(fieldval)
                                Case 73 : m_dBalanceAmountForGiftCard = StringToDouble(fieldval) / 100
                                Case 74 : m_dPenniesDonationAmount = GetWPValue(fieldval)
                                Case 75 : m_lTotalNumberOfOfflineStoredTransactions = StringToLong(fieldval)
                                Case 76 : m_szSerialNumberOfConnectedPinPad = fieldval
                                Case 80 : m_szRetrievalReferenceNumber = fieldval
                                Case 97 : m_szBillLodgeRef = fieldval
                                ' Overwrites the reference the request was built with.
                                Case 98 : m_szTransRef = fieldval
                                ' Any value counts. This flag becomes DecodeReply's return value.
                                Case 99 : m_bPacketOK = True
                                Case Else
                                    ' Field numbers without a case are logged and otherwise
                                    ' ignored.
                                    Log(szAppPath, eLogType.WorldPay, "DecodeTRec Field: " & field & " Not Handled")
                            End Select
                        End If
                    Catch ex As Exception
                        Log(szAppPath, eLogType.WorldPay, "DecodeTRec EX: " + ex.Message, SeverityLevel.Warning)
                    End Try
                End If
            End If
        Next
        Return m_bPacketOK
    End Function

    Public Property TransRef2() As String
        Get
            If m_szTransRef2 Is Nothing Then Return String.Empty
            Return m_szTransRef2
        End Get
        Set(sz As String)
            m_szTransRef2 = sz
        End Set
    End Property

    ''' <summary>
    ''' Builds the request as number=value lines, each ending in a line feed, in a fixed order:
    ''' fields 1 to 3 always, then optional fields by sub-type and state, then 99=0. Values are
    ''' written as they stand, so none may contain a line feed. For TransRef A1, TransValue 10 and
    ''' nothing else set, the lines are 1=A1, 2=0, 3=10 and 99=0.
    ''' </summary>
    Public Function SendString() As String
        Dim sz As String = String.Empty
        ' A positive cashback switches TransType to ePurchasewithCashBack before field 2 is
        ' written, and the change stays on the object. A negative cashback is still sent as field
        ' 4 but leaves the type alone.
        If m_dCashBackValue > 0 Then
            TransType = eTransactionType.ePurchasewithCashBack
        End If

        sz = sz & "1=" & TransRef & vbLf                      'Transaction Reference  		'		C(18)	N*,S*
        sz = sz & "2=" & CType(TransType, Integer) & vbLf      'Transaction Code			'		2	N*,S*
        sz = sz & "3=" & TransValue & vbLf                 'Transaction Amount 		'		9	N,S* 
        If m_dCashBackValue <> 0 Then
            sz = sz & "4=" & m_dCashBackValue & vbLf  'Cashback value (zero in case normal sales and sales completions)
        End If

        Select Case TransSubType
            Case eSubType.eCardNotPresentTransaction
                If CardNumber.Length > 0 Then sz = sz & "5=" & CardNumber & vbLf       'Card Number   	  'PAN 	O	20	N*,S*	
                If CardExpiryDate.Length > 0 Then sz = sz & "6=" & CardExpiryDate & vbLf 'Card Expiry Date   CardExpiryDate	O	C(4)	N*,S*	Format: YYMM (yy - year, mm - month)
                If CVV.Length > 0 Then sz = sz & "7=" & CVV & vbLf 'Card Security Code   CVV	O	C(4)	  	
                If Address.Length > 0 Then sz = sz & "8=" & Address & vbLf 'Card Holder Address
                If PostCode.Length > 0 Then sz = sz & "9=" & PostCode & vbLf  'PostCode
                If StartDate.Length > 0 Then sz = sz & "10=" & StartDate & vbLf 'PAN Start date
                If IssueNo > 0 Then sz = sz & "11=" & IssueNo & vbLf 'PAN Issue number
                ' 12=1 is sent for every card-not-present request, even when no card details were
                ' set.
                sz = sz & "12=1" & vbLf
            Case eSubType.eTransactionTypeSaleCompletion
                If CardNumber.Length > 0 Then sz = sz & "5=" & CardNumber & vbLf
                If CardExpiryDate.Length > 0 Then sz = sz & "6=" & CardExpiryDate & vbLf
                If TransRef2.Length > 0 Then sz = sz & "13=" & TransRef2 & vbLf
        End Select

        If RetrievalReferenceNumber.Length > 0 Then sz = sz & "16=" & RetrievalReferenceNumber & vbLf   'Retrieval Reference Number     	  'RRN 	C	12	N*,S*	
        ' Field 17 is added only for void requests.
        If m_eTransType = eTransactionType.eVoidTransaction Then     'Original transaction type
            sz = sz & "17=" & CInt(m_eOriginalTransType) & vbLf
        End If

        If TransSubType = eSubType.eTransactionSaleRefundWithMerchantSubscriptionWallet Then            'Merchant subscription wallet reference
            sz = sz & "19=" & m_szMerchantSubscriptionWalletRef & vbLf
        End If

        ' The cash sub-type adds this field and also, further down, 28=1.
        If eSubType.eMandatoryForCashTransaction = TransSubType Then
            sz = sz & "20=" & m_dCashTenderAmount & vbLf             'Cash tender amount
        End If

        'Check Card:
        'Used to obtain the Pinpad status only.
        If TransType = eTransactionType.eCheckCard Then      '"30"
            sz = sz & "25=1" & vbLf
        End If
        'Cash Register Flag:
        'Values ('1'=ON, '0'=OFF)
        If eSubType.eMandatoryForCashTransaction = TransSubType Then
            sz = sz & "28=1" & vbLf             'Cash Register totals
        End If

        ' Read through ReceiptData, so a Nothing value counts as empty and the field is left out.
        If ReceiptData.Length > 0 Then
            sz = sz & "29=" & ReceiptData & vbLf             'Receipt data
        End If

        If BillLodgeRef.Length > 0 Then
            sz = sz & "97=" & BillLodgeRef & vbLf             'Bill lodge reference
        End If

        ' The data-end line, written after all optional fields.
        sz = sz & "99=0" & vbLf                 '0=Dataend

        Return sz
    End Function

End Class
