' Builds the continue-transaction command line for an EFT device. The caller picks an action code
' from eActionIDs, adds zero or more key/value parameters, then calls SendString to get the text.
' Each parameter is a cParam that holds one eNumParams key and its value, written as KEY=value.
' Parameters keep the order in which AddParameter receives them and are joined with semicolons
' after the numeric action code. The device record passed to SendString picks one of two layouts,
' which differ only in whether an empty parameter list leaves a trailing comma.
Imports EposDatabase

Public Class cOciusContinueTransactionRecord

    ''' <summary>
    ''' Holds one key/value pair whose fields are fixed at construction, so a parameter cannot be
    ''' changed after it is added.
    ''' </summary>
    Public Class cParam
        Public Enum eNumParams
            eREPRINTOPT
            eAUTHCODE
            eCARDNUMBER
            eGRATUITY
            eEXPIRYDATE
            eSTARTDATE
            eISSUENUMBER
            eAVSHOUSE
            eAVSPOSTCODE
            eCSC
            eCASHBACK
            eMerchantRefEntered
            eMGRPIN
        End Enum

        Private ReadOnly m_eParam As eNumParams
        Private ReadOnly m_szVal As String

        ''' <summary>
        ''' Maps the key to its wire name and appends the value as given, with no escaping or
        ''' trimming. eMerchantRefEntered is written as REF, not as a name matching the enum. A key
        ''' outside the enum matches no case and yields an empty string.
        ''' </summary>
        Public ReadOnly Property GetParamString() As String
            Get
                Dim szString As String = String.Empty
                Select Case m_eParam
                    Case eNumParams.eAUTHCODE
                        szString = "AUTHCODE=" & m_szVal
                    Case eNumParams.eAVSHOUSE
                        szString = "AVSHOUSE=" & m_szVal
                    Case eNumParams.eAVSPOSTCODE
                        szString = "AVSPOSTCODE=" & m_szVal
                    Case eNumParams.eCARDNUMBER
                        szString = "CARDNUMBER=" & m_szVal
                    Case eNumParams.eCASHBACK
                        szString = "CASHBACK=" & m_szVal
                    Case eNumParams.eMerchantRefEntered
                        szString = "REF=" & m_szVal
                    Case eNumParams.eMGRPIN
                        szString = "MGRPIN=" & m_szVal
                    Case eNumParams.eCSC
                        szString = "CSC=" & m_szVal
                    Case eNumParams.eEXPIRYDATE
                        szString = "EXPIRYDATE=" & m_szVal
                    Case eNumParams.eGRATUITY
                        szString = "GRATUITY=" & m_szVal
                    Case eNumParams.eISSUENUMBER
                        szString = "ISSUENUMBER=" & m_szVal
                    Case eNumParams.eREPRINTOPT
                        szString = "REPRINTOPT=" & m_szVal
                    Case eNumParams.eSTARTDATE
                        szString = "STARTDATE=" & m_szVal
                End Select
                Return szString
            End Get
        End Property

        Public Sub New(ByVal eParam As eNumParams, ByVal szVal As String)
            m_eParam = eParam
            m_szVal = szVal
        End Sub

    End Class

    ''' <summary>
    ''' SendString writes each member's number, not its name, so existing values must keep their
    ''' numbers. The numbering is not contiguous.
    ''' </summary>
    Public Enum eActionIDs
        eNONE = 0
        eBypassPIN = 1
        eContinueTxn = 2
        eConfirmSignature = 3
        eRejectSignature = 4
        eReprintReceipt = 5
        eKeyedEntryRequired = 6
        eVoiceReferralAuthorised = 7
        eVoiceReferralRejected = 8
        eGratuityRequired = 9
        eGratuityNotRequired = 10
        eGratuityOnPED = 11
        eCancelTransaction = 12
        eAlternatePayment = 13
        eCustomerPresentRequired = 14
        eCustomerNotPresentRequired = 15
        eECommerceRequired = 16
        eMailOrderRequired = 17
        eTelephoneOrderRequired = 18
        eChangeCard = 19
        eConfirmAuthCode = 20
        eRejectAuthCode = 21
        eChargeAuthCode = 22
        eReverseUATICCTxn = 23
        eRetryDevice = 24
        eContinueWithoutDevice = 25
        eAbortDeviceConnectivity = 26
        eRetryDownload = 27
        eCancelDownload = 28
        eCashbackRequired = 29
        eCashbackNotRequired = 30
        eRestart = 31
        eAcceptUnsafeDownload = 32
        eRejectUnsafeDownload = 33
        eReplaceAccount = 34
        eCancelReplaceAccount = 35
        eAccountOnFileRegistrationRequired = 38
        eAccountOnFileRegistrationNotRequired = 39
        eReconnecttoServer = 40
        eAbortReconnecttoServer = 41
        eSelectPayPointAccount = 42
        eSelectPayPointOption = 43
        eRetryPayPointConfirmation = 44
        eCancelPayPointConfirmation = 45
        eAcceptLicenceKey = 46
        eRejectLicenceKey = 47
        eCancelLicenceKeyVerification = 48
        eContinueLicenceKeyVerification = 49
        eRetryParkRetailGiftConfirmation = 50
        eCancelParkRetailGiftConfirmation = 51
        eConfirmParkRetailGiftTransaction = 52
        eReverseParkRetailGiftTransaction = 53
        eCancelGetCardDetails = 54

        eNoTransactionValueUpdateRequired = 55
        eTransactionValueUpdateRequired = 56
        eMerchantCurrencyRequired = 57
        eCardholderCurrencyRequired = 58
        eMerchantReferenceEntered = 59
        eSupplyIVRDetails = 60
        eRejectIVR = 61
        ePrintShopCopyReceipt = 62
        eCancelShopCopyReceipt = 63
        eSupplySTAN = 64
        eAcceptPartPayment = 65
        eRejectPartPayment = 66
        eFurtherPaymentRequired = 67
        eNoFurtherPaymentRequired = 68

        eAcceptCustomerReceipt = 73
        eRejectCustomerReceipt = 74
    End Enum

    ''' <summary>
    ''' Stays eNONE (0) until ActionID is set, so SendString emits action 0 if the caller never
    ''' assigns one.
    ''' </summary>
    Private m_eActionID As eActionIDs
    ''' <summary>
    ''' Holds cParam objects in insertion order. It is created once in the constructor and only ever
    ''' appended to.
    ''' </summary>
    Private ReadOnly m_arrParameters As ArrayList


    Public Property ActionID() As eActionIDs
        Get
            Return m_eActionID
        End Get
        Set(ByVal Value As eActionIDs)
            m_eActionID = Value
        End Set
    End Property

    ''' <summary>
    ''' Duplicates are not checked, so adding the same key twice writes it twice in the output.
    ''' </summary>
    Public Sub AddParameter(ByVal eParam As cParam.eNumParams, ByVal szVal As String)
        m_arrParameters.Add(New cParam(eParam, szVal))
    End Sub

    ''' <summary>
    ''' Returns one command line ending in CRLF. For example, action eConfirmAuthCode with AUTHCODE
    ''' 1234 and then CSC 123 gives CONTTXN,20,AUTHCODE=1234;CSC=123 on either path.
    ''' </summary>
    Public Function SendString(ByVal objDevice As EposDatabase.cEFTDeviceRec) As String
        Dim szResult As String = String.Empty

        ' The Engage layout writes the comma before the parameters only when there are any, so an
        ' empty list gives CONTTXN,20.
        If objDevice.IsVerifoneEngage Then
            szResult = "CONTTXN," & CInt(m_eActionID)

            Dim objParam As cParam
            Dim i As Integer
            Dim szParams As String = String.Empty

            For i = 0 To m_arrParameters.Count - 1
                objParam = CType(m_arrParameters(i), cParam)

                szParams &= objParam.GetParamString
                ' The semicolon goes between parameters and never after the last one.
                If i <> m_arrParameters.Count - 1 Then szParams &= ";"
            Next
            If szParams.Length > 0 Then szResult &= "," & szParams
            szResult &= vbCrLf
        Else
            ' This layout always writes a comma after the action code, so an empty list gives
            ' CONTTXN,20, with a trailing comma.
            szResult = "CONTTXN," & CInt(m_eActionID) & ","

            Dim objParam As cParam
            Dim i As Integer
            Dim szParams As String = String.Empty

            For i = 0 To m_arrParameters.Count - 1
                objParam = CType(m_arrParameters(i), cParam)

                szParams &= objParam.GetParamString
                If i <> m_arrParameters.Count - 1 Then szParams &= ";"
            Next
            szResult &= szParams & vbCrLf
        End If

        Return szResult
    End Function

    ''' <summary>
    ''' The parameter list must exist before AddParameter or SendString runs, which is why it is
    ''' created here.
    ''' </summary>
    Public Sub New()
        m_arrParameters = New ArrayList
    End Sub
End Class
