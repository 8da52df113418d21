' Holds one card-payment request and its decoded reply for Verifone and WorldPay terminals.
' Callers fill the public request fields (amount, account, modifier, reference, bill text,
' employee), then read one of the send-string properties or functions to get the text to transmit.
' The Verifone and iLink builders also set the private transaction type from the sign of the
' amount, and the signed value getters depend on that. A reply goes back through DecodeReply
' (comma-separated fields) or DecodeWorldPayReply (handed to cWorldPayTRecord), which fill the
' result flag, status, error text and returned amounts. Integration then decides which returned
' amounts TotalValueReturned adds up, and Reset clears the reply-side state between transactions.
Imports EposDatabase.cUtilities
Public Class cOciusBRecord

    ''' <summary>
    ''' Backing store for AccountNo, which every Verifone and iLink command writes as its second
    ''' comma-separated field, straight after "B".
    ''' </summary>
    Private m_szAccountNumber As String

    ''' <summary>
    ''' Starts as ePurchase and is assigned only by the four Verifone/iLink builders, from the sign
    ''' of m_dTransactionValue. The signed getters and TotalValueReturned read it, so they report
    ''' refund signs only after one of those builders has run.
    ''' </summary>
    Private m_eTransactionType As eTransactionType

    ''' <summary>
    ''' Each builder turns these into the two-digit codes "01", "02" and "04"; any other value gives
    ''' an empty field.
    ''' </summary>
    Public Enum eTransactionType
        ePurchase = 0
        eRefund = 1
        eCashAdvance = 2
    End Enum

    ''' <summary>
    ''' The builders map each member to a four-hex-digit single-bit string. For members 1 to 9 that
    ''' bit is 2 to the power of the value (eForceOnline = 2 gives "0004"), but members 10 to 12 map
    ''' to "0800", "1000" and "0400". The text is therefore not computed from the number, and a new
    ''' member needs a case in all four Select blocks.
    ''' </summary>
    Public Enum eModifier
        eNoSpecialHandling = 0
        eOfflineCapture = 1
        eForceOnline = 2
        eCardholderNotPresent = 3
        eAuthoriseOnlyPreAuth = 4
        eContinuousAuthority = 5
        eRecoveredTransaction = 6
        eAllowZeroValuePreAuth = 7
        eUnattendedDevice = 8
        eElectronicCommerce = 9
        eAllowElectronCNPTeleBettingSpreadBetting = 10
        eCNPTelephoneOrder = 11
        eCPCMinusIandLRecords = 12
    End Enum
    ''' <summary>
    ''' Read by every Verifone and iLink builder to fill the modifier field; a value outside the
    ''' enum leaves that field empty.
    ''' </summary>
    Public m_eModifierHexbitmap As eModifier
    Public m_Track1 As String ' Track 1 data without SS and ES characters or parity byte
    Public m_PAN_Track2 As String ' Track 2 data without SS and ES characters or parity byte
    Public m_CardholderVerificationValue As String ' Cardholder Verification Value (CVV) – Decimal value
    ' if different decimal value only need to send the digit differences or if the same value need to send the delta character
    Public m_ExpiryMMYY As String ' Expiry Date in MMYY format
    Public m_IssueNumber As Integer ' multimedia issue number
    ' - Space padded hex character byte (0x20) if same transaction value for installment transaction use special case transaction modifier. Only digit differences are sent across when value changes
    ' if different decimal value only need to send the digit differences or if the same value need to send the delta character
    Public m_StartMMYY As String ' start date
    ''' <summary>
    ''' Its sign chooses purchase or refund in every send string, and only its absolute value is
    ''' sent. For example, -4.5 sends 4.50 as a refund.
    ''' </summary>
    Public m_dTransactionValue As Double ' transaction value in local currency
    ''' <summary>
    ''' Also overwritten with the returned cashback by both reply decoders, so after a reply it no
    ''' longer holds the requested figure.
    ''' </summary>
    Public m_dCashBackValue As Double ' format as the transaction value
    Public m_dCharityDonation As Double ' format as the transaction value
    ''' <summary>
    ''' Filled only by DecodeWorldPayReply and cleared by Reset. A Nothing backing field reads as an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property CardToken() As String
        Get
            If (m_szCardToken Is Nothing) Then Return String.Empty
            Return m_szCardToken
        End Get
    End Property
    Public ReadOnly Property CarNoHash() As String
        Get
            If (m_szCarNoHash Is Nothing) Then Return String.Empty
            Return m_szCarNoHash
        End Get
    End Property


    Private m_szCardToken As String
    Private m_szCarNoHash As String

    ''' <summary>
    ''' Set from the WorldPay reply record. Reset does not clear it, so it keeps the last card name
    ''' until the next WorldPay reply.
    ''' </summary>
    Public ReadOnly Property CardType() As String
        Get
            If (m_szCardType Is Nothing) Then Return String.Empty
            Return m_szCardType
        End Get
    End Property

    Public m_BankAccountNumber As String
    Public m_SortCode As String
    Public m_ChequeNumber As String
    Public m_ChequeType As String
    Public m_CardholderName As String
    Public m_CardholderBillingAddress As String

    Private m_szSequenceNumber As String
    ''' <summary>
    ''' Sent as the "1=" pair at the start of both WorldPay strings; Nothing reads as empty, which
    ''' gives "1=" with no value.
    ''' </summary>
    Public Property SequenceNumber() As String
        Get
            If (m_szSequenceNumber Is Nothing) Then Return String.Empty
            Return m_szSequenceNumber
        End Get
        Set(ByVal value As String)
            m_szSequenceNumber = value
        End Set
    End Property

    Public m_AuthorisationSource As String ' S&D
    Public m_AuthorisationCode As String ' 6 digit authorisation code for transaction
    Public m_TransactionDateAndTime As String ' time transaction processed – pic mode only
    Public m_szMerchantReferenceNumberInvoice As String ' enter invoice if required
    ''' <summary>
    ''' Picks which returned amounts TotalValueReturned adds together; the default eUnknown takes
    ''' the Case Else path, which uses the sale value only.
    ''' </summary>
    Private m_eIntegration As enumIntegration = enumIntegration.eUnknown
    Public Property Integration() As enumIntegration
        Get
            Return m_eIntegration
        End Get
        Set(ByVal value As enumIntegration)
            m_eIntegration = value
        End Set
    End Property
    Public Property AccountID() As String
        Get
            If (m_szAccountID Is Nothing) Then Return String.Empty
            Return m_szAccountID
        End Get
        Set(ByVal value As String)
            m_szAccountID = value
        End Set
    End Property

    Public Property MerchantReferenceNumberInvoice() As String
        Get
            If (m_szMerchantReferenceNumberInvoice Is Nothing) Then Return String.Empty
            Return m_szMerchantReferenceNumberInvoice
        End Get
        Set(ByVal value As String)
            m_szMerchantReferenceNumberInvoice = value
        End Set
    End Property
    Public m_szAccountID As String ' enter accountID if required
    Public m_dGratuity As Double ' enter gratuity value if required, will be added to total value returned by card (if present)

    Private m_szCardType As String ' Host determined card name on return
    Private m_szBillText As String
    ''' <summary>
    ''' Written into the bill field only when greater than zero; zero or a negative value leaves
    ''' that field empty, and the field count stays the same.
    ''' </summary>
    Public m_lBillID As Long = 0
    Public Property AccountNo() As String
        Get
            If (m_szAccountNumber Is Nothing) Then Return String.Empty
            Return m_szAccountNumber
        End Get
        Set(ByVal value As String)
            m_szAccountNumber = value
        End Set
    End Property

    ''' <summary>
    ''' When True, SendStringiLink uses its short layout instead of the full positional one.
    ''' </summary>
    Public Property PayManager() As Boolean
        Get
            Return m_bPayManager
        End Get
        Set(ByVal value As Boolean)
            m_bPayManager = value
        End Set
    End Property

    Public Property CurrentEmployee() As String
        Get
            If (m_szCurrentEmployee Is Nothing) Then Return String.Empty
            Return m_szCurrentEmployee
        End Get
        Set(ByVal value As String)
            m_szCurrentEmployee = value
        End Set
    End Property

    ''' <summary>
    ''' Read by every Verifone and iLink command as a single field.
    ''' </summary>
    Public Property BillText() As String
        Get
            If (m_szBillText Is Nothing) Then Return String.Empty
            Return m_szBillText
        End Get
        Set(ByVal value As String)
            m_szBillText = value
            ' Commas become spaces because the commands separate fields with commas, so a comma
            ' here would shift every later field. The assigned value must not be Nothing, since
            ' Replace is called on it.
            m_szBillText = m_szBillText.Replace(",", " ")
        End Set
    End Property

    ''' <summary>
    ''' Verifone integrations add the sale, cashback and gratuity, while WorldPay and unknown use
    ''' the sale alone. For a refund, only a positive total is negated. Example: a Verifone refund
    ''' with sale 20, cashback 5 and gratuity 2 gives 27, returned as -27; under WorldPay the same
    ''' reply gives -20. A total already zero or below is returned unchanged.
    ''' </summary>
    Public ReadOnly Property TotalValueReturned() As Double ' INCLUDING gratuity
        Get
            Dim dValue As Double = 0
            Select Case Integration
                Case enumIntegration.eWorldPay
                    dValue = m_dSaleValue
                Case enumIntegration.eVerifone
                    dValue = m_dSaleValue + m_dCashBackValue + m_dGratuity
                Case enumIntegration.eVerifonePayManager
                    dValue = m_dSaleValue + m_dCashBackValue + m_dGratuity
                Case Else
                    dValue = m_dSaleValue
            End Select
            If m_eTransactionType = eTransactionType.eRefund Then
                If dValue > 0 Then
                    Return dValue * -1
                Else
                    Return dValue
                End If
            Else
                Return dValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Negates the stored amount when a builder has marked the transaction as a refund;
    ''' CashBackValue, CharityDonation and GratuityValue below follow the same rule for their own
    ''' fields.
    ''' </summary>
    Public ReadOnly Property TransactionValue() As Double
        Get
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dTransactionValue * -1
            Else
                Return m_dTransactionValue
            End If
        End Get
    End Property

    Public ReadOnly Property CashBackValue() As Double
        Get
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dCashBackValue * -1
            Else
                Return m_dCashBackValue
            End If
        End Get
    End Property

    Public ReadOnly Property CharityDonation() As Double
        Get
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dCharityDonation * -1
            Else
                Return m_dCharityDonation
            End If
        End Get
    End Property

    Public ReadOnly Property GratuityValue() As Double
        Get
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dGratuity * -1
            Else
                Return m_dGratuity
            End If
        End Get
    End Property


    ''' <summary>
    ''' Clears the result flag, error text, returned amounts, token and hash before the next
    ''' exchange. It leaves the request fields, status code, IsTerminate, CardType and transaction
    ''' type as they are.
    ''' </summary>
    Public Sub Reset()
        m_bTransactionOK = False
        m_szTransactionError = String.Empty

        m_dGratuity = 0
        m_dCashBackValue = 0
        m_dCharityDonation = 0
        m_dSaleValue = 0
        m_dCharityDonation = 0

        m_szCardToken = String.Empty

        m_szCarNoHash = String.Empty
    End Sub


    ' do not assume that decline of card means termination
    Public ReadOnly Property IsTerminate() As Boolean
        Get
            ' Set by DecodeReply from field 1, where only the exact text "1" gives True.
            ' DecodeWorldPayReply leaves it unchanged.
            Return m_bIsTerminate
        End Get
    End Property

    Public ReadOnly Property TransactionResult() As Integer
        Get
            ' Holds field 0 of the last DecodeReply, or -1 when that field is not numeric. Only 0
            ' sets TransactionOK.
            Return m_iTransStatus
        End Get
    End Property

    Public ReadOnly Property TransactionOK() As Boolean
        Get
            ' DecodeReply resets it to False first and sets it only for status 0;
            ' DecodeWorldPayReply copies the record's acceptance flag.
            Return m_bTransactionOK
        End Get
    End Property

    Public Property TransactionError() As String
        Get
            Return m_szTransactionError
        End Get
        Set(ByVal value As String)
            m_szTransactionError = value
        End Set
    End Property


    Public ReadOnly Property NeedLogon() As Boolean
        Get
            Return m_bNeedLogon
        End Get
    End Property

    ''' <summary>
    ''' Builds the same key=value lines as WorldPaySendString, but with the fixed "2=41" pair and
    ''' the amount converted with CStr instead of FormatDouble.
    ''' </summary>
    Public ReadOnly Property WorldPayCancelString() As String
        Get
            Dim szCommand As String = String.Empty
            Dim szSendString As String = String.Empty

            ' Every pair except the final "99=0" ends with lfUnicode, so the result has no
            ' trailing terminator.
            szSendString &= "1=" & SequenceNumber & lfUnicode

            Dim dValue As Double = m_dTransactionValue
            ' Sends the amount's magnitude whatever its sign; unlike the Verifone builders, this
            ' does not change the transaction type.
            If Not (dValue >= 0) Then
                dValue *= -1
            End If

            Return szSendString & "2=41" & lfUnicode & "3=" & CStr(dValue) & lfUnicode & "97=" & MerchantReferenceNumberInvoice & lfUnicode & "99=0"
        End Get
    End Property

    ''' <summary>
    ''' Builds newline-separated key=value pairs: sequence, type, amount, reference and a closing
    ''' "99=0".
    ''' </summary>
    Public ReadOnly Property WorldPaySendString() As String
        Get
            Dim szCommand As String = String.Empty
            Dim szSendString As String = String.Empty

            szSendString &= "1=" & SequenceNumber & lfUnicode

            Dim dValue As Double = m_dTransactionValue
            Dim szTransType As String = String.Empty
            ' Zero counts as non-negative, so a 0.00 amount goes out with "2=0". Example: -4.5
            ' gives "2=20" and "3=" followed by FormatDouble(4.5).
            If dValue >= 0 Then
                szTransType = "0"
            Else
                dValue *= -1
                szTransType = "20"
            End If

            Return szSendString & "2=" & szTransType & lfUnicode & "3=" & FormatDouble(dValue) & lfUnicode & "97=" & MerchantReferenceNumberInvoice & lfUnicode & "99=0"
        End Get
    End Property

    ''' <summary>
    ''' Produces the full positional Verifone command. Counting from zero, field 0 is "B", 1 the
    ''' account, 2 the type, 3 the modifier, 4 the bill ID, 5 to 9 empty, 10 the amount, 11 "0.00",
    ''' 12 to 21 empty, 22 the reference, 23 empty, 24 the bill text and 25 the employee.
    ''' </summary>
    Public ReadOnly Property VerifoneSendString() As String
        Get
            Dim szCode As String
            Dim dValue As Double = m_dTransactionValue
            ' Reading this property changes state: it records purchase or refund from the amount's
            ' sign, and the signed getters then use that type.
            If dValue >= 0 Then
                m_eTransactionType = eTransactionType.ePurchase
            Else
                dValue *= -1
                m_eTransactionType = eTransactionType.eRefund
            End If

            Dim szCommand As String = "B,"
            szCommand &= AccountNo & ","

            Select Case m_eTransactionType
                Case eTransactionType.ePurchase : szCode = "01"
                Case eTransactionType.eRefund : szCode = "02"
                Case eTransactionType.eCashAdvance : szCode = "04"
                Case Else : szCode = String.Empty
            End Select
            szCommand &= szCode & ","

            Select Case m_eModifierHexbitmap
                Case eModifier.eNoSpecialHandling : szCode = "0000"
                Case eModifier.eOfflineCapture : szCode = "0002"
                Case eModifier.eForceOnline : szCode = "0004"
                Case eModifier.eCardholderNotPresent : szCode = "0008"
                Case eModifier.eAuthoriseOnlyPreAuth : szCode = "0010"
                Case eModifier.eContinuousAuthority : szCode = "0020"
                Case eModifier.eRecoveredTransaction : szCode = "0040"
                Case eModifier.eAllowZeroValuePreAuth : szCode = "0080"
                Case eModifier.eUnattendedDevice : szCode = "0100"
                Case eModifier.eElectronicCommerce : szCode = "0200"
                Case eModifier.eCPCMinusIandLRecords : szCode = "0400"
                Case eModifier.eAllowElectronCNPTeleBettingSpreadBetting : szCode = "0800"
                Case eModifier.eCNPTelephoneOrder : szCode = "1000"
                Case Else : szCode = String.Empty
            End Select
            szCommand &= szCode & ","

            ' The bill field is always present, even when it is empty, so later fields keep their
            ' positions.
            If m_lBillID > 0 Then
                szCommand &= m_lBillID.ToString() & ","
            Else
                szCommand &= ","
            End If
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            ' The "#0.00" format always gives at least one integer digit and two decimals. For
            ' example, 7.5 gives "7.50" and 0.126 gives "0.13".
            szCommand &= Format(dValue, "#0.00") & ","
            ' Field 11 is always the fixed text "0.00", whatever cashback is set.
            szCommand &= Format(0, "#0.00") & ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= MerchantReferenceNumberInvoice & ","
            szCommand &= ","
            szCommand &= BillText & ","
            ' The employee is the last field, with no trailing comma or terminator.
            szCommand &= CurrentEmployee
            Return szCommand
        End Get
    End Property

    ''' <summary>
    ''' Uses the same layout as VerifoneSendString through the employee field, then adds "0" and two
    ''' empty fields, and ends with lfUnicode. It sets the transaction type from the amount's sign
    ''' in the same way.
    ''' </summary>
    Public ReadOnly Property VerifonePayMgrSendString() As String
        Get
            Dim szCode As String
            Dim dValue As Double = m_dTransactionValue
            If dValue >= 0 Then
                m_eTransactionType = eTransactionType.ePurchase
            Else
                dValue *= -1
                m_eTransactionType = eTransactionType.eRefund
            End If

            Dim szCommand As String = "B,"
            szCommand &= AccountNo & ","

            Select Case m_eTransactionType
                Case eTransactionType.ePurchase : szCode = "01"
                Case eTransactionType.eRefund : szCode = "02"
                Case eTransactionType.eCashAdvance : szCode = "04"
                Case Else : szCode = String.Empty
            End Select
            szCommand &= szCode & ","

            Select Case m_eModifierHexbitmap
                Case eModifier.eNoSpecialHandling : szCode = "0000"
                Case eModifier.eOfflineCapture : szCode = "0002"
                Case eModifier.eForceOnline : szCode = "0004"
                Case eModifier.eCardholderNotPresent : szCode = "0008"
                Case eModifier.eAuthoriseOnlyPreAuth : szCode = "0010"
                Case eModifier.eContinuousAuthority : szCode = "0020"
                Case eModifier.eRecoveredTransaction : szCode = "0040"
                Case eModifier.eAllowZeroValuePreAuth : szCode = "0080"
                Case eModifier.eUnattendedDevice : szCode = "0100"
                Case eModifier.eElectronicCommerce : szCode = "0200"
                Case eModifier.eCPCMinusIandLRecords : szCode = "0400"
                Case eModifier.eAllowElectronCNPTeleBettingSpreadBetting : szCode = "0800"
                Case eModifier.eCNPTelephoneOrder : szCode = "1000"
                Case Else : szCode = String.Empty
            End Select
            szCommand &= szCode & ","

            If m_lBillID > 0 Then
                szCommand &= m_lBillID.ToString() & ","
            Else
                szCommand &= ","
            End If
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= Format(dValue, "#0.00") & ","
            szCommand &= Format(0, "#0.00") & ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= MerchantReferenceNumberInvoice & ","
            szCommand &= ","
            szCommand &= BillText & ","
            szCommand &= CurrentEmployee & ","
            szCommand &= "0,"
            szCommand &= ","
            Return szCommand & lfUnicode
        End Get
    End Property

    ''' <summary>
    ''' A variant of the PayManager command: the bill ID field is always empty, and the field after
    ''' the bill text is empty instead of holding the employee. It ends with "0" and "N" and has no
    ''' lfUnicode terminator. It sets the transaction type from the sign like the other builders.
    ''' </summary>
    Public Function SendStringiLinkVerifonePayMgr() As String
        Dim dValue As Double = m_dTransactionValue
        If dValue >= 0 Then
            m_eTransactionType = eTransactionType.ePurchase
        Else
            dValue *= -1
            m_eTransactionType = eTransactionType.eRefund
        End If

        Dim szTransType As String = String.Empty
        Select Case m_eTransactionType
            Case eTransactionType.ePurchase : szTransType = "01"
            Case eTransactionType.eRefund : szTransType = "02"
            Case eTransactionType.eCashAdvance : szTransType = "04"
            Case Else : szTransType = String.Empty
        End Select

        Dim szModifier As String = String.Empty
        Select Case m_eModifierHexbitmap
            Case eModifier.eNoSpecialHandling : szModifier = "0000"
            Case eModifier.eOfflineCapture : szModifier = "0002"
            Case eModifier.eForceOnline : szModifier = "0004"
            Case eModifier.eCardholderNotPresent : szModifier = "0008"
            Case eModifier.eAuthoriseOnlyPreAuth : szModifier = "0010"
            Case eModifier.eContinuousAuthority : szModifier = "0020"
            Case eModifier.eRecoveredTransaction : szModifier = "0040"
            Case eModifier.eAllowZeroValuePreAuth : szModifier = "0080"
            Case eModifier.eUnattendedDevice : szModifier = "0100"
            Case eModifier.eElectronicCommerce : szModifier = "0200"
            Case eModifier.eCPCMinusIandLRecords : szModifier = "0400"
            Case eModifier.eAllowElectronCNPTeleBettingSpreadBetting : szModifier = "0800"
            Case eModifier.eCNPTelephoneOrder : szModifier = "1000"
            Case Else : szModifier = String.Empty
        End Select

        Return "B," & AccountNo & "," & szTransType & "," & szModifier & "," &
            "," & "," & "," & "," & "," & "," &
            Format(dValue, "#0.00") & "," &
            Format(0, "#0.00") & "," &
            "," & "," & "," & "," & "," & "," & "," & "," & "," & "," &
            MerchantReferenceNumberInvoice & "," &
            "," &
            BillText & "," &
            "," &
            "0," &
            "N"
    End Function

    ''' <summary>
    ''' Builds one of two layouts depending on PayManager, after setting the transaction type from
    ''' the amount's sign. The modifier is computed in both cases but only written in the full
    ''' layout.
    ''' </summary>
    Public Function SendStringiLink() As String
        Dim dValue As Double = m_dTransactionValue
        If dValue >= 0 Then
            m_eTransactionType = eTransactionType.ePurchase
        Else
            dValue *= -1
            m_eTransactionType = eTransactionType.eRefund
        End If

        Dim szTransType As String = String.Empty
        Select Case m_eTransactionType
            Case eTransactionType.ePurchase : szTransType = "01"
            Case eTransactionType.eRefund : szTransType = "02"
            Case eTransactionType.eCashAdvance : szTransType = "04"
            Case Else : szTransType = String.Empty
        End Select

        Dim szCommand As String = String.Empty
        Dim szModifier As String = String.Empty
        Select Case m_eModifierHexbitmap
            Case eModifier.eNoSpecialHandling : szModifier = "0000"
            Case eModifier.eOfflineCapture : szModifier = "0002"
            Case eModifier.eForceOnline : szModifier = "0004"
            Case eModifier.eCardholderNotPresent : szModifier = "0008"
            Case eModifier.eAuthoriseOnlyPreAuth : szModifier = "0010"
            Case eModifier.eContinuousAuthority : szModifier = "0020"
            Case eModifier.eRecoveredTransaction : szModifier = "0040"
            Case eModifier.eAllowZeroValuePreAuth : szModifier = "0080"
            Case eModifier.eUnattendedDevice : szModifier = "0100"
            Case eModifier.eElectronicCommerce : szModifier = "0200"
            Case eModifier.eCPCMinusIandLRecords : szModifier = "0400"
            Case eModifier.eAllowElectronCNPTeleBettingSpreadBetting : szModifier = "0800"
            Case eModifier.eCNPTelephoneOrder : szModifier = "1000"
            Case Else : szModifier = String.Empty
        End Select

        ' Short layout: B, account, type, amount, "0.00", the amount again, reference, bill text,
        ' employee, an empty field and "1".
        If PayManager Then
            szCommand = "B,"
            szCommand &= AccountNo & ","
            szCommand &= szTransType & ","
            szCommand &= Format(dValue, "#0.00") & ","
            szCommand &= Format(0, "#0.00") & ","
            szCommand &= Format(dValue, "#0.00") & ","
            szCommand &= MerchantReferenceNumberInvoice & ","
            szCommand &= BillText & ","
            szCommand &= CurrentEmployee & ","
            szCommand &= ","
            szCommand &= "1"
        Else
            ' Full layout: it uses the same first fields as VerifoneSendString, but has no fixed
            ' "0.00" after the amount and no employee. It ends with the bill text followed by a
            ' trailing comma.
            szCommand = "B,"
            szCommand &= AccountNo & ","
            szCommand &= szTransType & ","
            szCommand &= szModifier & ","
            If m_lBillID > 0 Then
                szCommand &= m_lBillID.ToString() & ","
            Else
                szCommand &= ","
            End If
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= Format(dValue, "#0.00") & ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= ","
            szCommand &= MerchantReferenceNumberInvoice & ","
            szCommand &= BillText & ","
        End If
        Return szCommand
    End Function

    ''' <summary>
    ''' Lets cWorldPayTRecord parse the reply and copies its amounts, card type, token, acceptance
    ''' and error into this record. Status, IsTerminate and NeedLogon are left as they were.
    ''' </summary>
    Public Sub DecodeWorldPayReply(ByVal szAppPath As String, ByVal szData As String)
        Dim TRecord As New cWorldPayTRecord
        TRecord.DecodeReply(szAppPath, szData)
        m_dSaleValue = TRecord.TotalValue
        m_dCashBackValue = TRecord.CashBackValue
        m_dCharityDonation = TRecord.CharityDonationValue
        m_dGratuity = TRecord.GratuityValue
        m_szCardType = TRecord.CardType
        m_szCardToken = TRecord.Token
        m_bTransactionOK = TRecord.TransactionAccepted
        m_szTransactionError = TRecord.TransactionError
    End Sub

    ''' <summary>
    ''' Parses a comma-separated reply by position and ignores any field other than 0 to 4 and 17.
    ''' Example: "0,0,12.50,0.00,1.50" gives status 0, TransactionOK True, IsTerminate False, sale
    ''' 12.5, cashback 0 and gratuity 1.5.
    ''' </summary>
    Public Sub DecodeReply(ByVal szData As String)

        Dim szSplit() As String
        Dim iLoop As Integer
        Dim szValue As String

        m_bTransactionOK = False
        m_bNeedLogon = False

        ' Treating Nothing as empty lets the code below run and yields a single empty field, which
        ' gives status -1.
        If szData Is Nothing Then
            szData = String.Empty
        End If

        If szData.Length = 0 Then m_bTransactionOK = False

        ' clean out control characters
        Do While True
            ' Removes every ACK character, wherever it appears, one at a time until none remain,
            ' so that none ends up inside a split field.
            Dim iIndex As Integer = szData.IndexOf(ACK)
            If iIndex > -1 Then
                szData = szData.Remove(iIndex, 1)
            Else
                Exit Do
            End If
        Loop

        ' A reply with fewer fields leaves the later fields untouched. For example, without field
        ' 17 the previous error text stays.
        szSplit = szData.Split(","c)


        For iLoop = 0 To szSplit.Length - 1
            szValue = szSplit(iLoop)
            Select Case iLoop
                Case 0
                    Try
                        ' Val reads the number, so "-1" gives -1. An empty or non-numeric field
                        ' gives -1.
                        If IsNumeric(szValue) Then
                            m_iTransStatus = CInt(Val(szValue))
                        Else
                            m_iTransStatus = -1
                        End If
                    Catch ex As Exception
                        m_iTransStatus = -1
                    End Try
                    ' Status 0 is the only value that marks success; negative or other non-zero
                    ' codes leave TransactionOK False.
                    If (m_iTransStatus = 0) Then m_bTransactionOK = True
                Case 1
                    If (szValue = "1") Then
                        m_bIsTerminate = True
                    Else
                        m_bIsTerminate = False
                    End If
                Case 2
                    Try
                        ' Val reads leading numeric text and stops at the first character it
                        ' cannot use, so "12.50abc" gives 12.5 and an empty field gives 0.
                        m_dSaleValue = Val(szValue)
                    Catch ex As Exception
                        m_dSaleValue = 0
                    End Try

                Case 3
                    m_dCashBackValue = StringToDouble(szValue)
                Case 4
                    m_dGratuity = StringToDouble(szValue)
                ' Field 17 is copied as raw text into the error, including any spaces.
                Case 17 : m_szTransactionError = szValue
            End Select
        Next iLoop

    End Sub
    ''' <summary>
    ''' Backing store for CurrentEmployee; it starts empty rather than Nothing.
    ''' </summary>
    Public m_szCurrentEmployee As String = String.Empty
    Public m_bPayManager As Boolean

#Region "FOR_THE_PARSER"
    ''' <summary>
    ''' Set by the caller through Integration; it selects the summing rule in TotalValueReturned.
    ''' </summary>
    Public Enum enumIntegration
        eUnknown = 0
        eVerifone = 1
        eWorldPay = 2
        eVerifonePayManager = 3
    End Enum


    Private m_bTransactionOK As Boolean = False
    Private m_szTransactionError As String = String.Empty
    Private m_bNeedLogon As Boolean
    ''' <summary>
    ''' The returned sale amount, set only by the two reply decoders and cleared by Reset;
    ''' TotalValueReturned starts from it.
    ''' </summary>
    Private m_dSaleValue As Double
    ''' <summary>
    ''' Keeps the last DecodeReply status, or -1 when field 0 could not be read as a number; Reset
    ''' does not clear it.
    ''' </summary>
    Private m_iTransStatus As Integer
    Private m_bIsTerminate As Boolean
#End Region ' FOR_THE_PARSER
End Class
