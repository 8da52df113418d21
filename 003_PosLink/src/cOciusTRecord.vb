''' <summary>
''' Represents one card transaction as a comma-separated "T" record sent to a payment device, plus
''' the device's reply. Callers fill the public value, modifier and account fields, or call
''' SetTransType, and then call one of the SendString overloads to build the outgoing line. Unless
''' SetTransType pinned it, SendString sets m_eTransactionType from the sign of m_dTransactionValue.
''' That type drives the type code that is sent and the refund sign shown by the value properties.
''' DecodeReply then reads the reply by field position into private result, card and amount fields,
''' which the read-only properties expose. Reset clears the reply amounts and flags so one instance
''' can be reused.
''' </summary>
Public Class cOciusTRecord
    ''' <summary>
    ''' Only the device overload of SendString uses this, as the second field; a Nothing value
    ''' concatenates as an empty field, and the parameterless overload always leaves that field
    ''' blank.
    ''' </summary>
    Public m_AccountNumber As String
    Public m_szCoFSequence As String = String.Empty
    Public m_szCoFAgreementType As String = String.Empty
    Public m_szCoFSRD As String = String.Empty
    Public m_szDOB As String = String.Empty
    Public m_szSurname As String = String.Empty
    Public m_szAccountNumber As String = String.Empty
    Public m_szPartialPost As String = String.Empty

    ''' <summary>
    ''' Drives TransactionTypeString, IsRefund and the sign that the value properties apply. Both
    ''' SendString overloads overwrite it from the sign of the amount unless m_bTransTypeSetManually
    ''' is True.
    ''' </summary>
    Private m_eTransactionType As eTransactionType
    ''' <summary>
    ''' While this is True, both SendString overloads keep m_eTransactionType as set and send the
    ''' amount unchanged, even if it is negative.
    ''' </summary>
    Private m_bTransTypeSetManually As Boolean
    ''' <summary>
    ''' Holds one eModifier member, and each member maps to one four-character code in the Select
    ''' blocks. The member numbers run consecutively, so OR-ing two of them gives another member
    ''' rather than a combined code: eOfflineCapture (1) Or eForceOnline (2) is 3, which is sent as
    ''' "0008".
    ''' </summary>
    Public m_eModifierHexbitmap As eModifier
    ''' <summary>
    ''' Sent as its enum number through CStr, so eNotSet goes out as "0" and eRegister as "2".
    ''' </summary>
    Public m_eRegAccountOnFile As eRegAccountOnFile

    ''' <summary>
    ''' Sent as "1" or "0" by the parameterless SendString, and by the device overload only when the
    ''' integration version is 6 or more.
    ''' </summary>
    Private m_bSuppressCharitableDonation As Boolean
    Private m_bSuppressGratuityPrompt As Boolean '4.5.9
    Private m_szTokenID As String = String.Empty
    Private m_szCardNumberHash As String = String.Empty

    'Custom fields
    Public m_Track1 As String
    Public m_PAN_Track2 As String
    Public m_CardholderVerificationValue As String
    Public m_ExpiryMMYY As String
    Public m_IssueNumber As Integer
    Public m_StartMMYY As String
    Public m_dTransactionValue As Double
    Public m_dCashBackValue As Double
    Public m_dCharityDonationValue As Double
    Public m_BankAccountNumber As String
    Public m_SortCode As String '12 digits
    Public m_ChequeNumber As String
    Public m_ChequeType As String 'eg P for personal 
    Public m_CardholderName As String
    Public m_CardholderBillingAddress As String
    Public m_SequenceNumber As String
    Public m_AuthorisationSource As String
    Public m_AuthorisationCode As String
    Public m_TransactionDateAndTime As String

    ''' <summary>
    ''' Read through MerchantReferenceNumberInvoice, which turns Nothing into an empty string so the
    ''' reference field is written blank rather than failing.
    ''' </summary>
    Private m_szMerchantReferenceNumberInvoice As String '(Just expanded in 4.5.4 from 6 to 16 digits)
    ''' <summary>
    ''' Only the parameterless SendString reads this; when it is True, the two suppress fields are
    ''' left off the end of the record.
    ''' </summary>
    Private m_bIgnoreSupressFlags As Boolean = False 'Only needed to stop it increasing the record length of returns records

    Public m_AccountID As String
    Public m_dGratuity As Double
    Public m_szMerchantNumber As String = String.Empty
    Public m_szTerminalNumber As String = String.Empty
    Public m_szAuthTelNo As String = String.Empty
    Private m_szCardType As String
    Private m_szAuthCode As String
    ''' <summary>
    ''' Only DecodeReply sets this, to True when reply field 0 parses to zero or more.
    ''' </summary>
    Private m_bTransactionOK As Boolean = False
    Private m_szTransactionError As String = String.Empty
    Private m_bNeedLogon As Boolean
    Private m_bSucessfullLogonPacket As Boolean
    ''' <summary>
    ''' Filled from reply field 2. It is separate from m_dTransactionValue, the amount that was
    ''' requested.
    ''' </summary>
    Private m_dSaleValue As Double
    ''' <summary>
    ''' The numeric result code from reply field 0, or -1 when that field is not numeric.
    ''' </summary>
    Private m_iTransStatus As Integer
    Private m_bIsTerminate As Boolean
    ''' <summary>
    ''' The number of comma-separated fields in the last reply, counted after character code 6 has
    ''' been removed.
    ''' </summary>
    Private m_iFieldLength As Integer = 0
    ''' <summary>
    ''' Set by DecodeReply when every field from 2 to 16 of the reply is blank.
    ''' </summary>
    Private m_bSuspectTRecordResponse As Boolean = False
    Private m_bGotFinalResult As Boolean
    ''' <summary>
    ''' A guess that DecodeReply derives from the reply's field count, not a value the device
    ''' reports directly.
    ''' </summary>
    Private m_iSuspectIntegrationVersion As Integer
    Private m_szStartDate As String
    Private m_szEndDate As String
    Private m_iIssueNo As Integer
    Private m_szCardNo As String

    ''' <summary>
    ''' Pins the type, so that SendString sends a negative amount as given instead of turning it
    ''' into a refund. Setting TransTypeSetManually to False hands the choice back to SendString.
    ''' </summary>
    Public Sub SetTransType(ByVal eType As eTransactionType)
        m_eTransactionType = eType
        m_bTransTypeSetManually = True
    End Sub

    Public Property TransTypeSetManually() As Boolean
        Get
            Return m_bTransTypeSetManually
        End Get
        Set(ByVal value As Boolean)
            m_bTransTypeSetManually = value
        End Set
    End Property

