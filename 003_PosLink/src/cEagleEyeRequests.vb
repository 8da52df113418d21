' Wraps a remote voucher and loyalty service for one till terminal, over two channels. The first
' is a form-posted XML interface at m_szBaseURL, signed with an SHA1 hash keyed by m_szPassword.
' The second is a JSON API under m_szPosConnectURL, whose requests carry client-id, hash and
' terminal headers built by MakeHeaders. The public calls build a request body, send it through
' the single m_objWebRequests client made in the constructor, and map the reply or error text into
' a result object whose m_bError flag the caller tests. Nested record classes decode JSON replies
' through cSimpleJSONRead by dotted paths, each Decode passing an extended path to its child
' records. Failed stamp and settle posts can be written to a pending customer file, in a form that
' the matching Send method accepts again.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposDatabase.cLog
Imports EposWebComms
Imports EposWebComms.cWebRequest

''' <summary>
''' Each instance is bound to one terminal record and one set of credentials, all held in private
''' fields that only the constructor assigns, so a configuration change needs a new instance.
''' </summary>
Public Class cEagleEyeRequests
    Implements IDisposable
    ''' <summary>
    ''' Supplies IPAddress and EcrNo for the XML source details, EcrNo for the X-CUSTOM-KEY-TERMINAL
    ''' header, and the Terminal of the web client.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    Private m_szAppPath As String
    ''' <summary>
    ''' Target of every XML form post, read through BaseURL so that Nothing becomes an empty string.
    ''' </summary>
    Private m_szBaseURL As String
    Private m_iTimeOut As Integer
    ''' <summary>
    ''' Sent as the X-CUSTOM-KEY-LOCATION header and given to the web client; MerchantId also falls
    ''' back to it when m_szMerchantID is empty.
    ''' </summary>
    Private m_szLocation As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' One web client shared by the XML and JSON paths; the constructor sets its location,
    ''' terminal, company code and timeout once.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest
    ''' <summary>
    ''' Log channel that every cLog.Log call in this class writes to, so payloads, headers and
    ''' replies all land in one log.
    ''' </summary>
    Private m_eLogId As eLogType = eLogType.eEagleEyeXML
    Private m_szUserName As String
    ''' <summary>
    ''' Used only as the key of CreateSHA1Hash over the XML payload; it is never placed in the
    ''' posted form fields themselves.
    ''' </summary>
    Private m_szPassword As String
    ''' <summary>
    ''' Empty means MerchantId returns m_szLocation instead.
    ''' </summary>
    Private m_szMerchantID As String = ""

    ''' <summary>
    ''' UsePosConnectAPI needs all three of these settings non-empty, while PosConnectSecretValid
    ''' looks only at the client id and the secret.
    ''' </summary>
    Private m_szPosConnectURL As String
    Private m_szPosConnectClientId As String
    ''' <summary>
    ''' Appended to the request path and body before SHA256 hashing in MakeConnectHash; the shown
    ''' code sends only the resulting hash, not this value.
    ''' </summary>
    Private m_szPosConnectSecret As String


    ''' <summary>
    ''' Filled by CheckVoucher on both channels; m_bDontReleaseLock is raised on the JSON path, on
    ''' connection errors, on an ERROR decision, on VU or VL codes and on an empty voucher code.
    ''' </summary>
    Public Class cCheckVoucherResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szData As String = ""
        ''' <summary>
        ''' Holds the raw reference text, while m_lAdjustMentNo holds the same text converted by
        ''' StringToLong.
        ''' </summary>
        Public m_szAdjustmentString As String = ""
        Public m_lAdjustMentNo As Long
        Public m_lType As Long
        Public m_lUsage As Long
        Public m_szTransNo As String = ""
        Public m_bDontReleaseLock As Boolean = False
        Public m_szResponseCode As String
        Public m_dBalance As Double
        ''' <summary>
        ''' True when the JSON API answered; m_szTransNo then holds the service's
        ''' AccountTransactionId rather than a till transaction number.
        ''' </summary>
        Public m_bPosConnectAPI As Boolean
    End Class

    ''' <summary>
    ''' Filled only by CheckGift, which always uses the XML channel; m_dBalance comes from the
    ''' discount-value attribute of the response item.
    ''' </summary>
    Public Class cCheckGiftResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szData As String = ""
        Public m_lType As Long
        Public m_lUsage As Long
        Public m_dBalance As Decimal
        Public m_szTransNo As String = ""
        Public m_bDontReleaseLock As Boolean = False
        Public m_szResponseCode As String = ""
    End Class

    ''' <summary>
    ''' Filled by SendEndTransactionJson; the stamp counters are totals over every STAMP account
    ''' transaction in the settle reply.
    ''' </summary>
    Public Class cEndLoyaltyTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szwalletTransactionId As String = ""
        Public m_szreference As String = ""
        ''' <summary>
        ''' Copied from the web result so a caller can tell a transport failure apart from a
        ''' rejection by the service.
        ''' </summary>
        Public m_bConnectionError As Boolean = False
        Public m_iStampsUsed As Integer
        Public m_iStampNewBalance As Integer

        Public m_eApiStatus As cTransItem.eApiStatus
    End Class

    ''' <summary>
    ''' One wallet account read by GetLoyaltyCustomer, and turned back into a redeem operation by
    ''' Json when EndLoyaltyTransaction settles the wallet.
    ''' </summary>
    Public Class accountsRec
        Public m_szAccountId As String = ""
        Public m_szWalletId As String = ""
        Public m_szStatus As String = ""
        Public m_szType As String = ""
        Public m_szOfferId As String = ""
        Public m_szOfferName As String = ""
        Public m_szPosReference As String = ""
        Public m_szEnrichmentType As String = ""
        Public m_lAvailableBalance As Long
        Public m_lAvailableRefund As Long
        Public m_dtFrom As Date
        Public m_dtTo As Date
        Public m_bAutoApply As Boolean

        ''' <summary>
        ''' Numeric form of the offer's posReference, and 0 when that text is empty.
        ''' GetLoyaltyCustomer keeps an account only when this is above 0, so posReference "125" is
        ''' kept as 125 and a blank one is dropped.
        ''' </summary>
        ReadOnly Property AdjustmentNo As Long
            Get
                If String.IsNullOrEmpty(m_szPosReference) = False Then
                    Return cUtilities.StringToLong(m_szPosReference)
                End If

                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Builds one operations element for the settle call: accountId, walletId and a fixed
        ''' operationType of "redeem". The fourth AddJSONField argument is True on each field
        ''' followed by another and False on the last.
        ''' </summary>
        ReadOnly Property Json As String
            Get
                Dim szJSON As New Text.StringBuilder("")
                szJSON.Append("{")
                szJSON.Append(cUtilities.AddJSONField("accountId", m_szAccountId, True, True))
                szJSON.Append(cUtilities.AddJSONField("walletId", m_szWalletId, True, True))
                szJSON.Append(cUtilities.AddJSONField("operationType", "redeem", True, False))
                szJSON.Append("}")
                Return szJSON.ToString

            End Get
        End Property
    End Class

    ''' <summary>
    ''' Result of GetLoyaltyCustomer; m_szReference holds the GUID sent to wallet/open, which
    ''' EndLoyaltyTransaction needs as a non-empty reference.
    ''' </summary>
    Public Class cGetLoyaltyCustomerResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szReference As String = ""
        Public m_szwalletId As String = ""
        Public m_szIdentityId As String = ""
        Public m_szName As String = ""
        Public m_szStatus As String = ""
        ''' <summary>
        ''' Holds only accounts whose AdjustmentNo is positive, so a caller can redeem each one by
        ''' number.
        ''' </summary>
        Public m_arrAccounts As New List(Of accountsRec)
        ''' <summary>
        ''' Sum of the available balances of every COUPON_STAMP_CARD account, including stamp cards
        ''' left out of m_arrAccounts.
        ''' </summary>
        Public m_iStampBalance As Integer = 0

        ''' <summary>
        ''' Returns an empty string rather than Nothing when the wallet had no friendly name.
        ''' </summary>
        ReadOnly Property Description As String
            Get
                If String.IsNullOrEmpty(m_szName) = False Then
                    Return m_szName
                End If

                Return String.Empty
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Result of AccountVerify: m_szResponseCode is "OK" on success, or the service's error code on
    ''' failure, and the decoded transaction feeds CheckVoucher's status and type checks.
    ''' </summary>
    Public Class cAccountVerifyResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_szResponseCode As String = ""
        Public m_objAccountTransaction As New AccountTransactionRec
    End Class

    ''' <summary>
    ''' Result of SendIssueStampJson; m_szErrorCode is filled only when the error reply lacks
    ''' error.description and the errorCode/errorMessage shape is read instead.
    ''' </summary>
    Public Class cIssueStampResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_bConnectionError As Boolean
        Public m_szErrorCode As String = ""

        Public m_objAccountTransaction As New AccountTransactionRec
        Public m_iStampsUsed As Integer
        Public m_iStampNewBalance As Integer

        Public m_eApiStatus As cTransItem.eApiStatus

        ''' <summary>
        ''' Balance after minus balance before; for example 3 before and 4 after gives 1, and the
        ''' result is negative if the balance fell.
        ''' </summary>
        ReadOnly Property StampsGained As Long
            Get
                Return m_objAccountTransaction.BalancesAfter.m_lavailable - m_objAccountTransaction.BalancesBefore.m_lavailable
            End Get
        End Property

    End Class
    ''' <summary>
    ''' Available and refundable counts of one account, taken at one point of a transaction.
    ''' </summary>
    Public Class BalanceRec
        Public m_lavailable As Long
        Public m_lrefundable As Long

        ''' <summary>
        ''' An empty root reads top-level keys; otherwise a dot is added, so root "x.balancesAfter"
        ''' reads "x.balancesAfter.available".
        ''' </summary>
        Public Sub Decode(objDecoder As cSimpleJSONRead, szRoot As String)
            If szRoot.Length > 0 Then
                szRoot = szRoot & "."
            End If

            m_lavailable = objDecoder.GetLong(szRoot & "available")
            m_lrefundable = objDecoder.GetLong(szRoot & "refundable")
        End Sub
    End Class

    ''' <summary>
    ''' One account movement from a JSON API reply; the nested account and both balance snapshots
    ''' are created up front so Decode can fill them without null checks.
    ''' </summary>
    Public Class AccountTransactionRec
        Public AccountTransactionId As String = ""
        Public ParentAccountTransactionId As String = ""
        Public AccountId As String = ""
        Public Account As AccountRec = New AccountRec
        Public BalancesBefore As BalanceRec = New BalanceRec
        Public BalancesAfter As BalanceRec = New BalanceRec
        Public [Event] As String = ""
        Public Value As Long
        Public Source As Long


        ''' <summary>
        ''' Drop in the available balance, floored at 0. For example, 5 before and 3 after gives 2,
        ''' while 3 before and 4 after, a gain, gives 0.
        ''' </summary>
        ReadOnly Property Used As Integer
            Get
                Dim lUsed As Long = BalancesBefore.m_lavailable - BalancesAfter.m_lavailable
                If lUsed < 0 Then lUsed = 0
                Return lUsed
            End Get
        End Property

        ''' <summary>
        ''' Reads this record's scalar fields, then hands the dotted root on to its child records so
        ''' the paths chain. Root "accountTransaction", for example, ends at
        ''' "accountTransaction.account.enriched.reward.PosReference".
        ''' </summary>
        Public Sub Decode(objDecoder As cSimpleJSONRead, szRoot As String)
            If szRoot.Length > 0 Then
                szRoot = szRoot & "."
            End If

            AccountTransactionId = objDecoder.GetString(szRoot & "AccountTransactionId")
            ParentAccountTransactionId = objDecoder.GetString(szRoot & "ParentAccountTransactionId")
            AccountId = objDecoder.GetString(szRoot & "AccountId")
            [Event] = objDecoder.GetString(szRoot & "event")
            Value = objDecoder.GetLong(szRoot & "value")
            Source = objDecoder.GetLong(szRoot & "source")

            ' Each child adds its own dot, so the already-dotted root passes through unchanged
            ' apart from the child key.
            BalancesBefore.Decode(objDecoder, szRoot & "balancesBefore")
            BalancesAfter.Decode(objDecoder, szRoot & "balancesAfter")
            Account.Decode(objDecoder, szRoot & "account")

        End Sub

    End Class

    ''' <summary>
    ''' One wallet movement from the settle reply, decoded with the same dotted-path scheme as
    ''' AccountTransactionRec.
    ''' </summary>
    Public Class WalletTransactionRec
        Public walletTransactionId As String = ""
        Public parentWalletTransactionId As String = ""
        Public walletId As String = ""
        Public Account As AccountRec = New AccountRec

        Public Sub Decode(objDecoder As cSimpleJSONRead, szRoot As String)
            If szRoot.Length > 0 Then
                szRoot = szRoot & "."
            End If

            walletTransactionId = objDecoder.GetString(szRoot & "walletTransactionId")
            parentWalletTransactionId = objDecoder.GetString(szRoot & "parentWalletTransactionId")
            walletId = objDecoder.GetString(szRoot & "walletId")
            Account.Decode(objDecoder, szRoot & "account")

        End Sub

    End Class


    ''' <summary>
    ''' Reward attached to an account; CheckVoucher converts its PosReference into the adjustment
    ''' number.
    ''' </summary>
    Public Class RewardRec
        Public OfferId As String = ""
        Public OfferName As String = ""
        Public PosReference As String = ""

        Public Sub Decode(objDecoder As cSimpleJSONRead, szRoot As String)
            If szRoot.Length > 0 Then
                szRoot = szRoot & "."
            End If

            OfferId = objDecoder.GetString(szRoot & "OfferId")
            OfferName = objDecoder.GetString(szRoot & "OfferName")
            PosReference = objDecoder.GetString(szRoot & "PosReference")

        End Sub

    End Class

    ''' <summary>
    ''' Campaign data that enriches an account; its Reward is decoded one level deeper under
    ''' "reward".
    ''' </summary>
    Public Class EnrichedRec
        Public Token As String = ""
        Public EnrichmentType As String = ""
        Public CampaignName As String = ""
        Public CampaignReference As String = ""
        Public Reward As RewardRec = New RewardRec

        Public Sub Decode(objDecoder As cSimpleJSONRead, szRoot As String)
            If szRoot.Length > 0 Then
                szRoot = szRoot & "."
            End If

            Token = objDecoder.GetString(szRoot & "Token")
            EnrichmentType = objDecoder.GetString(szRoot & "EnrichmentType")
            CampaignName = objDecoder.GetString(szRoot & "CampaignName")
            CampaignReference = objDecoder.GetString(szRoot & "CampaignReference")
            Reward.Decode(objDecoder, szRoot & "reward")

        End Sub

    End Class


    ''' <summary>
    ''' Account details inside a transaction; CheckVoucher tests Status against the expected state
    ''' and Type against "ECOUPON".
    ''' </summary>
    Public Class AccountRec
        Public AccountId As String = ""
        Public WalletId As String = ""
        Public CampaignId As String = ""
        Public [Type] As String = ""
        Public ClientType As String = ""
        Public Status As String = ""
        Public State As String = ""

        Public Enriched As EnrichedRec = New EnrichedRec

        Public Sub Decode(objDecoder As cSimpleJSONRead, szRoot As String)
            If szRoot.Length > 0 Then
                szRoot = szRoot & "."
            End If

            AccountId = objDecoder.GetString(szRoot & "AccountId")
            WalletId = objDecoder.GetString(szRoot & "WalletId")
            CampaignId = objDecoder.GetString(szRoot & "CampaignId")
            [Type] = objDecoder.GetString(szRoot & "Type")
            ClientType = objDecoder.GetString(szRoot & "ClientType")
            Status = objDecoder.GetString(szRoot & "Status")
            State = objDecoder.GetString(szRoot & "State")

            Enriched.Decode(objDecoder, szRoot & "enriched")

        End Sub

    End Class
    ''' <summary>The voucher types the till handles: 8, a cashback voucher (the ECOUPON path sets it).</summary>
    Public Enum eNumDiscountType
        eCashback = 8
    End Enum

    ''' <summary>
    ''' Mapped to XML text by GetTransacionType; CheckVoucher sends eCoupon and CheckGift sends
    ''' eStoredValue.
    ''' </summary>
    Public Enum eNumTransactionType
        eUnknown
        eStoredValue
        eCoupon
        eAccount
    End Enum

    ''' <summary>
    ''' Besides naming the XML message type, these values select the endpoint in AccountVerify,
    ''' which accepts only eVerify, eVerifyLocked and eUNLOCK.
    ''' </summary>
    Public Enum eNumMessageType
        eUnknown
        eRedeem
        eVerify
        eVerifyLocked
        eREFUND
        eVERIFYLOCKEDREFUND
        eUNLOCK
    End Enum

    ''' <summary>
    ''' CheckVoucher and CheckGift derive this from the keyboard-wedge reader type; keyed customer
    ''' entry is never chosen there.
    ''' </summary>
    Public Enum eNumEntryType
        eUnknown
        eKeyedCustomer
        eKeyedOperator
        eScanned
        eNFC
    End Enum

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then

            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Guards Dispose(Boolean), which sets it to True on every call.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' Gives callers and the XML posts an empty string when no base URL was configured.
    ''' </summary>
    ReadOnly Property BaseURL As String
        Get
            Return If(m_szBaseURL Is Nothing, String.Empty, m_szBaseURL)
        End Get
    End Property
    ''' <summary>
    ''' Any value outside the listed members falls to "UNKNOWN", the same text as eUnknown.
    ''' </summary>
    Private Function GetTransacionType(eType As eNumTransactionType) As String
        Select Case eType
            Case eNumTransactionType.eUnknown
                Return "UNKNOWN"
            Case eNumTransactionType.eAccount
                Return "ACCOUNT"
            Case eNumTransactionType.eCoupon
                Return "COUPON"
            Case eNumTransactionType.eStoredValue
                Return "STOREDVALUE"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function

    ''' <summary>
    ''' Text for ee-message-type; by this point CheckVoucher may already have turned eVerifyLocked
    ''' into eVERIFYLOCKEDREFUND for a refund.
    ''' </summary>
    Private Function GetMessageType(eType As eNumMessageType) As String
        Select Case eType
            Case eNumMessageType.eUnknown
                Return "UNKNOWN"
            Case eNumMessageType.eRedeem
                Return "REDEEM"
            Case eNumMessageType.eVerify
                Return "VERIFY"
            Case eNumMessageType.eVerifyLocked
                Return "VERIFYLOCKED"
            Case eNumMessageType.eREFUND
                Return "REFUND"
            Case eNumMessageType.eVERIFYLOCKEDREFUND
                Return "VERIFYLOCKEDREFUND"
            Case eNumMessageType.eUNLOCK
                Return "UNLOCK"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function

    ''' <summary>
    ''' Text for ee-entry-type; the order of cases differs from the enum, but each member maps to
    ''' its own string.
    ''' </summary>
    Private Function GetEntryType(eEntryType As eNumEntryType) As String
        Select Case eEntryType
            Case eNumEntryType.eUnknown
                Return "UNKNOWN"
            Case eNumEntryType.eKeyedCustomer
                Return "KEYEDCUSTOMER"
            Case eNumEntryType.eKeyedOperator
                Return "KEYEDOPERATOR"
            Case eNumEntryType.eNFC
                Return "NFC"
            Case eNumEntryType.eScanned
                Return "SCANNED"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function
    ''' <summary>
    ''' Appends the message-details block and the source-details block to szXML in place, through
    ''' ByRef. The caller must open &lt;ee-voucher&gt; first and append ee-request afterwards,
    ''' because both blocks sit between those two.
    ''' </summary>
    Public Sub CreateXMLHeader(ByRef szXML As String, ByRef objCurrentClerk As cClerkRec, eEntryType As eNumEntryType, eTransType As eNumTransactionType, eMsgType As eNumMessageType)
        szXML = szXML & "<ee-message-details>"
        szXML = szXML & "  <ee-handler>DirectXML</ee-handler>"
        szXML = szXML & "  <ee-transaction-type>" & GetTransacionType(eTransType) & "</ee-transaction-type>"
        szXML = szXML & "  <ee-message-type>" & GetMessageType(eMsgType) & "</ee-message-type>"
        szXML = szXML & "  <ee-entry-type>" & GetEntryType(eEntryType) & "</ee-entry-type>"
        szXML = szXML & "</ee-message-details>"

        szXML = szXML & "<ee-source-details>"
        szXML = szXML & "  <ee-originator-ip>" & m_objThisEcr.IPAddress & "</ee-originator-ip>"
        ' With no current clerk the staff-id element is left out entirely, rather than sent empty.
        If Not objCurrentClerk Is Nothing Then
            szXML = szXML & "  <ee-staff-id>" & objCurrentClerk.ClerkID & "</ee-staff-id>"
        End If
        szXML = szXML & "  <ee-terminal-id>" & m_objThisEcr.EcrNo & "</ee-terminal-id>"
        szXML = szXML & "  <ee-platform-type>POS</ee-platform-type>"
        szXML = szXML & "  <ee-merchant-id>" & MerchantId & "</ee-merchant-id>"
        szXML = szXML & "  <ee-username>" + m_szUserName + "</ee-username>"
        szXML = szXML & "</ee-source-details>"
    End Sub
    ''' <summary>
    ''' Merchant identity for both channels: m_szMerchantID when set, otherwise m_szLocation, so an
    ''' empty merchant id with location "L1" yields "L1". The JSON calls send it as
    ''' location.incomingIdentifier.
    ''' </summary>
    Private ReadOnly Property MerchantId() As String
        Get
            Dim szMerchId As String
            If m_szMerchantID.Length = 0 Then
                szMerchId = m_szLocation
            Else
                szMerchId = m_szMerchantID
            End If
            Return szMerchId
        End Get
    End Property
    ''' <summary>
    ''' Switch that CheckVoucher and GetLoyaltyCustomer use to choose the JSON API over the XML
    ''' post; the URL, client id and secret must all be non-empty.
    ''' </summary>
    Public Function UsePosConnectAPI() As Boolean
        If m_szPosConnectURL.Length > 0 AndAlso m_szPosConnectClientId.Length > 0 AndAlso m_szPosConnectSecret.Length > 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Settles a wallet opened by GetLoyaltyCustomer, optionally redeeming the given accounts, and
    ''' reports the basket summary.
    ''' </summary>
    Public Function EndLoyaltyTransaction(szwalletId As String, reference As String, arrAccounts As List(Of accountsRec), objTotals As cGetTotalsResult) As cEndLoyaltyTransactionResult
        Dim objResult As New cEndLoyaltyTransactionResult
        ' With an empty wallet id or reference nothing is sent, and the blank result comes back
        ' with m_bError still False.
        If szwalletId.Length > 0 AndAlso reference.Length > 0 Then
            Dim szRequestBody As New Text.StringBuilder("")
            szRequestBody.Append("{")
            szRequestBody.Append(cUtilities.AddJSONField("reference", reference, True, True))
            szRequestBody.Append(cUtilities.AddJSONField("walletId", szwalletId, True, True))
            szRequestBody.Append(cUtilities.AddJSONField("mode", "ACTIVE", True, True))
            szRequestBody.Append(cUtilities.AddJSONStartObject("location"))
            szRequestBody.Append(cUtilities.AddJSONField("incomingIdentifier", MerchantId, True, False))
            szRequestBody.Append(cUtilities.AddJSONEndObject(True))
            ' The operations array is written only when accounts are supplied, their Json objects
            ' joined by commas; two accounts give [{...},{...}].
            If Not arrAccounts Is Nothing AndAlso arrAccounts.Count > 0 Then
                Dim szOperations As String = ""
                szRequestBody.Append(cUtilities.AddJSONStartArray("operations"))
                For Each acc In arrAccounts
                    If szOperations.Length > 0 Then szOperations = szOperations & ","
                    szOperations = szOperations & acc.Json
                Next
                szRequestBody.Append(szOperations)
                szRequestBody.Append(cUtilities.AddJSONEndArray(True))
            End If
            ' The basket and summary objects are always present; without totals, summary is an
            ' empty object.
            szRequestBody.Append(cUtilities.AddJSONStartObject("basket"))
            szRequestBody.Append(cUtilities.AddJSONField("type", "STANDARD", True, True))
            szRequestBody.Append(cUtilities.AddJSONStartObject("summary"))
            If objTotals IsNot Nothing Then
                ' Both totals pass False as the third argument, as the other numeric and boolean
                ' fields do, while text fields pass True.
                szRequestBody.Append(cUtilities.AddJSONField("totalItems", objTotals.m_lPluCount, False, True))
                szRequestBody.Append(cUtilities.AddJSONField("totalBasketValue", objTotals.m_dSaleTotal, False, False))
            End If
            szRequestBody.Append(cUtilities.AddJSONEndObject(False))
            szRequestBody.Append(cUtilities.AddJSONEndObject(False))
            szRequestBody.Append("}")

            ' bSaveIfFailed is True here, so a failed settle is written to the pending customer
            ' file.
            objResult = SendEndTransactionJson(szRequestBody.ToString, True)
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Posts a settle body, taken whole, to wallet/settle. The same text is written to the pending
    ''' file on failure, so a saved line can be passed back unchanged. A successful reply yields
    ''' stamp totals from each STAMP account transaction.
    ''' </summary>
    Public Function SendEndTransactionJson(szBody As String, bSaveIfFailed As Boolean) As cEndLoyaltyTransactionResult
        Dim objResult As New cEndLoyaltyTransactionResult


        ' Only the client id and the secret are checked here; an empty secret or client id gives
        ' the error result below without any request.
        If PosConnectSecretValid() = True Then
            Dim szUrl As String = MakePosConnectURL("/connect/wallet/settle")
            ' Headers are built from the exact body string that is posted, because the auth hash
            ' covers the request path and this body.
            Dim objHeaders As cHeaderInfo = MakeHeaders(szUrl, szBody)
            Dim objWebResult = DoPostRequest(szUrl, objHeaders, szBody)

            ' The error reply is read as JSON, and only its errorMessage field becomes the error
            ' text.
            If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                Dim objErrorReader As New cSimpleJSONRead(objWebResult.m_szError)

                objResult.m_bError = True
                objResult.m_szError = objErrorReader.GetString("errorMessage")
                objResult.m_bConnectionError = objWebResult.m_bConnectError
                ' On a save, a file-writer failure overwrites m_szError with the writer's
                ' LastError, and m_bError stays True either way.
                If bSaveIfFailed = True Then
                    ' Pending customer file for this business date and terminal, with the tag
                    ' "set" keeping settle bodies apart from "stamp" bodies.
                    Dim objFileWriter As New cSalesFileWriter(cSalesFileWriter.eNumType.eCustomerFilesPending, gblOptions.szAppPath, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "set")

                    If objFileWriter.OpenFile() = True Then
                        If objFileWriter.WriteLine(szBody.ToString) = False Then
                            objResult.m_bError = True
                            objResult.m_szError = objFileWriter.LastError
                        End If
                    Else
                        objResult.m_bError = True
                        objResult.m_szError = objFileWriter.LastError
                    End If
                    ' Called whether or not OpenFile succeeded.
                    objFileWriter.CloseFile()
                End If
            Else
                Dim objDataReader As New cSimpleJSONRead(objWebResult.m_szData)

                ' ArrayFields gives the path of each array element, which is then used as the
                ' Decode root for that element.
                Dim objTransactions = objDataReader.GetValue("walletTransactions")

                If objTransactions IsNot Nothing Then
                    For Each szTransaction As String In objTransactions.ArrayFields
                        Dim objTransRec As New WalletTransactionRec

                        objTransRec.Decode(objDataReader, szTransaction)

                    Next
                End If

                Dim objAccounts = objDataReader.GetValue("accountTransactions")

                If objAccounts IsNot Nothing Then
                    ' Totals run over every STAMP account transaction; for example, two such
                    ' transactions using 2 and 1 stamps give m_iStampsUsed 3, and their
                    ' after-balances are added together the same way.
                    For Each szAccount As String In objAccounts.ArrayFields
                        Dim objAccRec As New AccountTransactionRec

                        objAccRec.Decode(objDataReader, szAccount)

                        If objAccRec.Event = "STAMP" Then
                            objResult.m_iStampsUsed += objAccRec.Used
                            objResult.m_iStampNewBalance += objAccRec.BalancesAfter.m_lavailable
                            ' The settled status is set only when at least one STAMP transaction
                            ' was present; otherwise m_eApiStatus keeps its default.
                            objResult.m_eApiStatus = cTransItem.eApiStatus.eSettled
                        End If
                    Next
                End If

            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("invalid Url")
        End If

        Return objResult

    End Function
    ''' <summary>
    ''' Takes the envelope that IssueStamp builds, {headers:{X-CUSTOM-KEY-TRANSNO},
    ''' json:{location,token}}, rebuilds the inner JSON, and posts it to account/stamp. The
    ''' transaction number goes as an extra header. The whole envelope is saved on failure, so a
    ''' resend carries the same number.
    ''' </summary>
    Public Function SendIssueStampJson(szFullBody As String, bSaveIfFailed As Boolean) As cIssueStampResult

        Dim objResult As New cIssueStampResult

        If PosConnectSecretValid() Then

            Dim szUrl As String = MakePosConnectURL("/connect/account/stamp")
            Dim objBodyReader As New cSimpleJSONRead(szFullBody)

            ' Paths are read from the envelope, not from the body that gets posted.
            Dim lTransNo As Long = objBodyReader.GetLong("headers.X-CUSTOM-KEY-TRANSNO")
            Dim szIncomingIdentifier As String = objBodyReader.GetString("json.location.incomingIdentifier")
            Dim szToken As String = objBodyReader.GetString("json.token")

            ' Rebuilt with location first and token second, the same shape AccountVerify posts.
            Dim szjsonBody As New Text.StringBuilder()
            szjsonBody.Append("{")
            szjsonBody.Append(cUtilities.AddJSONStartObject("location"))
            szjsonBody.Append(cUtilities.AddJSONField("incomingIdentifier", szIncomingIdentifier, True, False))
            szjsonBody.Append(cUtilities.AddJSONEndObject(True))
            szjsonBody.Append(cUtilities.AddJSONField("token", szToken, True, False))
            szjsonBody.Append("}")

            ' The hash is computed over the rebuilt inner body; X-CUSTOM-KEY-TRANSNO is added
            ' afterwards, so it is not part of the hash input.
            Dim objHeaders As cHeaderInfo = MakeHeaders(szUrl, szjsonBody.ToString)
            objHeaders.AddHeader("X-CUSTOM-KEY-TRANSNO", lTransNo)
            Dim objWebResult As cWebRequest.cWebRequestResult = DoPostRequest(szUrl, objHeaders, szjsonBody.ToString)

            If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                Dim objErrorReader As New cSimpleJSONRead(objWebResult.m_szError)
                objResult.m_bError = True
                objResult.m_bConnectionError = objWebResult.m_bConnectError
                ' Two error shapes are handled: error.description first, then errorCode and
                ' errorMessage when that description is empty.
                objResult.m_szError = objErrorReader.GetString("error.description")

                If String.IsNullOrEmpty(objResult.m_szError) Then
                    objResult.m_szErrorCode = objErrorReader.GetString("errorCode")
                    objResult.m_szError = objErrorReader.GetString("errorMessage")
                End If

                If bSaveIfFailed = True Then
                    Dim objFileWriter As New cSalesFileWriter(cSalesFileWriter.eNumType.eCustomerFilesPending, gblOptions.szAppPath, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "stamp")

                    If objFileWriter.OpenFile() = True Then
                        ' Writes the full envelope, not the posted body, because
                        ' SendIssueStampJson must be able to read the headers section again.
                        If objFileWriter.WriteLine(szFullBody) = False Then
                            objResult.m_bError = True
                            objResult.m_szError = objFileWriter.LastError
                        End If
                    Else
                        objResult.m_bError = True
                        objResult.m_szError = objFileWriter.LastError
                    End If
                    objFileWriter.CloseFile()
                End If
            Else
                Dim objDataReader As New cSimpleJSONRead(objWebResult.m_szData)

                ' A stamp reply carries a single accountTransaction object, decoded from that
                ' root.
                objResult.m_objAccountTransaction.Decode(objDataReader, "accountTransaction")

                ' Used counts only a drop in balance, so a gain from 3 to 4 gives m_iStampsUsed 0
                ' and m_iStampNewBalance 4, and the gain shows in StampsGained as 1.
                If objResult.m_objAccountTransaction.Event = "STAMP" Then
                    objResult.m_iStampsUsed += objResult.m_objAccountTransaction.Used
                    objResult.m_iStampNewBalance += objResult.m_objAccountTransaction.BalancesAfter.m_lavailable
                    objResult.m_eApiStatus = cTransItem.eApiStatus.eSettled
                End If
            End If

        Else
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("invalid Url")
        End If
        Return objResult
    End Function


    ''' <summary>
    ''' Opens the customer's wallet on the JSON API by identity value, optionally locking it, and
    ''' lists the redeemable accounts along with the stamp-card balance.
    ''' </summary>
    Public Function GetLoyaltyCustomer(szCustomerCode As String, bLock As Boolean) As cGetLoyaltyCustomerResult
        Dim objResult As New cGetLoyaltyCustomerResult

        If szCustomerCode.Length > 0 Then
            If UsePosConnectAPI() = True Then
                ' The GUID is generated before the request and stays in the result even when the
                ' call fails.
                objResult.m_szReference = Guid.NewGuid.ToString

                Dim szUrl As String = MakePosConnectURL("/connect/wallet/open")


                Dim szBody As New Text.StringBuilder("")
                szBody.Append("{")
                szBody.Append(cUtilities.AddJSONStartObject("identity"))
                szBody.Append(cUtilities.AddJSONField("identityValue", szCustomerCode, True, False))
                szBody.Append(cUtilities.AddJSONEndObject(True))
                szBody.Append(cUtilities.AddJSONField("reference", objResult.m_szReference, True, True))

                szBody.Append(cUtilities.AddJSONStartObject("location"))
                szBody.Append(cUtilities.AddJSONField("incomingIdentifier", MerchantId, True, False))
                szBody.Append(cUtilities.AddJSONEndObject(True))

                ' Sent as an unquoted boolean, taken straight from the caller's bLock.
                szBody.Append(cUtilities.AddJSONField("lock", bLock, False, True))
                ' An empty basket object is sent with the open request.
                szBody.Append(cUtilities.AddJSONStartObject("basket"))

                szBody.Append(cUtilities.AddJSONEndObject(False))

                szBody.Append("}")

                ' An empty URL and a failed credential check each take their own error branch
                ' below.
                If szUrl.Length > 0 Then
                    If Me.PosConnectSecretValid() = True Then
                        Dim objHeaders As cHeaderInfo = MakeHeaders(szUrl, szBody.ToString)
                        Dim objWebResult As cWebRequest.cWebRequestResult

                        objWebResult = DoPostRequest(szUrl, objHeaders, szBody.ToString)

                        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                            Dim objErrorReader As New cSimpleJSONRead(objWebResult.m_szError)

                            objResult.m_bError = True
                            objResult.m_szError = objErrorReader.GetString("errorMessage")
                        Else
                            Dim objDataReader As New cSimpleJSONRead(objWebResult.m_szData)

                            ' Wallet id and identity id come from the identity object, and the
                            ' name and status from the wallet object.
                            objResult.m_szwalletId = objDataReader.GetString("identity.walletId")
                            objResult.m_szIdentityId = objDataReader.GetString("identity.identityId")
                            objResult.m_szName = objDataReader.GetString("wallet.friendlyName")
                            objResult.m_szStatus = objDataReader.GetString("wallet.status")
                            Dim objAccounts = objDataReader.GetValue("accounts")

                            If objAccounts IsNot Nothing Then
                                ' Each account element is read field by field by path, rather than
                                ' through AccountRec, because these keys differ, for example
                                ' "accountId" and "enriched.reward.posReference".
                                For Each szAccount As String In objAccounts.ArrayFields
                                    Dim objAcc As New accountsRec
                                    objAcc.m_szType = objDataReader.GetString(szAccount & ".type")
                                    objAcc.m_szStatus = objDataReader.GetString(szAccount & ".status")
                                    objAcc.m_szOfferId = objDataReader.GetString(szAccount & ".enriched.reward.offerId")
                                    objAcc.m_szOfferName = objDataReader.GetString(szAccount & ".enriched.reward.offerName")
                                    objAcc.m_szPosReference = objDataReader.GetString(szAccount & ".enriched.reward.posReference")
                                    objAcc.m_szEnrichmentType = objDataReader.GetString(szAccount & ".enriched.enrichmentType")
                                    objAcc.m_szAccountId = objDataReader.GetString(szAccount & ".accountId")
                                    objAcc.m_szWalletId = objDataReader.GetString(szAccount & ".walletId")
                                    objAcc.m_lAvailableBalance = objDataReader.GetLong(szAccount & ".balances.available")
                                    objAcc.m_lAvailableRefund = objDataReader.GetLong(szAccount & ".balances.refundable")
                                    objAcc.m_dtFrom = objDataReader.GetDate(szAccount & ".dates.start")
                                    objAcc.m_dtTo = objDataReader.GetDate(szAccount & ".dates.end")

                                    ' Stamp cards are flagged for automatic application, and their
                                    ' balance is counted before the AdjustmentNo filter below.
                                    If objAcc.m_szType = "COUPON_STAMP_CARD" Then
                                        objAcc.m_bAutoApply = True
                                        objResult.m_iStampBalance += objAcc.m_lAvailableBalance
                                    End If

                                    ' Accounts without a positive posReference number are dropped;
                                    ' for example, a stamp card with a blank posReference adds to
                                    ' m_iStampBalance but is not listed.
                                    If objAcc.AdjustmentNo > 0 Then
                                        objResult.m_arrAccounts.Add(objAcc)
                                    End If

                                Next
                            End If
                        End If

                    Else
                        objResult.m_bError = True
                        objResult.m_szError = cUsrTxt.Txt("invalid Url")
                    End If
                Else
                    objResult.m_bError = True
                    objResult.m_szError = cUsrTxt.Txt("Invalid PosConnect API Credentials")
                End If

            Else
                objResult.m_bError = True
                objResult.m_szError = cUsrTxt.Txt("Invalid PosConnect API Credentials")
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("No Customer Code")
        End If
        Return objResult
    End Function


    ''' <summary>
    ''' Checks a voucher code through the JSON API when UsePosConnectAPI is true, and otherwise
    ''' through the XML post. Adjustment number, type, usage and transaction number are returned on
    ''' success, and m_bDontReleaseLock is set whenever the caller must not release the lock.
    ''' </summary>
    Public Function CheckVoucher(szVoucherCode As String, ByRef objCurrentClerk As cClerkRec, eReaderType As cKeyboardWedge.ReaderTypes, eMsgType As eNumMessageType, szTransID As String, bRefund As Boolean, szBaseCurrency As String) As cCheckVoucherResult
        Dim objResult As New cCheckVoucherResult
        Dim szXML As String

        objResult.m_szError = String.Empty
        objResult.m_bError = False
        objResult.m_szData = String.Empty
        objResult.m_szResponseCode = String.Empty


        If szVoucherCode.Length > 0 Then
            Dim eEntryType As eNumEntryType = eNumEntryType.eKeyedOperator
            Dim objControl As cControl
            Dim objResponse As cWebRequest.cWebRequestResult
            Dim szDataToSend As String
            Dim szDate As String
            Dim objCC As cCurrencylist
            Dim lCurrencycode As Integer
            Dim szPOSTUrl As String

            ' Barcode and NFC readers map to their own entry types; every other reader keeps
            ' eKeyedOperator.
            Select Case eReaderType
                Case cKeyboardWedge.ReaderTypes.eBarCode
                    eEntryType = eNumEntryType.eScanned
                Case cKeyboardWedge.ReaderTypes.eCardReaderNFC
                    eEntryType = eNumEntryType.eNFC
            End Select

            ' This path does not use bRefund, szTransID, szBaseCurrency or the clerk, and it
            ' always sets m_bDontReleaseLock.
            If UsePosConnectAPI() = True Then

                objResult.m_bPosConnectAPI = True
                objResult.m_bDontReleaseLock = True
                Dim objResp As cAccountVerifyResult = AccountVerify(szVoucherCode, eMsgType)

                If objResp.m_bError = False Then
                    'check that it is in correct state
                    Dim szStatus As String = ""
                    ' ACTIVE, USED, INIT, REFUNDED, VOIDED
                    Select Case eMsgType
                        ' eVerifyLocked posts to the redeem endpoint, so the account is expected
                        ' back as USED; eVerify, and any other type, expects ACTIVE.
                        Case eNumMessageType.eVerify
                            szStatus = "ACTIVE"
                        Case eNumMessageType.eVerifyLocked
                            szStatus = "USED"
                        Case Else
                            szStatus = "ACTIVE"
                    End Select
                    ' Status is checked before type, so an account in the wrong state reports the
                    ' status message even when it is also not an ECOUPON.
                    If objResp.m_objAccountTransaction.Account.Status <> szStatus Then
                        objResult.m_bError = True
                        objResult.m_szError = cUsrTxt.Txt("Account Not " + szStatus)
                        objResult.m_bDontReleaseLock = True
                    ElseIf objResp.m_objAccountTransaction.Account.Type <> "ECOUPON" Then
                        objResult.m_bError = True
                        objResult.m_szError = cUsrTxt.Txt("Voucher Is Not ECOUPON Type")
                    Else
                        ' The adjustment comes from the reward's PosReference, while usage 1 and
                        ' type 8 are fixed here; 8 is the value of eNumDiscountType.eCashback.
                        objResult.m_szAdjustmentString = objResp.m_objAccountTransaction.Account.Enriched.Reward.PosReference
                        objResult.m_lAdjustMentNo = cUtilities.StringToLong(objResult.m_szAdjustmentString)
                        objResult.m_lUsage = 1
                        objResult.m_lType = 8
                        objResult.m_szTransNo = objResp.m_objAccountTransaction.AccountTransactionId
                    End If
                Else
                    objResult.m_bError = True
                    objResult.m_szError = objResp.m_szError
                    objResult.m_bDontReleaseLock = True
                End If

            Else

                ' Only eVerifyLocked is changed by a refund; every other message type is sent
                ' unchanged.
                If bRefund = True Then
                    Select Case eMsgType
                        Case eNumMessageType.eVerifyLocked
                            eMsgType = eNumMessageType.eVERIFYLOCKEDREFUND

                    End Select
                End If
                objControl = New cControl
                szXML = String.Empty
                ' A new id comes from the control counter only when the caller passes none, so a
                ' retry with the same id reuses it.
                If szTransID.Length = 0 Then
                    objResult.m_szTransNo = objControl.NextNumber(cControl.ControlTypes.eTransactionId)
                Else
                    objResult.m_szTransNo = szTransID
                End If

                ' Local time as year-month-day hours:minutes:seconds, each part zero-padded to two
                ' digits, so month 3 becomes "03".
                szDate = Date.Now.Year & "-" & Date.Now.Month.ToString.PadLeft(2, "0"c) & "-" & Date.Now.Day.ToString.PadLeft(2, "0"c) & " " & Date.Now.Hour.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.PadLeft(2, "0"c)

                szXML = szXML & "<ee-voucher>"

                ' Header blocks must follow <ee-voucher> and come before <ee-request>.
                CreateXMLHeader(szXML, objCurrentClerk, eEntryType, eNumTransactionType.eCoupon, eMsgType)

                Dim objCT As New cCurrency
                ' Fixed default numeric code, kept when szBaseCurrency is empty or not found; the
                ' same number goes into both the country and the currency elements.
                lCurrencycode = 826
                If szBaseCurrency.Length > 0 Then
                    objCC = objCT.GetCurrencyObject(szBaseCurrency)

                    If objCC IsNot Nothing Then
                        lCurrencycode = objCC.NumericCode
                    End If
                End If

                szXML = szXML & "<ee-request>"
                ' Expiry, amount and basket total are sent as empty elements for a voucher check,
                ' unlike CheckGift, which sends an amount.
                szXML = szXML & " <ee-expiry-date />"
                szXML = szXML & " <ee-transaction-amount/>"
                szXML = szXML & " <ee-basket-total/>"
                szXML = szXML & " <ee-transaction-time>" & szDate & "</ee-transaction-time>"
                szXML = szXML & " <ee-transaction-country>" & lCurrencycode & "</ee-transaction-country>"
                szXML = szXML & " <ee-transaction-currency>" & lCurrencycode & "</ee-transaction-currency>"
                szXML = szXML & " <ee-merchant-transaction-id>" & objResult.m_szTransNo & "</ee-merchant-transaction-id>"
                szXML = szXML & " <ee-voucher-details>"
                szXML = szXML & "  <ee-voucher-code>" & szVoucherCode & "</ee-voucher-code>"
                szXML = szXML & "  <ee-voucher-pin></ee-voucher-pin>"
                szXML = szXML & " </ee-voucher-details>"
                szXML = szXML & "</ee-request>"


                szXML = szXML & "</ee-voucher>"

                szDataToSend = String.Empty
                ' The XML is URL-encoded for the form field, while the hash is taken over the raw
                ' XML; any change to szXML after this point would no longer match its hash.
                szDataToSend = szDataToSend & "xml=" & cUtilities.UrlEncode2(szXML)
                szDataToSend = szDataToSend & "&hash=" & cUtilities.CreateSHA1Hash(szXML, m_szPassword)
                szDataToSend = szDataToSend & "&version=3.0"

                szPOSTUrl = BaseURL
                cLog.Log(m_szAppPath, m_eLogId, "Payload: " & szXML)
                cLog.Log(m_szAppPath, m_eLogId, "DataToSend: " & szDataToSend & " POST To: " & szPOSTUrl)
                ' Form post with no extra headers and an empty accept value, unlike the JSON
                ' posts.
                objResponse = m_objWebRequests.DoPostRequest(szPOSTUrl, Nothing, szDataToSend, "application/x-www-form-urlencoded", "")
                objResult.m_szData = objResponse.m_szData

                ' A connection failure alone is enough to hold the lock, even before the error
                ' branch below.
                If objResponse.m_bConnectError Then
                    objResult.m_bDontReleaseLock = True
                End If

                If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                    If objResponse.m_szData.Length > 0 Then
                        cLog.Log(m_szAppPath, m_eLogId, "VOUCHERGOT: " & objResponse.m_szData)
                        Dim xmlDoc As New Xml.XmlDocument
                        Dim objResponses As Xml.XmlNodeList
                        Dim objChildNodes As Xml.XmlNodeList
                        Dim objChildNode As Xml.XmlNode


                        Dim szResponse As String

                        ' With no resolver, LoadXml does not fetch external DTDs or entities named
                        ' in the reply.
                        xmlDoc.XmlResolver = Nothing

                        ' A parse failure sets m_bError, which skips all further reading of the
                        ' reply.
                        Try
                            xmlDoc.LoadXml(objResponse.m_szData)
                        Catch ex As Exception
                            objResult.m_bError = True
                            objResult.m_szError = cUsrTxt.Txt("XML Error") + ": " + ex.Message
                        End Try

                        If Not objResult.m_bError Then
                            objResponses = xmlDoc.GetElementsByTagName("ee-response")
                            If Not objResponses Is Nothing Then
                                ' Fields are overwritten on each ee-response element, so with
                                ' several responses the last one decides.
                                For Each objChildNode In objResponses
                                    objChildNodes = objChildNode.ChildNodes
                                    ' An ERROR decision sets m_bError, while m_szError is taken
                                    ' from ee-response-error on every response, so the error text
                                    ' can be non-empty while m_bError stays False.
                                    If cUtilities.GetXMLValue(objChildNodes, "ee-response-decision").ToUpper = "ERROR" Then
                                        objResult.m_bDontReleaseLock = True
                                        objResult.m_bError = True
                                    End If
                                    objResult.m_szError = cUtilities.GetXMLValue(objChildNodes, "ee-response-error")
                                    objResult.m_szResponseCode = cUtilities.GetXMLValueField(objChildNodes, "ee-response-error", "ID")

                                    If objResult.m_szResponseCode.Length > 0 Then
                                        ' Listed codes need no extra action; VU and VL also hold
                                        ' the lock; any other code is only logged.
                                        Select Case objResult.m_szResponseCode

                                            Case "RTP", "UV", "VI", "CE", "0"

                                            Case "VU"
                                                objResult.m_bDontReleaseLock = True
                                            Case "VL"
                                                objResult.m_bDontReleaseLock = True

                                            Case Else
                                                cLog.Log(m_szAppPath, m_eLogId, "Whats This Response Code: " & objResult.m_szResponseCode & " Error: " & objResult.m_szError)
                                        End Select
                                    End If
                                Next
                            End If

                            objResponses = xmlDoc.GetElementsByTagName("ee-response-data")
                            If Not objResponses Is Nothing Then
                                For Each objChildNode In objResponses
                                    objChildNodes = objChildNode.ChildNodes

                                    ' The reference-id attribute becomes the adjustment; an empty
                                    ' value clears the string but leaves m_lAdjustMentNo at its
                                    ' previous value.
                                    szResponse = cUtilities.GetXMLValueField(objChildNodes, "ee-response-item", "reference-id")
                                    If szResponse.Length > 0 Then
                                        objResult.m_szAdjustmentString = szResponse
                                        objResult.m_lAdjustMentNo = cUtilities.StringToLong(objResult.m_szAdjustmentString)
                                    Else
                                        objResult.m_szAdjustmentString = String.Empty
                                    End If


                                    szResponse = cUtilities.GetXMLValueField(objChildNodes, "ee-response-item", "type")
                                    If szResponse.Length > 0 Then
                                        objResult.m_lType = cUtilities.StringToLong(szResponse)
                                    End If

                                    szResponse = cUtilities.GetXMLValueField(objChildNodes, "ee-response-item", "usage")
                                    If szResponse.Length > 0 Then
                                        objResult.m_lUsage = cUtilities.StringToLong(szResponse)
                                    End If
                                Next
                            End If
                        End If
                    Else
                        cLog.Log(m_szAppPath, m_eLogId, "Voucher NO DATA")
                        objResult.m_bError = True
                        objResult.m_szError = cUsrTxt.Txt("No Data")
                    End If
                Else
                    ' A transport or HTTP failure always sets m_bError, and the rest of this block
                    ' only chooses the message.
                    objResult.m_bError = True
                    cLog.Log(m_szAppPath, m_eLogId, "VoucherError: " & objResponse.m_iStatusCode & " " & objResponse.m_szError)
                    ' For a non-OK status the message starts as "Error Code: n", for example
                    ' "Error Code: 500", and is replaced by a description element from the error
                    ' body when one is found, or else by the raw body.
                    If objResponse.m_iStatusCode <> Net.HttpStatusCode.OK Then
                        objResult.m_szError = "Error Code: " & objResponse.m_iStatusCode

                        If objResponse.m_szError IsNot Nothing AndAlso objResponse.m_szError.Length > 0 Then
                            Dim szError As String = cUtilities.getHTTPElement("description", objResponse.m_szError, False)

                            If szError.Length > 0 Then
                                objResult.m_szError = szError
                            Else
                                objResult.m_szError = objResponse.m_szError
                            End If
                        End If
                    Else
                        ' With an OK status but an error result, the raw error text is passed on
                        ' unchanged.
                        objResult.m_szError = objResponse.m_szError
                    End If
                End If
            End If
        Else
            ' An empty code is rejected before any request is made, and the lock is held.
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("No Voucher Code Supplied")
            objResult.m_bDontReleaseLock = True

        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Trims the configured base, strips one trailing slash and appends the endpoint, so base "X/"
    ''' with "/connect/wallet/open" gives "X/connect/wallet/open". An empty base returns "".
    ''' </summary>
    Private Function MakePosConnectURL(szEndPoint As String) As String
        Dim szUrl As String = ""

        If m_szPosConnectURL.Length > 0 Then
            szUrl = Trim(m_szPosConnectURL)

            If szUrl.EndsWith("/") Then
                szUrl = Mid(szUrl, 1, szUrl.Length - 1)
            End If
            szUrl = szUrl & szEndPoint
        End If

        Return szUrl
    End Function

    ''' <summary>
    ''' Checks only the client id and the secret; the URL is checked separately by UsePosConnectAPI
    ''' or by the callers.
    ''' </summary>
    Public Function PosConnectSecretValid() As Boolean
        If m_szPosConnectClientId.Length > 0 AndAlso m_szPosConnectSecret.Length > 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' SHA256 of path, body and secret concatenated with no separators, so the server must join the
    ''' same three strings in the same order.
    ''' </summary>
    Private Function MakeConnectHash(szUrl As String, szBody As String) As String

        Return cUtilities.CreateSHA256Hash(szUrl & szBody & m_szPosConnectSecret)
    End Function

    ''' <summary>
    ''' Builds the auth and custom headers for a JSON call. The hash uses only the path and query of
    ''' the URL, not the scheme or host. An unparseable URL leaves the path empty, so the hash then
    ''' covers only the body and the secret.
    ''' </summary>
    Private Function MakeHeaders(szUrl As String, szBody As String) As cHeaderInfo
        Dim szEndPoint As String = ""
        Dim objUri As Uri
        Try
            objUri = New Uri(szUrl)
        Catch ex As Exception
            objUri = Nothing
        End Try

        If objUri IsNot Nothing Then
            szEndPoint = objUri.PathAndQuery
        End If

        Dim objHeaders As New cHeaderInfo

        objHeaders.AddHeader("X-EES-AUTH-CLIENT-ID", m_szPosConnectClientId)

        Dim szHash As String = MakeConnectHash(szEndPoint, szBody.ToString)
        objHeaders.AddHeader("X-EES-AUTH-HASH", szHash)

        ' A fresh GUID for every request, so each call, retries included, carries a new
        ' transaction id.
        Dim szTransactionId As String = Guid.NewGuid.ToString

        objHeaders.AddHeader("X-EES-TRANSACTION-ID", szTransactionId)
        ' Terminal, location and company are sent on every JSON request, whatever the endpoint.
        objHeaders.AddHeader("X-CUSTOM-KEY-TERMINAL", m_objThisEcr.EcrNo)
        objHeaders.AddHeader("X-CUSTOM-KEY-LOCATION", m_szLocation)
        objHeaders.AddHeader("X-CUSTOM-KEY-COMPANY", m_szCompanyCode)

        Return objHeaders
    End Function
    ''' <summary>
    ''' Posts a voucher token to the JSON API: verify, redeem for eVerifyLocked, or unredeem with
    ''' PATCH for eUNLOCK. The reply's accountTransaction is decoded, or its error code and
    ''' description are read.
    ''' </summary>
    Public Function AccountVerify(szToken As String, eMsgType As eNumMessageType) As cAccountVerifyResult
        Dim objResult As New cAccountVerifyResult
        Dim szUrl As String = ""
        Dim szBody As New Text.StringBuilder

        Select Case eMsgType
            Case eNumMessageType.eVerify
                szUrl = MakePosConnectURL("/connect/account/verify")
            Case eNumMessageType.eVerifyLocked
                szUrl = MakePosConnectURL("/connect/account/redeem")
            Case eNumMessageType.eUNLOCK
                szUrl = MakePosConnectURL("/connect/account/unredeem")
            Case Else
                objResult.m_bError = True
                ' Unsupported message types fail here, before any body or request is built.
                objResult.m_szError = "Message Type Not Supported By Connect API " & eMsgType
        End Select

        If objResult.m_bError = False Then
            szBody.Append("{")

            szBody.Append(cUtilities.AddJSONStartObject("location"))
            szBody.Append(cUtilities.AddJSONField("incomingIdentifier", MerchantId, True, False))
            szBody.Append(cUtilities.AddJSONEndObject(True))

            szBody.Append(cUtilities.AddJSONField("token", szToken, True, False))

            szBody.Append("}")
            If szUrl.Length > 0 Then
                If PosConnectSecretValid() = True Then
                    Dim objHeaders As cHeaderInfo = MakeHeaders(szUrl, szBody.ToString)
                    Dim objWebResult As cWebRequest.cWebRequestResult
                    ' Unlock is the only call sent as PATCH, and DoPatchRequest takes the
                    ' StringBuilder rather than its text.
                    If eMsgType = eNumMessageType.eUNLOCK Then
                        objWebResult = DoPatchRequest(szUrl, objHeaders, szBody)
                    Else
                        objWebResult = DoPostRequest(szUrl, objHeaders, szBody.ToString)
                    End If


                    ' error.code and error.description are tried first; when the code is empty,
                    ' both fields are re-read from the errorCode and errorMessage shape.
                    If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                        Dim objErrorReader As New cSimpleJSONRead(objWebResult.m_szError)
                        objResult.m_bError = True
                        objResult.m_szResponseCode = objErrorReader.GetString("error.code")
                        objResult.m_szError = objErrorReader.GetString("error.description")
                        If objResult.m_szResponseCode.Length = 0 Then
                            objResult.m_szResponseCode = objErrorReader.GetString("errorCode")
                            objResult.m_szError = objErrorReader.GetString("errorMessage")
                        End If

                    Else
                        Dim objDataReader As New cSimpleJSONRead(objWebResult.m_szData)

                        ' "OK" marks success, because the error branch fills this field from the
                        ' service's code.
                        objResult.m_szResponseCode = "OK"

                        objResult.m_objAccountTransaction.Decode(objDataReader, "accountTransaction")

                    End If
                Else
                    objResult.m_bError = True
                    objResult.m_szError = "No Pos Connect ClientId/Secret Configured"
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = "No Pos Connect URL Configured"
            End If
        End If

        Return objResult

    End Function

    Private Function DoPostRequest(szURL As String, objHeaders As cWebRequest.cHeaderInfo, szBody As String) As cWebRequest.cWebRequestResult

        cLog.Log(m_szAppPath, m_eLogId, "POST ->>: " & szURL)
        If objHeaders IsNot Nothing Then

            If objHeaders.m_arrHeaders IsNot Nothing Then
                For Each objHead As cHeaderInfo.cHeaderInfoRec In objHeaders.m_arrHeaders
                    cLog.Log(m_szAppPath, m_eLogId, "KEY: " & objHead.HeaderName & " VAL: " & objHead.HeaderValue)

                Next

            End If
        End If

        cLog.Log(m_szAppPath, m_eLogId, "DATA ->>: " & szBody)
        Dim objWebResult = m_objWebRequests.DoPostRequest(szURL, objHeaders, szBody, "application/json", "*/*")

        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then

            cLog.Log(m_szAppPath, m_eLogId, "GOT ERROR ->>: " & objWebResult.m_szError & " STATUS: " & objWebResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogId, "GOT OK ->>: " & objWebResult.m_szData & " STATUS: " & objWebResult.m_iStatusCode)

        End If

        Return objWebResult
    End Function
    ''' <summary>
    ''' Mirrors DoPostRequest line for line, but sends through DoPATCHRequest with the builder's
    ''' text.
    ''' </summary>
    Private Function DoPatchRequest(szURL As String, objHeaders As cWebRequest.cHeaderInfo, szBody As Text.StringBuilder) As cWebRequest.cWebRequestResult

        cLog.Log(m_szAppPath, m_eLogId, "PATCH ->>: " & szURL)
        If objHeaders IsNot Nothing Then

            If objHeaders.m_arrHeaders IsNot Nothing Then
                For Each objHead As cHeaderInfo.cHeaderInfoRec In objHeaders.m_arrHeaders
                    cLog.Log(m_szAppPath, m_eLogId, "KEY: " & objHead.HeaderName & " VAL: " & objHead.HeaderValue)

                Next

            End If
        End If

        cLog.Log(m_szAppPath, m_eLogId, "DATA ->>: " & szBody.ToString)
        Dim objWebResult = m_objWebRequests.DoPATCHRequest(szURL, objHeaders, szBody.ToString, "application/json", "*/*")

        If objWebResult.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then

            cLog.Log(m_szAppPath, m_eLogId, "GOT ERROR ->>: " & objWebResult.m_szError & " STATUS: " & objWebResult.m_iStatusCode)
        Else
            cLog.Log(m_szAppPath, m_eLogId, "GOT OK ->>: " & objWebResult.m_szData & " STATUS: " & objWebResult.m_iStatusCode)

        End If

        Return objWebResult
    End Function

    ''' <summary>
    ''' Wraps the stamp request in an envelope: a headers object holding the transaction number,
    ''' unquoted, and a json object holding location and token. It then passes the envelope to
    ''' SendIssueStampJson with saving on, so a failed stamp is queued in the same format.
    ''' </summary>
    Public Function IssueStamp(szToken As String, lCurrentTransNo As Long) As cIssueStampResult

        Dim objBody As New Text.StringBuilder

        objBody.Append("{")
        objBody.Append(cUtilities.AddJSONStartObject("headers"))
        objBody.Append(cUtilities.AddJSONField("X-CUSTOM-KEY-TRANSNO", lCurrentTransNo, False, False))
        objBody.Append(cUtilities.AddJSONEndObject(True))

        objBody.Append(cUtilities.AddJSONStartObject("json"))
        objBody.Append(cUtilities.AddJSONStartObject("location"))
        objBody.Append(cUtilities.AddJSONField("incomingIdentifier", MerchantId, True, False))
        objBody.Append(cUtilities.AddJSONEndObject(True))

        objBody.Append(cUtilities.AddJSONField("token", szToken, True, False))
        objBody.Append(cUtilities.AddJSONEndObject(False))


        objBody.Append("}")



        Return SendIssueStampJson(objBody.ToString, True)

    End Function

    ''' <summary>
    ''' Checks or redeems a stored-value gift code over the XML channel only, sending the amount in
    ''' minor units and the PIN, and reads the balance, type and usage from the response data.
    ''' </summary>
    Public Function CheckGift(szVoucherCode As String, ByRef objCurrentClerk As cClerkRec, eReaderType As cKeyboardWedge.ReaderTypes, eMsgType As eNumMessageType, szTransID As String, dTransValue As Decimal, szPin As String, szBaseCurrency As String) As cCheckGiftResult
        Dim objResult As New cCheckGiftResult With {
            .m_szError = String.Empty,
            .m_bError = False,
            .m_szData = String.Empty,
            .m_szResponseCode = String.Empty
        }
        Dim szXML As String
        Dim eEntryType As eNumEntryType = eNumEntryType.eKeyedOperator
        Dim objControl As cControl

        Select Case eReaderType
            Case cKeyboardWedge.ReaderTypes.eBarCode
                eEntryType = eNumEntryType.eScanned
            Case cKeyboardWedge.ReaderTypes.eCardReaderNFC
                eEntryType = eNumEntryType.eNFC
        End Select

        objControl = New cControl
        szXML = String.Empty
        Dim objResponse As cWebRequest.cWebRequestResult
        Dim szDataToSend As String
        Dim lTransValue As Long
        Dim lCurrencyCode As Integer
        Dim szPOSTUrl As String

        If szTransID.Length = 0 Then
            objResult.m_szTransNo = objControl.NextNumber(cControl.ControlTypes.eTransactionId)
        Else
            objResult.m_szTransNo = szTransID
        End If

        Dim szDate As String = Date.Now.Year & "-" & Date.Now.Month.ToString.PadLeft(2, "0"c) & "-" & Date.Now.Day.ToString.PadLeft(2, "0"c) & " " & Date.Now.Hour.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Minute.ToString.PadLeft(2, "0"c) & ":" & Date.Now.Second.ToString.PadLeft(2, "0"c)

        szXML = szXML & "<ee-voucher>"
        CreateXMLHeader(szXML, objCurrentClerk, eEntryType, eNumTransactionType.eStoredValue, eMsgType)


        ' Converts to minor units, for example 12.34 to 1234; Convert.ToInt64 rounds half to even,
        ' so 12.345 becomes 1234.
        lTransValue = System.Convert.ToInt64(dTransValue * 100D)

        Dim objCT As New cCurrency
        lCurrencyCode = 826
        Dim objCurrencyRecord As cCurrencylist
        ' Unlike CheckVoucher, the lookup runs even for an empty currency string, and a failed
        ' lookup keeps the same fixed default code.
        objCurrencyRecord = objCT.GetCurrencyObject(szBaseCurrency)
        If objCurrencyRecord IsNot Nothing Then
            lCurrencyCode = objCurrencyRecord.NumericCode
        End If

        szXML = szXML & "<ee-request>"
        szXML = szXML & " <ee-expiry-date/>"
        szXML = szXML & " <ee-transaction-amount>" & lTransValue & "</ee-transaction-amount>"
        szXML = szXML & " <ee-basket-total/>"
        szXML = szXML & " <ee-transaction-time>" & szDate & "</ee-transaction-time>"
        szXML = szXML & " <ee-transaction-country>" & lCurrencyCode & "</ee-transaction-country>"
        szXML = szXML & " <ee-transaction-currency>" & lCurrencyCode & "</ee-transaction-currency>"
        szXML = szXML & " <ee-merchant-transaction-id>" & objResult.m_szTransNo & "</ee-merchant-transaction-id>"
        szXML = szXML & " <ee-voucher-details>"
        szXML = szXML & "  <ee-voucher-code>" & szVoucherCode & "</ee-voucher-code>"
        szXML = szXML & "  <ee-voucher-pin>" & szPin & "</ee-voucher-pin>"
        szXML = szXML & " </ee-voucher-details>"
        szXML = szXML & "</ee-request>"


        szXML = szXML & "</ee-voucher>"

        szDataToSend = String.Empty
        szDataToSend = szDataToSend & "xml=" & cUtilities.UrlEncode2(szXML)
        szDataToSend = szDataToSend & "&hash=" & cUtilities.CreateSHA1Hash(szXML, m_szPassword)
        szDataToSend = szDataToSend & "&version=3.0"

        szPOSTUrl = BaseURL
        ' The log copy masks the PIN by exact text replacement, and the form-data log swaps in the
        ' encoded masked XML the same way.
        Dim szLogXML As String = szXML.Replace("<ee-voucher-pin>" & szPin & "</ee-voucher-pin>", "<ee-voucher-pin>****</ee-voucher-pin>")
        cLog.Log(m_szAppPath, m_eLogId, "Payload: " & szLogXML)
        cLog.Log(m_szAppPath, m_eLogId, "DataToSend: " & szDataToSend.Replace(cUtilities.UrlEncode2(szXML), cUtilities.UrlEncode2(szLogXML)) & " POST To: " & szPOSTUrl)
        objResponse = m_objWebRequests.DoPostRequest(szPOSTUrl, Nothing, szDataToSend, "application/x-www-form-urlencoded", "")
        objResult.m_szData = objResponse.m_szData

        If objResponse.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            If objResponse.m_szData.Length > 0 Then
                cLog.Log(m_szAppPath, m_eLogId, "GIFTGOT: " & objResponse.m_szData)
                Dim xmlDoc As New Xml.XmlDocument
                Dim objResponses As Xml.XmlNodeList
                Dim objChildNodes As Xml.XmlNodeList
                Dim objChildNode As Xml.XmlNode


                Dim szResponse As String

                xmlDoc.XmlResolver = Nothing

                Try
                    xmlDoc.LoadXml(objResponse.m_szData)
                Catch ex As Exception
                    objResult.m_bError = True
                    objResult.m_szError = cUsrTxt.Txt("XML Error") + ": " + ex.Message
                End Try

                If Not objResult.m_bError Then
                    objResponses = xmlDoc.GetElementsByTagName("ee-response")
                    If Not objResponses Is Nothing Then
                        For Each objChildNode In objResponses
                            objChildNodes = objChildNode.ChildNodes
                            ' An ERROR decision sets m_bError here, but only the VU and VL codes
                            ' set m_bDontReleaseLock on this path.
                            If cUtilities.GetXMLValue(objChildNodes, "ee-response-decision").ToUpper = "ERROR" Then
                                objResult.m_bError = True
                            End If
                            objResult.m_szError = cUtilities.GetXMLValue(objChildNodes, "ee-response-error")
                            objResult.m_szResponseCode = cUtilities.GetXMLValueField(objChildNodes, "ee-response-error", "ID")
                            If objResult.m_szResponseCode.Length > 0 Then
                                Select Case objResult.m_szResponseCode

                                    ' Listed codes, and "0", need no extra action; unlisted codes
                                    ' are neither logged nor acted on here.
                                    Case "IF", "UV", "VXP", "VI", "CE"

                                    Case "VU"
                                        objResult.m_bDontReleaseLock = True
                                    Case "VL"
                                        objResult.m_bDontReleaseLock = True
                                    Case "0"

                                End Select
                            End If
                        Next
                    End If

                    objResponses = xmlDoc.GetElementsByTagName("ee-response-data")
                    If Not objResponses Is Nothing Then
                        For Each objChildNode In objResponses
                            objChildNodes = objChildNode.ChildNodes


                            ' discount-value is parsed by StringToDouble and stored in the Decimal
                            ' balance field.
                            szResponse = cUtilities.GetXMLValueField(objChildNodes, "ee-response-item", "discount-value")
                            If szResponse.Length > 0 Then
                                objResult.m_dBalance = cUtilities.StringToDouble(szResponse)
                            End If

                            szResponse = cUtilities.GetXMLValueField(objChildNodes, "ee-response-item", "type")
                            If szResponse.Length > 0 Then
                                objResult.m_lType = cUtilities.StringToLong(szResponse)
                            End If

                            szResponse = cUtilities.GetXMLValueField(objChildNodes, "ee-response-item", "usage")
                            If szResponse.Length > 0 Then
                                objResult.m_lUsage = cUtilities.StringToLong(szResponse)
                            End If
                        Next
                    End If
                End If
            Else
                cLog.Log(m_szAppPath, m_eLogId, "Gift NO DATA")
                objResult.m_bError = True
                objResult.m_szError = cUsrTxt.Txt("No Data")
            End If
        Else
            objResult.m_bError = True
            cLog.Log(m_szAppPath, m_eLogId, "GiftError: " & objResponse.m_iStatusCode & " " & objResponse.m_szError)
            If objResponse.m_iStatusCode <> Net.HttpStatusCode.OK Then
                objResult.m_szError = "Error Code: " & objResponse.m_iStatusCode

                ' Only redeem requests that ended in a non-OK status are handed to
                ' SaveFailedRequest.
                If eMsgType = eNumMessageType.eRedeem Then
                    m_objWebRequests.SaveFailedRequest(objResponse, "", 0)
                End If

                If objResponse.m_szError IsNot Nothing AndAlso objResponse.m_szError.Length > 0 Then
                    Dim szError As String = cUtilities.getHTTPElement("description", objResponse.m_szError, False)

                    If szError.Length > 0 Then
                        objResult.m_szError = szError
                    Else
                        ' When no description element is present, the ee-response-error element is
                        ' tried before the raw body is used.
                        szError = cUtilities.getHTTPElement("ee-response-error", objResponse.m_szError, False)

                        If szError.Length > 0 Then
                            objResult.m_szError = szError
                        Else
                            objResult.m_szError = objResponse.m_szError
                        End If
                    End If
                End If
            Else
                objResult.m_szError = objResponse.m_szError
            End If

        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Stores every setting for later calls and builds the shared web client from the app path and
    ''' version string; szVersionString is used only there.
    ''' </summary>
    Public Sub New(objThisEcr As cECRRec,
                   szAppPath As String,
                   szURL As String,
                   iTimeout As Integer,
                   szLocation As String,
                   szCompanyCode As String,
                   szUserName As String,
                   szPassword As String,
                   szMerchantID As String,
                   szVersionString As String,
                   szPosConnectURL As String,
                   szPosConnectClientId As String,
                   szPosConnectSecret As String)

        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = szURL
        m_iTimeOut = iTimeout
        m_szLocation = szLocation
        m_szCompanyCode = szCompanyCode
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szMerchantID = szMerchantID

        m_szPosConnectURL = szPosConnectURL
        m_szPosConnectClientId = szPosConnectClientId
        m_szPosConnectSecret = szPosConnectSecret


        ' The client gets the location, terminal number, company code and timeout seconds before
        ' any request is sent.
        m_objWebRequests = New cWebRequest(szAppPath, szVersionString)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
    End Sub

End Class