#Region "Record"

    Public Property MerchantReferenceNumberInvoice() As String
        Get
            If m_szMerchantReferenceNumberInvoice Is Nothing Then Return String.Empty
            Return m_szMerchantReferenceNumberInvoice
        End Get
        Set(ByVal value As String)
            m_szMerchantReferenceNumberInvoice = value
        End Set
    End Property

    Public Property IgnoreSupressFlags() As Boolean
        Get
            Return m_bIgnoreSupressFlags
        End Get
        Set(ByVal value As Boolean)
            m_bIgnoreSupressFlags = value
        End Set
    End Property

    Public Property SuppressCharitableDonation() As Boolean
        Get
            Return m_bSuppressCharitableDonation
        End Get
        Set(ByVal value As Boolean)
            m_bSuppressCharitableDonation = value
        End Set
    End Property

    Public Property SuppressGratuityPrompt() As Boolean
        Get
            Return m_bSuppressGratuityPrompt
        End Get
        Set(ByVal value As Boolean)
            m_bSuppressGratuityPrompt = value
        End Set
    End Property

    Public ReadOnly Property AuthCode() As String
        Get
            If m_szAuthCode Is Nothing Then Return String.Empty
            Return m_szAuthCode
        End Get
    End Property

    Public ReadOnly Property CardType() As String
        Get
            If m_szCardType Is Nothing Then Return String.Empty
            Return m_szCardType
        End Get
    End Property

    ''' <summary>
    ''' Adds the reply sale value, cash back and gratuity, then forces the total negative for a
    ''' refund. For example, sale 10 plus gratuity 2 is 12, which reads as -12 on a refund. A total
    ''' that is already negative is returned as is, so the sign only ever flips toward negative.
    ''' </summary>
    Public ReadOnly Property TotalValue() As Double
        Get
            Dim dVal As Double = m_dSaleValue + m_dCashBackValue + m_dGratuity
            If m_eTransactionType = eTransactionType.eRefund Then
                If dVal > 0.0 Then
                    Return dVal * -1
                Else
                    Return dVal
                End If
            Else '1.26
                Return dVal
            End If

        End Get
    End Property

    Public ReadOnly Property SaleValue() As Double
        Get

            Return m_dSaleValue

        End Get
    End Property

    ''' <summary>
    ''' Negates m_dTransactionValue whenever the type is refund, whatever its sign. Unlike
    ''' TotalValue, a stored -5 on a refund therefore reads as +5.
    ''' </summary>
    Public ReadOnly Property TransactionValue() As Double
        Get
            'Dont think we need `this, as this number should 
            'already have a positive or negative sign
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dTransactionValue * -1
            Else
                Return m_dTransactionValue
            End If
        End Get

    End Property

    ''' <summary>
    ''' Negates the stored value for refunds, in the same way as TransactionValue.
    ''' </summary>
    Public ReadOnly Property CashBackValue() As Double
        Get
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dCashBackValue * -1
            Else
                Return m_dCashBackValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' The donation comes only from reply field 34, so it stays 0 for shorter replies unless an
    ''' earlier reply set it.
    ''' </summary>
    Public ReadOnly Property CharityDonationValue() As Double
        Get
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dCharityDonationValue * -1
            Else
                Return m_dCharityDonationValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' m_dGratuity is both the gratuity that is sent and the gratuity read back from reply field 4.
    ''' It is negated here for refunds.
    ''' </summary>
    Public ReadOnly Property GratuityValue() As Double
        Get
            If m_eTransactionType = eTransactionType.eRefund Then
                Return m_dGratuity * -1
            Else
                Return m_dGratuity
            End If
        End Get
    End Property

    Public ReadOnly Property CardNumber() As String
        Get
            If m_szCardNo Is Nothing Then Return String.Empty
            Return m_szCardNo
        End Get
    End Property

    Public ReadOnly Property StartDate() As String
        Get
            If m_szStartDate Is Nothing Then Return String.Empty
            Return m_szStartDate
        End Get
    End Property

    Public ReadOnly Property CardExpiryDate() As String
        Get
            If m_szEndDate Is Nothing Then Return String.Empty
            Return m_szEndDate
        End Get
    End Property

    Public ReadOnly Property IssueNo() As Integer
        Get
            Return m_iIssueNo
        End Get
    End Property

    Public ReadOnly Property FieldLength() As Integer
        Get
            Return m_iFieldLength
        End Get
    End Property

    Public ReadOnly Property SuspectIntegrationVersion() As Integer
        Get
            Return m_iSuspectIntegrationVersion
        End Get
    End Property

    Public ReadOnly Property SucessfullLogonPacket() As Boolean
        Get
            Return m_bSucessfullLogonPacket
        End Get
    End Property

    Public Property IsTerminate() As Boolean
        Get
            Return m_bIsTerminate
        End Get
        Set(ByVal value As Boolean)
            m_bIsTerminate = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the last code parsed by DecodeReply; Reset does not clear it.
    ''' </summary>
    Public ReadOnly Property TransactionResult() As Integer
        Get

            Return m_iTransStatus

        End Get
    End Property

    Public ReadOnly Property IsRefund() As Boolean
        Get
            Select Case m_eTransactionType
                Case eTransactionType.eRefund
                    Return True

                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Checks the stored code against the three accepted values; the -1 given for an unparsable
    ''' reply is not one of them.
    ''' </summary>
    Public ReadOnly Property OKTransactionResult() As Boolean
        Get
            Dim bOK As Boolean = False
            Select Case TransactionResult

                Case 0
                    bOK = True
                Case 6 '4.5.17
                    bOK = True

                Case 170
                    bOK = True
            End Select

            Return bOK
        End Get
    End Property

    Public ReadOnly Property TransactionOK() As Boolean
        Get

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
    ''' Every Case overwrites the "01" default. A value outside the enum gives an empty string,
    ''' which goes out as a blank type field.
    ''' </summary>
    Public ReadOnly Property TransactionTypeString() As String
        Get
            '01=Purchase 02=Refund 04=Cash Advance 07= Acct Verif
            TransactionTypeString = "01"
            Select Case m_eTransactionType
                Case eTransactionType.ePurchase
                    TransactionTypeString = "01"
                Case eTransactionType.eRefund
                    TransactionTypeString = "02"
                Case eTransactionType.eCashAdvance
                    TransactionTypeString = "04"
                Case eTransactionType.eAccountVerification
                    TransactionTypeString = "07"
                Case Else
                    TransactionTypeString = String.Empty
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Uses the same mapping as the inline Select in the device SendString, so the two must be
    ''' changed together. A value outside the enum gives an empty string.
    ''' </summary>
    Public ReadOnly Property ModifierHexBitmapString() As String
        Get
            ModifierHexBitmapString = "0000"
            Select Case m_eModifierHexbitmap
                Case eModifier.eNoSpecialHandling          '0000
                    ModifierHexBitmapString = "0000"
                Case eModifier.eOfflineCapture             '0002
                    ModifierHexBitmapString = "0002"
                Case eModifier.eForceOnline                '0004
                    ModifierHexBitmapString = "0004"
                Case eModifier.eCardholderNotPresent       '0008	
                    ModifierHexBitmapString = "0008"
                Case eModifier.eAuthoriseOnlyPreAuth       '0010	
                    ModifierHexBitmapString = "0010"
                Case eModifier.eContinuousAuthority        '0020
                    ModifierHexBitmapString = "0020"
                Case eModifier.eRecoveredTransaction       '0040
                    ModifierHexBitmapString = "0040"
                Case eModifier.eAllowZeroValuePreAuth      '0080
                    ModifierHexBitmapString = "0080"
                Case eModifier.eUnattendedDevice           '0100
                    ModifierHexBitmapString = "0100"
                Case eModifier.eElectronicCommerce         '0200
                    ModifierHexBitmapString = "0200"
                Case eModifier.eCPCMinusIandLRecords        '0400
                    ModifierHexBitmapString = "0400"
                Case eModifier.eAllowElectronCNPTeleBettingSpreadBetting   '0800
                    ModifierHexBitmapString = "0800"
                Case eModifier.eCNPTelephoneOrder
                    ModifierHexBitmapString = "1000"
                Case eModifier.eCNPAccountOnFile
                    ModifierHexBitmapString = "2000"
                Case Else
                    ModifierHexBitmapString = String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Adds a comma before every value except the first, so an empty value still takes up its
    ''' position. For example, appending "T", then "", then "01" gives "T,,01". A Nothing buffer is
    ''' treated as empty.
    ''' </summary>
    Private Sub AppendValue(ByRef szSendString As String, ByVal szVal As String)
        If szSendString Is Nothing Then szSendString = String.Empty
        If szSendString.Length > 0 Then
            szSendString &= ","
        End If
        szSendString &= szVal
    End Sub

    Private Function BoolString(ByVal bVal As Boolean) As String
        If bVal Then
            Return "1"
        End If
        Return "0"
    End Function

    ''' <summary>
    ''' A fixed command string that is separate from the T record.
    ''' </summary>
    Public ReadOnly Property LastTransactionString() As String
        Get
            Return "GETLASTTXN"
        End Get
    End Property

    ''' <summary>
    ''' Builds the record with AppendValue at fixed positions: the type and modifier codes go in
    ''' fields 3 and 4, the amount in field 11, the reference in 23, the account ID in 24, the
    ''' gratuity in 25, the registration value in 27 and the token in 28. That gives 28 fields, or
    ''' 30 when the two suppress fields are added.
    ''' </summary>
    Public Function SendString() As String
        ' Works on a local copy, so that changing the sign for a refund leaves m_dTransactionValue
        ' as stored.
        Dim dTransactionValue As Double = m_dTransactionValue

        ' For example, -12.5 makes the type a refund and is sent as "12.50", while 0 counts as a
        ' purchase. This writes to m_eTransactionType, so the value properties follow the type
        ' chosen here.
        If Not TransTypeSetManually Then  'quick fix
            If dTransactionValue >= 0 Then
                m_eTransactionType = eTransactionType.ePurchase 'Force a sale
            Else
                dTransactionValue = dTransactionValue * -1
                m_eTransactionType = eTransactionType.eRefund 'Make Refund
            End If
        End If
        Dim szMessage As String = String.Empty

        AppendValue(szMessage, "T")
        AppendValue(szMessage, String.Empty)   'Merchant Code IN INT version
        AppendValue(szMessage, TransactionTypeString)
        AppendValue(szMessage, ModifierHexBitmapString)
        AppendValue(szMessage, String.Empty)   'surname
        AppendValue(szMessage, String.Empty)   'Date of birth
        AppendValue(szMessage, String.Empty)   'House or premise number 
        AppendValue(szMessage, String.Empty)   'House name or street
        AppendValue(szMessage, String.Empty)   'Town
        AppendValue(szMessage, String.Empty)   'Street 
        ' "#0.00" always gives two decimals and at least one whole digit: 3 is sent as "3.00" and
        ' 0.5 as "0.50".
        AppendValue(szMessage, Format(dTransactionValue, "#0.00")) 'Sales value
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, String.Empty)
        AppendValue(szMessage, MerchantReferenceNumberInvoice) 'MRN
        AppendValue(szMessage, m_AccountID)  'Account number

        ' A zero gratuity goes out as an empty field rather than "0.00".
        If m_dGratuity <> 0 Then
            AppendValue(szMessage, Format(m_dGratuity, "#0.00"))  'Gratuity
        Else
            AppendValue(szMessage, String.Empty)
        End If

        AppendValue(szMessage, String.Empty)  'Place

        AppendValue(szMessage, CStr(m_eRegAccountOnFile)) 'CReg Acc On file Rec
        ' TokenID never returns Nothing, so the field is blank when no token is held.
        AppendValue(szMessage, TokenID) 'CofC BitMap wouldn't expect this in the same place
        If Not IgnoreSupressFlags Then
            AppendValue(szMessage, BoolString(SuppressCharitableDonation)) 'Suppress
            AppendValue(szMessage, BoolString(SuppressGratuityPrompt)) 'Suppress
        End If

        Return szMessage
    End Function

    ''' <summary>
    ''' Builds the record by direct concatenation. The main fields follow the same order as the
    ''' parameterless overload, but the cash-back field and the tail depend on
    ''' objDevice.IsVerifoneEngage and the integration version. For example, with no device and no
    ''' CrLf the record ends at the account ID with 24 fields.
    ''' </summary>
    Public Function SendString(ByVal bWantCrLF As Boolean, ByVal objDevice As EposDatabase.cEFTDeviceRec,
                               ByVal bPromptForCashBack As Boolean, ByVal bPromptForGratuity As Boolean, ByVal bPromptForGratuityOnPED As Boolean) As String

        Dim szCode As String
        Dim dTransactionValue As Double = m_dTransactionValue
        ' Stays 0 when objDevice is Nothing or the conversion throws, which leaves out every field
        ' that depends on the version.
        Dim iDeviceIntegrationVer As Integer
        If Not objDevice Is Nothing Then
            Try
                iDeviceIntegrationVer = CInt(objDevice.m_dIntegrationVersion)
            Catch ex As Exception
                iDeviceIntegrationVer = 0
            End Try
        End If

        ' Uses the same sign rule as the other overload: a negative amount becomes a refund sent
        ' as a positive value.
        If Not TransTypeSetManually Then  'quick fix
            If dTransactionValue >= 0 Then
                m_eTransactionType = eTransactionType.ePurchase 'Force a sale
            Else
                dTransactionValue = dTransactionValue * -1
                m_eTransactionType = eTransactionType.eRefund 'Make Refund
            End If
        End If

        'Note reg account on file is now shared through all integration versions (used to be MRN field)
        If m_eModifierHexbitmap = eModifier.eNoSpecialHandling Then
            'Get this from the device rec if not set somewhere else 
            If m_eRegAccountOnFile = eRegAccountOnFile.eNotSet AndAlso objDevice IsNot Nothing Then
                ' The fallback is stored in m_eRegAccountOnFile, so later sends on the same
                ' instance keep it. It is never applied for any modifier other than
                ' eNoSpecialHandling.
                m_eRegAccountOnFile = objDevice.m_eRegisterAccountOnFile
            End If
        End If

        ' The record starts with "T", followed by m_AccountNumber as field 2.
        Dim szMessage As String = "T,"
        szMessage &= m_AccountNumber & ","

        ' Duplicates TransactionTypeString inline, and the two must stay in step.
        Select Case m_eTransactionType
            Case eTransactionType.ePurchase
                szCode = "01"
            Case eTransactionType.eRefund
                szCode = "02"
            Case eTransactionType.eCashAdvance
                szCode = "04"
            Case eTransactionType.eAccountVerification
                szCode = "07"
            Case Else
                szCode = String.Empty
        End Select

        szMessage &= szCode & ","
        Select Case m_eModifierHexbitmap
            Case eModifier.eNoSpecialHandling          '0000
                szCode = "0000"
            Case eModifier.eOfflineCapture             '0002
                szCode = "0002"
            Case eModifier.eForceOnline                '0004
                szCode = "0004"
            Case eModifier.eCardholderNotPresent       '0008	
                szCode = "0008"
            Case eModifier.eAuthoriseOnlyPreAuth       '0010	
                szCode = "0010"
            Case eModifier.eContinuousAuthority        '0020
                szCode = "0020"
            Case eModifier.eRecoveredTransaction       '0040
                szCode = "0040"
            Case eModifier.eAllowZeroValuePreAuth      '0080
                szCode = "0080"
            Case eModifier.eUnattendedDevice           '0100
                szCode = "0100"
            Case eModifier.eElectronicCommerce         '0200
                szCode = "0200"
            Case eModifier.eCPCMinusIandLRecords        '0400
                szCode = "0400"
            Case eModifier.eAllowElectronCNPTeleBettingSpreadBetting   '0800
                szCode = "0800"
            Case eModifier.eCNPTelephoneOrder
                szCode = "1000"
            Case eModifier.eCNPAccountOnFile
                szCode = "2000"
            Case Else
                szCode = String.Empty
        End Select

        szMessage &= szCode & ","
        szMessage &= ","        'Customer Surname
        szMessage &= ","        'Date of Birth
        szMessage &= ","        'House or premises number
        szMessage &= ","        'House name or street
        szMessage &= ","        'Town
        szMessage &= ","        'Street
        szMessage &= Format(dTransactionValue, "#0.00") & ","   'Sales value

        ' The cash back field is left blank for these devices, and also when bPromptForCashBack is
        ' set. Otherwise it is formatted, so a zero cash back goes out as "0.00".
        If objDevice IsNot Nothing AndAlso objDevice.IsVerifoneEngage Then
            szMessage &= ","
        Else
            If bPromptForCashBack Then
                szMessage &= ","
            Else
                szMessage &= Format(m_dCashBackValue, "#0.00") & ","   'Cash Back
            End If
        End If
        szMessage &= ","        'Charity Donation
        szMessage &= ","        'Reserved for future use
        szMessage &= ","        'Reserved for future use
        szMessage &= ","        'Offline Total Limit
        szMessage &= ","        'Offline Transactions Limit
        szMessage &= ","        'Offline Days Between Health Check
        szMessage &= ","        'Offline Supress Declines
        szMessage &= ","        'Forward Notification to Evemonet
        szMessage &= ","        'Device Date and Time
        szMessage &= ","        'Configuration Forced
        szMessage &= MerchantReferenceNumberInvoice & ","   'Merchant Reference Number
        ' The account ID is written without a trailing comma. Each branch below adds its own
        ' leading comma before its fields.
        szMessage &= m_AccountID

        'Note the following 4 bits are only for Verifone Engage
        If objDevice IsNot Nothing AndAlso objDevice.IsVerifoneEngage Then
            ' For these devices the tail after the account ID is two blank fields, the
            ' registration value and then the token. For example, with registration 0 and token
            ' "ab" the tail is ",,,0,ab". A missing token leaves the last field empty.
            szMessage &= "," 'AmountAdditionalInfo
            szMessage &= "," 'VATAnO
            szMessage &= "," 'VATValue('INT): integer. VAT amount.Only for India Rural
            szMessage &= CStr(m_eRegAccountOnFile) & "," 'CReg Acc On file Rec
            If TokenID.Length > 0 Then
                szMessage &= TokenID
            Else
                szMessage &= "" 'This used to be CardHolder no and Account no  as  we sent in a blank file for Z reports though one would expect that it wouldn't have mattered
                'although, we ignore it for Verifone Engage
            End If

            ' When the version is 6 or more and bPromptForGratuityOnPED is False,
            ' SuppressGratuityPrompt is set to True and stays set on the instance. The suppress
            ' pair is therefore always added in that case. For example, with donation not
            ' suppressed it adds ",0,1".
            If iDeviceIntegrationVer >= 6 Then
                If Not bPromptForGratuityOnPED Then SuppressGratuityPrompt = True
                If SuppressCharitableDonation OrElse SuppressGratuityPrompt Then
                    If SuppressCharitableDonation Then
                        szMessage &= ",1"
                    Else
                        szMessage &= ",0"
                    End If
                    If SuppressGratuityPrompt Then
                        szMessage &= ",1"
                    Else
                        szMessage &= ",0"
                    End If
                End If
            End If
        Else '          If objDevice.IsVerifoneEngage Then

            ' For version 3 or more, the gratuity is blank when bPromptForGratuity is set, and the
            ' token is "0" when there is none. For example, with gratuity 2, registration 0 and
            ' token "ab" the tail after the account ID is ",2.00,,0,ab".
            If iDeviceIntegrationVer >= 3 Then
                szMessage &= ","      'Gratuity, if "comes from PED then expect a ?" is received
                If bPromptForGratuity Then
                    szMessage &= ""
                Else
                    szMessage &= Format(m_dGratuity, "#0.00")
                End If
                szMessage &= ","       'Place
                szMessage &= ","       'Increment Counter

                szMessage &= CStr(m_eRegAccountOnFile) & "," 'CReg Acc On file Rec
                If TokenID.Length > 0 Then szMessage &= TokenID Else szMessage &= "0"

            End If
            ' Here bPromptForGratuityOnPED is not checked. The pair is added only when at least
            ' one suppress flag is already True, so with both flags False no suppress fields are
            ' sent.
            If iDeviceIntegrationVer >= 6 AndAlso (SuppressCharitableDonation OrElse SuppressGratuityPrompt) Then
                If SuppressCharitableDonation Then
                    szMessage &= ",1"
                Else
                    szMessage &= ",0"
                End If
                If SuppressGratuityPrompt Then
                    szMessage &= ",1"
                Else
                    szMessage &= ",0"
                End If
            End If
        End If '  If objDevice.IsVerifoneEngage Then

        ' Adds the optional CR LF terminator after the last field.
        If bWantCrLF Then szMessage &= vbCrLf

        Return szMessage

    End Function

    Public Property TokenID() As String
        Get
            ' Turning Nothing into an empty string keeps the .Length checks in SendString from
            ' failing.
            If m_szTokenID Is Nothing Then Return String.Empty
            Return m_szTokenID
        End Get
        Set(ByVal value As String)
            m_szTokenID = value
        End Set
    End Property

    ''' <summary>
    ''' Computed lazily and cached. When no hash is held and a card number exists, it hashes expiry,
    ''' start date, card number and issue number joined as text; issue 0 is appended as "0". A
    ''' cached hash is kept when later card details change, until the setter, or reply field 31,
    ''' replaces or empties it.
    ''' </summary>
    Public Property CardNumberHash() As String
        Get
            If m_szCardNumberHash Is Nothing Then m_szCardNumberHash = String.Empty
            If m_szCardNumberHash.Length = 0 AndAlso Me.CardNumber.Length > 0 Then
                m_szCardNumberHash = EposDatabase.cUtilities.GetHashString(Me.CardExpiryDate & Me.StartDate & Me.CardNumber & Me.IssueNo)
            End If
            Return m_szCardNumberHash
        End Get
        Set(ByVal value As String)
            m_szCardNumberHash = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the reply amounts, the merchant, terminal and telephone fields, the card type, the
    ''' error text and the suspect flags. It does not clear the result code, card number, dates,
    ''' auth code, token, transaction type or requested amount. Because it also zeroes
    ''' m_dCashBackValue and m_dGratuity, which SendString sends, call it before setting those
    ''' inputs, not after.
    ''' </summary>
    Public Sub Reset()
        m_dSaleValue = 0
        m_dCashBackValue = 0
        m_dCharityDonationValue = 0
        m_dGratuity = 0
        m_szMerchantNumber = String.Empty
        m_szTerminalNumber = String.Empty
        m_szAuthTelNo = String.Empty
        m_szTransactionError = String.Empty
        m_iFieldLength = 0
        m_bSuspectTRecordResponse = False
        m_bGotFinalResult = False '#4.3.14
        m_szCardType = String.Empty
        m_szTransactionError = String.Empty '4.6.3

    End Sub

    Public ReadOnly Property SuspectTRecordResponse() As Boolean
        Get
            Return m_bSuspectTRecordResponse
        End Get
    End Property

    Public Property GotFinalResult() As Boolean
        Get
            Return m_bGotFinalResult '#4.3.14
        End Get
        Set(ByVal value As Boolean)
            m_bGotFinalResult = value  '#4.3.14
        End Set
    End Property

    ''' <summary>
    ''' Takes gratuity and cash back away from the reply sale value; for example, 12 - (2 + 0) gives
    ''' 10. No refund sign is applied, unlike the other value properties.
    ''' </summary>
    Public ReadOnly Property SaleOnlyValue() As Decimal
        Get
            Return CDec(m_dSaleValue - (m_dGratuity + m_dCashBackValue))
        End Get
    End Property

    ''' <summary>
    ''' Resets the status flags, removes every character code 6, splits on commas and guesses the
    ''' integration version from the field count. It then parses each field by its index and counts
    ''' the blank fields from 2 to 16, so that an empty-looking reply can be flagged. Fields not
    ''' handled below leave their properties as they were.
    ''' </summary>
    Public Sub DecodeReply(ByVal szData As String)

        Dim iFieldNo As Integer
        Dim iPosn As Integer
        Dim szStubb As String
        m_bTransactionOK = False
        m_bNeedLogon = False
        m_bSucessfullLogonPacket = False
        m_bSuspectTRecordResponse = False
        ' A Nothing or empty reply splits into one empty field, so only field 0 is parsed.
        If szData Is Nothing Then szData = String.Empty
        If szData.Length = 0 Then
            m_bTransactionOK = False
        End If

        ' Removes the character everywhere in the reply, not only at the ends, and does so before
        ' splitting so that it cannot end up inside a field value.
        Do
            iPosn = szData.IndexOf(Chr(6))
            If iPosn > -1 Then
                szData = szData.Remove(iPosn, 1)
            Else
                Exit Do
            End If
        Loop

        ' The split takes no account of quoting, so a comma inside a value moves every later field
        ' along by one.
        Dim szFields() As String = szData.Split(","c)
        m_iFieldLength = szFields.Length

        ' Maps field counts to versions: 18 or fewer gives 1, 32 gives 3, 33 gives 4, 34 gives 5,
        ' 37 gives 6, and 42 or more gives 8. The value is not cleared when decoding starts, so
        ' the "= 0" checks only apply while no earlier reply has set it. On a first decode, 20
        ' fields gives 2 and 40 gives 6, while 35 or 36 fields keep the earlier value.
        If FieldLength <= 18 Then m_iSuspectIntegrationVersion = 1
        'Note that we expect must of the unknowns post 18 fields to be strings 
        Select Case FieldLength
            Case 32
                m_iSuspectIntegrationVersion = 3
            Case 33
                m_iSuspectIntegrationVersion = 4
            Case 34
                m_iSuspectIntegrationVersion = 5
            Case 37
                m_iSuspectIntegrationVersion = 6
        End Select

        If m_iSuspectIntegrationVersion = 0 AndAlso FieldLength < 32 Then m_iSuspectIntegrationVersion = 2
        If m_iSuspectIntegrationVersion = 0 AndAlso FieldLength >= 37 Then m_iSuspectIntegrationVersion = 6
        If FieldLength >= 42 Then m_iSuspectIntegrationVersion = 8

        Dim iBlanks As Integer = 0
        ' Fields 35 to 44 are explicitly skipped, and any index not listed also falls through and
        ' does nothing.
        For iFieldNo = 0 To szFields.Length - 1
            szStubb = szFields(iFieldNo)
            If szStubb Is Nothing Then szStubb = String.Empty

            Select Case iFieldNo
                Case 35
                'Ignore Currency ??
                Case 36
                    'Ignore Currency ??
                Case 37
                    'Ignore Currency ??
                Case 38
                    'Ignore Currency ??
                Case 39
                    'Ignore Currency ??
                Case 40
                    'Ignore Currency ??
                Case 41
                    'Ignore Currency ??
                Case 42
                    'Device Additional Info BIT 1
                Case 43
                    'Device Additional Info BIT 2
                Case 44
                    'Device Additional Info BIT 3
                    '--------------------------------
                Case 0
                    ' Transaction result
                    Try
                        ' Val reads the leading number; empty or non-numeric text gives -1, as
                        ' does a number outside Integer range through the catch.
                        m_iTransStatus = CInt(Val(szStubb))
                        If Not IsNumeric(szStubb) Then m_iTransStatus = -1
                    Catch ex As Exception
                        m_iTransStatus = -1
                    End Try
                    ' Any code of 0 or more counts as OK here, while OKTransactionResult accepts
                    ' only 0, 6 and 170. An empty reply splits into one empty field, which gives
                    ' -1, so it leaves TransactionOK False.
                    If m_iTransStatus >= 0 Then m_bTransactionOK = True
                    ' -85 sets NeedLogon but still counts as a failure, because it is negative.
                    If m_iTransStatus = -85 Then m_bNeedLogon = True
                Case 1
                    ' Only the exact text "1" marks the reply as terminating; any other value,
                    ' including " 1", clears the flag.
                    If szStubb = "1" Then
                        m_bIsTerminate = True
                    Else
                        m_bIsTerminate = False
                    End If
                Case 2
                    If szStubb.Length > 0 Then
                        Try
                            ' Val reads the leading number using a period as the decimal point:
                            ' "12.50" gives 12.5 and "abc" gives 0.
                            m_dSaleValue = Val(szStubb)
                        Catch ex As Exception
                            m_dSaleValue = 0
                        End Try
                    Else
                        m_dSaleValue = 0
                        iBlanks = iBlanks + 1
                    End If

                Case 3
                    If szStubb.Length > 0 Then
                        ' Only a non-empty field is converted; a blank field zeroes the cash back
                        ' and counts as a blank.
                        m_dCashBackValue = EposDatabase.cUtilities.StringToDouble(szStubb)
                    Else
                        m_dCashBackValue = 0
                        iBlanks = iBlanks + 1
                    End If
                Case 4
                    If szStubb.Length > 0 Then
                        m_dGratuity = EposDatabase.cUtilities.StringToDouble(szStubb)
                    Else
                        m_dGratuity = 0
                        iBlanks = iBlanks + 1
                    End If
                Case 5
                    If szStubb.Length = 0 Then iBlanks = iBlanks + 1
                    'Card No - Only available on some integrations but should be filled with nulls
                    m_szCardNo = szStubb
                Case 6
                    If szStubb.Length = 0 Then iBlanks = iBlanks + 1
                    'Card Expiry Date - Only available on some integrations but should be filled with nulls
                    m_szEndDate = szStubb
                Case 7
                    If szStubb.Length = 0 Then
                        iBlanks = iBlanks + 1
                        m_iIssueNo = 0
                    Else
                        Try
                            ' CInt accepts text such as "03", which gives 3; non-numeric text
                            ' throws and falls back to 0.
                            m_iIssueNo = CInt(szStubb) ' Card Issue Number
                        Catch ex As Exception
                            m_iIssueNo = 0
                        End Try
                    End If
                Case 8
                    If szStubb.Length = 0 Then iBlanks = iBlanks + 1
                    'Card start Date - Only available on some integrations but should be filled with nulls
                    m_szStartDate = szStubb
                Case 9
                    If szStubb.Length = 0 Then iBlanks = iBlanks + 1
                    'Sensitive Authentication Bitmap - Only available on some integrations but should be filled with null
                Case 10
                    If szStubb.Length > 0 Then
                        Try
                            m_szMerchantNumber = szStubb
                        Catch ex As Exception
                            m_szMerchantNumber = String.Empty
                        End Try
                    Else
                        iBlanks = iBlanks + 1
                        m_szMerchantNumber = String.Empty
                    End If
                Case 11
                    If szStubb.Length > 0 Then
                        Try
                            m_szTerminalNumber = szStubb
                        Catch ex As Exception
                            m_szTerminalNumber = String.Empty
                        End Try
                    Else
                        iBlanks = iBlanks + 1
                        m_szTerminalNumber = String.Empty
                    End If

                Case 12
                    'Card issuer
                    If szStubb Is Nothing Then

                    ElseIf szStubb.Length = 0 Then
                        iBlanks = iBlanks + 1

                    Else
                        m_szCardType = szStubb
                        ' Strips the marker text and trims the rest, so "DEBIT (Enhanced
                        ' Management Information)" becomes "DEBIT". A blank field keeps the
                        ' previous card type.
                        If m_szCardType.IndexOf("(Enhanced Management Information)") > -1 Then
                            m_szCardType = m_szCardType.Replace("(Enhanced Management Information)", String.Empty)
                            m_szCardType = Trim(m_szCardType)
                        End If

                    End If
                Case 13
                    ' These fields are not stored; they only add to the blank count.
                    If szStubb.Length = 0 Then iBlanks = iBlanks + 1
                    ' Account Type Selection

                Case 14
                    If szStubb.Length = 0 Then iBlanks = iBlanks + 1
                    ' Card Issuer's Name - reserved for future use

                Case 15
                    ' Auth Code
                    If szStubb.Length = 0 Then iBlanks = iBlanks + 1
                    ' The auth code is stored even when it is blank, so an empty field clears the
                    ' previous one.
                    m_szAuthCode = szStubb
                Case 16
                    If szStubb.Length > 0 Then
                        Try
                            m_szAuthTelNo = szStubb
                        Catch ex As Exception
                            m_szAuthTelNo = String.Empty
                        End Try
                    Else
                        iBlanks = iBlanks + 1
                        m_szAuthTelNo = String.Empty
                    End If
                Case 17
                    ' The field is always overwritten, so an empty field clears any earlier error.
                    ' Only the successful-logon flag is taken from its text, matched without
                    ' regard to case.
                    m_szTransactionError = szStubb
                    If Not m_szTransactionError Is Nothing Then
                        If m_szTransactionError.Length > 0 Then
                            If m_szTransactionError.ToLower.IndexOf("login successful") > -1 Then
                                m_bSucessfullLogonPacket = True
                            End If
                        End If
                    End If

                ' A reply with fewer than 28 fields never reaches this index and keeps the
                ' previous token.
                Case 27 'Token
                    If szStubb Is Nothing Then
                        TokenID = String.Empty
                    Else
                        If szStubb.Length > 0 Then
                            TokenID = szStubb
                        Else
                            TokenID = String.Empty
                        End If
                    End If
                Case 31 'CardNumberHash
                    ' An empty value here makes the CardNumberHash getter compute the hash again
                    ' from the card fields.
                    CardNumberHash = szStubb

                Case 34 'Donation
                    If szStubb.Length > 0 Then
                        Try
                            ' Uses Val, as field 2 does. Unlike fields 2 to 16, a blank donation
                            ' field is not counted as a blank.
                            m_dCharityDonationValue = Val(szStubb)
                        Catch ex As Exception
                            m_dCharityDonationValue = 0
                        End Try
                    Else
                        m_dCharityDonationValue = 0
                    End If

                Case Else

            End Select
        Next
        ' The blank count covers only fields 2 to 16, which is exactly 15 fields, so the reply is
        ' flagged only when all of them are empty. Replies with fewer than 17 fields can never be
        ' flagged, and result -31 is never flagged.
        If iBlanks >= 15 AndAlso TransactionResult <> -31 Then
            m_bSuspectTRecordResponse = True
        End If

    End Sub

    ''' <summary>
    ''' These numbers are not the codes that are sent; TransactionTypeString maps them to "01",
    ''' "02", "04" and "07".
    ''' </summary>
    Public Enum eTransactionType
        ePurchase = 0
        eRefund = 1
        eCashAdvance = 2
        eAccountVerification = 3
    End Enum
    'BIT value
    Public Enum eModifier '04.4.3
        ''' <summary>
        ''' The member numbers follow declaration order, not the codes that are sent:
        ''' eAllowElectronCNPTeleBettingSpreadBetting (10) goes out as "0800", while
        ''' eCPCMinusIandLRecords (12) goes out as "0400".
        ''' </summary>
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
        eCNPAccountOnFile = 13
    End Enum

    Public Enum eSuppressVal
        eNotSet = 0
        eSupress = 1
    End Enum

    ''' <summary>
    ''' The members take the implicit numbers 0 to 4, and these numbers are what CStr writes into
    ''' the record.
    ''' </summary>
    Public Enum eRegAccountOnFile
        eNotSet
        eDoNotRegister
        eRegister
        eRegisterOnly
        eRegisterDeclineTransactionIFFail
    End Enum
#End Region

End Class
