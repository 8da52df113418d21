' Builds XML transaction requests for card sales, returns and their voids, sends each through one
' shared SOAP request object, and parses the XML reply into a cCreditTransactionResult.
' CreditTransaction first stores its request data (entry type, card data, PIN data, password,
' terminal) in the result, so a later ReverseTransaction can rebuild a void from that same object
' together with the record number, reference data and authorized amount parsed from the reply.
' Both methods call SetupService before sending; it creates m_objService on first use and
' reapplies URL, timeout, proxy and connection options on each call, and Dispose releases the
' object through CloseService. Refund amounts are negated before sending and the reply amounts are
' negated again after parsing. A reply counts as success only when its CmdStatus reads Approved,
' in any case.
Imports System.Xml
Imports SoapApis.SoapApis
Imports EposDatabase
Imports System.Net

''' <summary>
''' One instance keeps one request object across many transactions, so it should be disposed once
''' the caller is finished with it.
''' </summary>
Public Class cMercuryPaymentsAPI : Inherits cSoapServiceBase : Implements IDisposable

   ''' <summary>
   ''' Created by the first SetupService call and reused by later ones until CloseService disposes
   ''' it and sets it back to Nothing.
   ''' </summary>
   Private m_objService As cMercuryPaymentsSoapRequests = Nothing

   ''' <summary>
   ''' Carries both the parsed reply and the request data needed to void it later; m_bError and
   ''' m_szError report failure. The string properties below return String.Empty in place of
   ''' Nothing, so callers can test Length without a null check.
   ''' </summary>
   Public Class cCreditTransactionResult
      Public m_bError As Boolean
      Public m_szError As String
      Public m_szResponseOrigin As String
      Public m_szDSIXReturnCode As String
      Private m_szCmdStatus As String
      Private m_szTextResponse As String
      Public m_szUserTraceData As String
      Public m_szMerchantID As String
      Public m_szAcctNo As String
      Public m_szExpDate As String
      Public m_szCardType As String
      Private m_szTranCode As String
      Private m_szAuthCode As String
      Public m_szCaptureStatus As String
      Private m_szRefNo As String
      Private m_szInvoiceNo As String
      Private m_szOperatorID As String
      Private m_szMemo As String
      Public m_dPurchase As Decimal
      Public m_dAuthorizedValue As Decimal
      Public m_szAcqRefData As String
      Private m_szRecordNo As String
      Public m_szProcessData As String
      Private m_szTerminalName As String
      Private m_iTerminalID As Integer

      ''' <summary>
      ''' CreditTransaction fills these fields from its arguments, not from the reply, and
      ''' ReverseTransaction reads them to rebuild the Account block when no record number is known.
      ''' </summary>
      Public m_eEntryType As eMercuryEntryType   'Need from request
      Public m_OrigTrack2Data As String          'Need from request
      Public m_OrigEncKey As String              'Need from request
      Public m_OrigExpDate As String             'Need from request
      Public m_eTransType As eNumTransType       'Need from request

      ''' <summary>
      ''' ReverseTransaction sends the void with this stored password and takes no password argument
      ''' of its own.
      ''' </summary>
      Public m_szPassword As String              'Need from request

      ''' <summary>
      ''' When the stored PIN block is not empty, ReverseTransaction resends it together with the
      ''' derived key in a PIN element.
      ''' </summary>
      Private m_szOrigPinBlock As String
      Private m_szOrigDervdKey As String

      Public m_eCardType As eNumCardType
      ''' <summary>
      ''' CreditTransaction always sets this to OneTime; parsing a reply never overwrites it, so a
      ''' void echoes that value.
      ''' </summary>
      Private m_szFrequency As String

      ''' <summary>
      ''' Matching uses the trimmed, upper-cased TextResponse, so "ap " and "AP" both give
      ''' eApproved. Several spellings share a code, such as AP and APPROVED, or AP NEW INFO and
      ''' AP-NEW INFO. Any other text, an empty one included, gives eDecline.
      ''' </summary>
      Public ReadOnly Property ResponseCode() As eResponseCode
         Get
            ' Select Case compares for exact equality, so "AP*" matches only that literal text and
            ' is not a wildcard; "APX" falls through to eDecline.
            Select Case TextResponse.ToUpper
               Case "DECLINE" : Return eResponseCode.eDecline
               Case "INVALID PIN" : Return eResponseCode.eInvalidPin
               Case "DECLINED-CV2 FAIL" : Return eResponseCode.eDeclinedCV2Fail
               Case "UNAUTH USER" : Return eResponseCode.eUnauthUser
               Case "NO TRAN FOUND" : Return eResponseCode.eNoTranFound
               Case "INV ITEM NUMBER" : Return eResponseCode.eInvalidItemNumber
               Case "CALL CENTER" : Return eResponseCode.eCallCentre
               Case "PIC UP" : Return eResponseCode.ePICup
               Case "CALL DISCOVER" : Return eResponseCode.eCallDiscover
               Case "INVLD EXP DATE" : Return eResponseCode.eInvalidEXPDate
               Case "CALL AMEX" : Return eResponseCode.eCallAMEX
               Case "AP" : Return eResponseCode.eApproved
               Case "APPROVED" : Return eResponseCode.eApproved
               Case "AP NEW INFO" : Return eResponseCode.eAPNewInfo
               Case "AP-NEW INFO" : Return eResponseCode.eAPNewInfo
               Case "AP*" : Return eResponseCode.eDuplicate
               Case "APPROVED STANDIN" : Return eResponseCode.eApprovedStandin
               Case "AP-NOT CAPTURED" : Return eResponseCode.eNotCapturedRetry
               Case "REVERSED" : Return eResponseCode.eReversed
               Case "PARTIAL AP" : Return eResponseCode.ePartialApproved
               Case Else : Return eResponseCode.eDecline
            End Select
         End Get
      End Property

      ''' <summary>
      ''' The values are implicit, eApproved 0 through eDecline 17, so 0 to 6 are approval variants
      ''' and 7 (eCallCentre) to 17 are failures; inserting a member renumbers every member after
      ''' it.
      ''' </summary>
      Public Enum eResponseCode
         eApproved = 0
         ePartialApproved
         eAPNewInfo
         eDuplicate
         eApprovedStandin
         eNotCapturedRetry
         eReversed
         eCallCentre   'Errors below here
         ePICup
         eCallDiscover
         eInvalidEXPDate
         eCallAMEX
         eInvalidPin
         eDeclinedCV2Fail
         eUnauthUser
         eNoTranFound
         eInvalidItemNumber
         eDecline
      End Enum

      ''' <summary>
      ''' True only when m_bError is set and the error text contains "timed out" or "was closed" in
      ''' any case; "The operation has timed out" gives True, while an approval-check failure whose
      ''' text is a decline message gives False. CreditTransaction uses this to decide whether to
      ''' resend.
      ''' </summary>
      Public ReadOnly Property IsTimeOut() As Boolean
         Get
            If m_bError Then
               If Not (m_szError Is Nothing) AndAlso (m_szError.Length > 0) Then
                  If m_szError.ToLower.IndexOf("timed out") > -1 Then Return True
                  If m_szError.ToLower.IndexOf("was closed") > -1 Then Return True
               End If
            End If
            Return False
         End Get
      End Property

      Public Property Frequency() As String
         Get
            If (m_szFrequency Is Nothing) Then Return String.Empty
            Return m_szFrequency
         End Get
         Set(value As String)
            m_szFrequency = value
         End Set
      End Property

      ''' <summary>
      ''' The raw value is stored and trimmed only on read; ResponseCode and the error text after a
      ''' decline both go through this getter.
      ''' </summary>
      Public Property TextResponse() As String
         Get
            If (m_szTextResponse Is Nothing) Then Return String.Empty
            Return Trim(m_szTextResponse)
         End Get
         Set(value As String)
            m_szTextResponse = value
         End Set
      End Property

      Public Property CmdStatus() As String
         Get
            If (m_szCmdStatus Is Nothing) Then Return String.Empty
            ' A stored "decline" in any case reads back as "DECLINED"; other values come back as
            ' stored. The approval checks upper-case this value and compare it with "APPROVED", so
            ' the mapping does not change which replies count as success.
            If m_szCmdStatus.ToUpper = "DECLINE" Then Return "DECLINED"
            Return m_szCmdStatus
         End Get
         Set(value As String)
            m_szCmdStatus = value
         End Set
      End Property

      Public Property OrigDervdKey() As String
         Get
            If (m_szOrigDervdKey Is Nothing) Then Return String.Empty
            Return m_szOrigDervdKey
         End Get
         Set(value As String)
            m_szOrigDervdKey = value
         End Set
      End Property

      Public Property OrigPinBlock() As String
         Get
            If (m_szOrigPinBlock Is Nothing) Then Return String.Empty
            Return m_szOrigPinBlock
         End Get
         Set(value As String)
            m_szOrigPinBlock = value
         End Set
      End Property

      ''' <summary>
      ''' Stays 0 when CreditTransaction gets no terminal record, and is then sent as LaneID 0.
      ''' </summary>
      Public Property TerminalID() As Integer
         Get
            Return m_iTerminalID
         End Get
         Set(value As Integer)
            m_iTerminalID = value
         End Set
      End Property

      ''' <summary>
      ''' An empty record number makes ReverseTransaction send the card data again in place of a
      ''' void by record number.
      ''' </summary>
      Public Property RecordNo() As String
         Get
            If (m_szRecordNo Is Nothing) Then Return String.Empty
            Return m_szRecordNo
         End Get
         Set(value As String)
            m_szRecordNo = value
         End Set
      End Property

      Public Property TerminalName() As String
         Get
            If (m_szTerminalName Is Nothing) Then Return String.Empty
            Return m_szTerminalName
         End Get
         Set(value As String)
            m_szTerminalName = value
         End Set
      End Property

      Public Property TranCode() As String
         Get
            If (m_szTranCode Is Nothing) Then Return String.Empty
            ' "voidsale" in any case reads back as "Sale"; other codes, VoidReturn for instance,
            ' come back unchanged.
            If m_szTranCode.ToLower = "voidsale" Then Return "Sale"
            Return m_szTranCode
         End Get
         Set(value As String)
            m_szTranCode = value
         End Set
      End Property

      Public Property InvoiceNo() As String
         Get
            If (m_szInvoiceNo Is Nothing) Then Return String.Empty
            Return m_szInvoiceNo
         End Get
         Set(value As String)
            m_szInvoiceNo = value
         End Set
      End Property

      Public Property Memo() As String
         Get
            If (m_szMemo Is Nothing) Then Return String.Empty
            Return m_szMemo
         End Get
         Set(value As String)
            m_szMemo = value
         End Set
      End Property

      Public Property OperatorID() As String
         Get
            If (m_szOperatorID Is Nothing) Then Return String.Empty
            Return m_szOperatorID
         End Get
         Set(value As String)
            m_szOperatorID = value
         End Set
      End Property

      Public Property AuthCode() As String
         Get
            If (m_szAuthCode Is Nothing) Then Return String.Empty
            Return m_szAuthCode
         End Get
         Set(value As String)
            m_szAuthCode = value
         End Set
      End Property

      Public Property RefNo() As String
         Get
            If (m_szRefNo Is Nothing) Then Return String.Empty
            Return m_szRefNo
         End Get
         Set(value As String)
            m_szRefNo = value
         End Set
      End Property
   End Class

   ''' <summary>
   ''' Chooses which elements go inside Account; eUNKNOWN writes none, so the request carries an
   ''' empty Account element.
   ''' </summary>
   Enum eMercuryEntryType
      eUNKNOWN
      eSwiped        'Track1/2
      eManual        'Account number
      eSwipedEncryped
      eManualEncryped
   End Enum

   ''' <summary>
   ''' eUnknown writes no TranType element into the request.
   ''' </summary>
   Enum eNumCardType
      eUnknown
      eCredit
      eDebit
   End Enum

   ''' <summary>
   ''' eUnknown writes no TranCode element and leaves the amount sign unchanged in both requests and
   ''' results.
   ''' </summary>
   Enum eNumTransType
      eUnknown
      eSale
      eRefund
   End Enum

   ''' <summary>
   ''' Voids the sale or refund described by a result from CreditTransaction. It returns a new
   ''' result; the original is only read for its data, and for refunds the amount sent is its
   ''' amount negated.
   ''' </summary>
   Public Function ReverseTransaction(objOriginalRet As cCreditTransactionResult) As cCreditTransactionResult

      ' Only reply fields are set on this new result; request fields such as m_eTransType,
      ' m_eEntryType and m_szPassword stay at their defaults.
      Dim objCreditTransactionResult As New cCreditTransactionResult
      Dim szResponse As String = String.Empty
      ' The void amount is the original authorized value, parsed from the Authorize element of its
      ' reply, not the purchase amount.
      Dim dAuthorizedValue As Decimal = objOriginalRet.m_dAuthorizedValue

      objCreditTransactionResult.m_szError = String.Empty

      ' Setup service 
      If SetupService.m_bResult Then

         Dim szSoapString As String = String.Empty

         szSoapString &= "<TStream>" & vbCrLf
         szSoapString &= "      <Transaction>" & vbCrLf
         ' The merchant ID comes from the original reply, not from the caller's CreditTransaction
         ' argument.
         szSoapString &= "            <MerchantID>" & objOriginalRet.m_szMerchantID & "</MerchantID>" & vbCrLf
         szSoapString &= "            <LaneID>" & objOriginalRet.TerminalID & "</LaneID>" & vbCrLf

         Select Case objOriginalRet.m_eCardType
            Case eNumCardType.eCredit
               szSoapString &= "            <TranType>Credit</TranType>" & vbCrLf
            Case eNumCardType.eDebit
               szSoapString &= "            <TranType>Debit</TranType>" & vbCrLf
         End Select

         ' The same PartialAuth element is sent as in the original request.
         szSoapString &= "            <PartialAuth>Allow</PartialAuth>" & vbCrLf

         ' A known record number selects the by-record-number void codes, and the Account block is
         ' then left out further down.
         If objOriginalRet.RecordNo.Length > 0 Then
            'Must do this if a record no is known
            Select Case objOriginalRet.m_eTransType
               Case eNumTransType.eSale
                  szSoapString &= "            <TranCode>VoidSaleByRecordNo</TranCode>" & vbCrLf
               Case eNumTransType.eRefund
                  ' Refund results hold negative amounts, so a refund stored as -12.50 is voided
                  ' as 12.50. The caller's result keeps -12.50, so a second void sends 12.50 too.
                  dAuthorizedValue = dAuthorizedValue * -1
                  szSoapString &= "            <TranCode>VoidReturnByRecordNo</TranCode>" & vbCrLf
            End Select
         Else
            Select Case objOriginalRet.m_eTransType
               Case eNumTransType.eSale
                  szSoapString &= "            <TranCode>VoidSale</TranCode>" & vbCrLf
               Case eNumTransType.eRefund
                  dAuthorizedValue = dAuthorizedValue * -1
                  szSoapString &= "            <TranCode>VoidReturn</TranCode>" & vbCrLf
            End Select
         End If

         ' Invoice number, reference number and memo are the values the original reply echoed
         ' back.
         szSoapString &= "            <InvoiceNo>" & objOriginalRet.InvoiceNo & "</InvoiceNo>" & vbCrLf
         szSoapString &= "            <RefNo>" & objOriginalRet.RefNo & "</RefNo>" & vbCrLf
         szSoapString &= "            <Memo>" & objOriginalRet.Memo & "</Memo>" & vbCrLf
         szSoapString &= "            <Frequency>" & objOriginalRet.Frequency & "</Frequency>" & vbCrLf
         ' Written even when empty, which gives an empty RecordNo element on the card-data path.
         szSoapString &= "            <RecordNo>" & objOriginalRet.RecordNo & "</RecordNo>" & vbCrLf

         If objOriginalRet.RecordNo.Length = 0 Then
            szSoapString &= "            <Account>" & vbCrLf
            Select Case objOriginalRet.m_eEntryType
               Case eMercuryEntryType.eSwiped
                  ' CreditTransaction stored its szTrack2 argument here for all four entry types,
                  ' so this one field holds the track, the keyed account number or the encrypted
                  ' block.
                  szSoapString &= "                  <Track2>" & objOriginalRet.m_OrigTrack2Data & "</Track2>" & vbCrLf
               Case eMercuryEntryType.eManual
                  szSoapString &= "                  <AcctNo>" & objOriginalRet.m_OrigTrack2Data & "</AcctNo>" & vbCrLf
                  szSoapString &= "                  <ExpDate>" & objOriginalRet.m_OrigExpDate & "</ExpDate>" & vbCrLf
               Case eMercuryEntryType.eSwipedEncryped
                  ' These elements are appended without line breaks, which the XML markup does not
                  ' need.
                  szSoapString &= "                  <EncryptedFormat>MagneSafe</EncryptedFormat>"
                  szSoapString &= "                  <AccountSource>Swiped</AccountSource>"
                  szSoapString &= "                  <EncryptedBlock>" & objOriginalRet.m_OrigTrack2Data & "</EncryptedBlock>"
                  szSoapString &= "                  <EncryptedKey>" & objOriginalRet.m_OrigEncKey & "</EncryptedKey>"
               Case eMercuryEntryType.eManualEncryped
                  szSoapString &= "                  <EncryptedFormat>MagneSafe</EncryptedFormat>"
                  szSoapString &= "                  <AccountSource>Keyed</AccountSource>"
                  szSoapString &= "                  <EncryptedBlock>" & objOriginalRet.m_OrigTrack2Data & "</EncryptedBlock>"
                  szSoapString &= "                  <EncryptedKey>" & objOriginalRet.m_OrigEncKey & "</EncryptedKey>"
            End Select
            szSoapString &= "            </Account>" & vbCrLf
         End If

         szSoapString &= "            <Amount>" & vbCrLf
         ' "#0.00" keeps at least one integer digit and rounds to two decimals: 7 becomes "7.00"
         ' and 0.5 becomes "0.50".
         szSoapString &= "                  <Purchase>" & Format(dAuthorizedValue, "#0.00") & "</Purchase>" & vbCrLf
         szSoapString &= "            </Amount>" & vbCrLf
         If objOriginalRet.OrigPinBlock.Length > 0 Then
            szSoapString &= "        <PIN>" & vbCrLf
            szSoapString &= "            <PINBlock>" & objOriginalRet.OrigPinBlock & "</PINBlock>" & vbCrLf
            szSoapString &= "            <DervdKey>" & objOriginalRet.OrigDervdKey & "</DervdKey>" & vbCrLf
            szSoapString &= "        </PIN>"
         End If

         ' Terminal name and ID are written only when a name was stored; Escape turns characters
         ' such as & and < into entities so the name cannot break the markup.
         If objOriginalRet.TerminalName.Length > 0 Then
            szSoapString &= "            <TerminalName>" & System.Security.SecurityElement.Escape(objOriginalRet.TerminalName) & "</TerminalName>" & vbCrLf
            szSoapString &= "            <TerminalID>" & objOriginalRet.TerminalID & "</TerminalID>" & vbCrLf
         End If

         If objOriginalRet.OperatorID.Length > 0 Then
            szSoapString &= "            <OperatorID>" & System.Security.SecurityElement.Escape(objOriginalRet.OperatorID) & "</OperatorID>" & vbCrLf
         End If

         ' Echoes the acquirer reference data, process data and authorization code taken from the
         ' original reply.
         szSoapString &= "            <TranInfo>" & vbCrLf
         szSoapString &= "                <AcqRefData>" & objOriginalRet.m_szAcqRefData & "</AcqRefData>" & vbCrLf
         szSoapString &= "                <ProcessData>" & objOriginalRet.m_szProcessData & "</ProcessData>" & vbCrLf
         szSoapString &= "                <AuthCode>" & objOriginalRet.AuthCode & "</AuthCode>" & vbCrLf
         szSoapString &= "            </TranInfo>" & vbCrLf

         szSoapString &= "      </Transaction>" & vbCrLf
         szSoapString &= "</TStream>"

         ' Send the message 
         For iCnt As Integer = 1 To 2
            ' Up to two attempts; the error state is cleared each time, so a success on the second
            ' attempt removes the first failure. This loop retries after any exception, while
            ' CreditTransaction retries only after a time-out.
            objCreditTransactionResult.m_szError = String.Empty
            objCreditTransactionResult.m_bError = False
            Try
               szResponse = m_objService.CreditTransaction(szSoapString, objOriginalRet.m_szPassword)
            Catch ex As Exception
               objCreditTransactionResult.m_szError = ex.Message
               objCreditTransactionResult.m_bError = True
               HandleException(ex, 265)
            End Try
            ' Exits on the first success; after two failures the second attempt's message remains.
            If objCreditTransactionResult.m_bError = False Then
               Exit For
            End If
         Next

         If objCreditTransactionResult.m_bError = False Then
            ' A null or empty reply with no exception is reported as "No Data".
            If Not (szResponse Is Nothing) AndAlso (szResponse.Length > 0) Then

               Dim objXmlDocument As New XmlDocument
               ' With no resolver, LoadXml does not fetch any external DTD or entity named in the
               ' reply.
               objXmlDocument.XmlResolver = Nothing

               Try
                  ' A parse failure sets the error and skips all field extraction, leaving the
                  ' reply fields empty and the amounts 0.
                  objXmlDocument.LoadXml(szResponse)
               Catch ex As Exception
                  objCreditTransactionResult.m_szError = ex.Message
                  objCreditTransactionResult.m_bError = True
               End Try

               If objCreditTransactionResult.m_bError = False Then

                  ' Each lookup takes the first element of that tag name anywhere in the reply; a
                  ' missing tag gives String.Empty or 0.
                  objCreditTransactionResult.m_szResponseOrigin = GetXMLElement(objXmlDocument, "ResponseOrigin")
                  objCreditTransactionResult.m_szDSIXReturnCode = GetXMLElement(objXmlDocument, "DSIXReturnCode")
                  objCreditTransactionResult.CmdStatus = GetXMLElement(objXmlDocument, "CmdStatus")
                  objCreditTransactionResult.TextResponse = GetXMLElement(objXmlDocument, "TextResponse")
                  objCreditTransactionResult.m_szUserTraceData = GetXMLElement(objXmlDocument, "UserTraceData")
                  objCreditTransactionResult.m_szMerchantID = GetXMLElement(objXmlDocument, "MerchantID")
                  objCreditTransactionResult.m_szAcctNo = GetXMLElement(objXmlDocument, "AcctNo")
                  objCreditTransactionResult.m_szExpDate = GetXMLElement(objXmlDocument, "ExpDate")
                  objCreditTransactionResult.m_szCardType = GetXMLElement(objXmlDocument, "CardType")
                  objCreditTransactionResult.TranCode = GetXMLElement(objXmlDocument, "TranCode")
                  objCreditTransactionResult.AuthCode = GetXMLElement(objXmlDocument, "AuthCode")
                  objCreditTransactionResult.m_szCaptureStatus = GetXMLElement(objXmlDocument, "CaptureStatus")
                  objCreditTransactionResult.RefNo = GetXMLElement(objXmlDocument, "RefNo")
                  objCreditTransactionResult.InvoiceNo = GetXMLElement(objXmlDocument, "InvoiceNo")
                  objCreditTransactionResult.OperatorID = GetXMLElement(objXmlDocument, "OperatorID")
                  objCreditTransactionResult.Memo = GetXMLElement(objXmlDocument, "Memo")
                  objCreditTransactionResult.m_dPurchase = GetXMLElementDecimal(objXmlDocument, "Purchase")
                  objCreditTransactionResult.m_dAuthorizedValue = GetXMLElementDecimal(objXmlDocument, "Authorize")
                  objCreditTransactionResult.m_szAcqRefData = GetXMLElement(objXmlDocument, "AcqRefData")
                  objCreditTransactionResult.RecordNo = GetXMLElement(objXmlDocument, "RecordNo")
                  objCreditTransactionResult.m_szProcessData = GetXMLElement(objXmlDocument, "ProcessData")

                  ' The sign uses the original's transaction type, because this result's own
                  ' m_eTransType was never set; a returned Purchase of 12.50 on a voided refund is
                  ' stored as -12.50.
                  If objOriginalRet.m_eTransType = eNumTransType.eRefund Then
                     objCreditTransactionResult.m_dPurchase = objCreditTransactionResult.m_dPurchase * -1
                     objCreditTransactionResult.m_dAuthorizedValue = objCreditTransactionResult.m_dAuthorizedValue * -1
                  End If

                  ' Any status other than Approved fails the result, an empty one from a missing
                  ' tag included; TextResponse becomes the error text, so a failure with no
                  ' TextResponse leaves m_bError True and m_szError empty.
                  If objCreditTransactionResult.CmdStatus.ToUpper <> "APPROVED" Then
                     objCreditTransactionResult.m_bError = True
                     objCreditTransactionResult.m_szError = objCreditTransactionResult.TextResponse
                  End If

               End If

            Else
               objCreditTransactionResult.m_bError = True
               objCreditTransactionResult.m_szError = "No Data"
            End If
         End If

      Else
         ' Reached when SetupService could not create the request object or set its URL.
         objCreditTransactionResult.m_bError = True
         objCreditTransactionResult.m_szError = "Failed To Setup Service"
      End If

      Return objCreditTransactionResult
   End Function


   ''' <summary>
   ''' Sends a sale or return and returns a result that also keeps the request data for a later
   ''' void. objClerk is ByRef but only read here. szPinBlock must not be Nothing; pass an empty
   ''' string when there is no PIN.
   ''' </summary>
   Public Function CreditTransaction( _
                                      ByVal szPosLinkVer As String, _
                                      ByRef objClerk As cClerkRec, _
                                      ByVal dValue As Decimal, _
                                      ByVal szPWD As String, _
                                      ByVal szMerchantID As String, _
                                      ByVal lInvoiceNo As Long, _
                                      ByVal szTrack2 As String, _
                                      ByVal szExpDate As String, _
                                      ByVal eEntryType As eMercuryEntryType, _
                                      ByVal objThisEcr As cECRRec, _
                                      ByVal szEncryptedKey As String, _
                                      ByVal szPinBlock As String, _
                                      ByVal szDervdKey As String, _
                                      ByVal eTransType As eNumTransType, _
                                      ByVal eCardType As eNumCardType _
                                      ) As cCreditTransactionResult

      Dim objCreditTransactionResult As New cCreditTransactionResult

      ' The request fields are stored before setup and sending, so they are kept even when the
      ' call fails.
      objCreditTransactionResult.m_eEntryType = eEntryType
      objCreditTransactionResult.m_OrigTrack2Data = szTrack2
      objCreditTransactionResult.m_OrigEncKey = szEncryptedKey
      objCreditTransactionResult.m_OrigExpDate = szExpDate

      objCreditTransactionResult.m_eTransType = eTransType
      objCreditTransactionResult.m_eCardType = eCardType

      objCreditTransactionResult.m_szPassword = szPWD

      objCreditTransactionResult.m_szError = String.Empty

      objCreditTransactionResult.OrigPinBlock = szPinBlock
      objCreditTransactionResult.OrigDervdKey = szDervdKey

      objCreditTransactionResult.Frequency = "OneTime"

      ' Without a terminal record, TerminalName stays empty and TerminalID 0, so LaneID is sent as
      ' 0 and the terminal elements are left out.
      If Not (objThisEcr Is Nothing) Then
         objCreditTransactionResult.TerminalName = objThisEcr.Description
         objCreditTransactionResult.TerminalID = objThisEcr.EcrNo
      End If

      Dim szResponse As String = String.Empty

      ' Setup service 
      If SetupService.m_bResult Then

         Dim szSoapString As String = String.Empty
         Dim szPOSLinkVersion As String

         ' The memo sent is "POSLINK v" followed by the version argument unchanged.
         szPOSLinkVersion = "POSLINK v" & szPosLinkVer

         szSoapString &= "<TStream>" & vbCrLf
         szSoapString &= "      <Transaction>" & vbCrLf
         szSoapString &= "            <MerchantID>" & szMerchantID & "</MerchantID>" & vbCrLf
         szSoapString &= "            <LaneID>" & objCreditTransactionResult.TerminalID & "</LaneID>" & vbCrLf
         Select Case objCreditTransactionResult.m_eCardType
            Case eNumCardType.eCredit
               szSoapString &= "            <TranType>Credit</TranType>" & vbCrLf
            Case eNumCardType.eDebit
               szSoapString &= "            <TranType>Debit</TranType>" & vbCrLf
         End Select
         szSoapString &= "            <PartialAuth>Allow</PartialAuth>" & vbCrLf

         Select Case objCreditTransactionResult.m_eTransType
            Case eNumTransType.eSale
               szSoapString &= "            <TranCode>Sale</TranCode>" & vbCrLf
            Case eNumTransType.eRefund
               ' For a return the amount is negated before sending, so -12.50 goes out as 12.50
               ' and 12.50 as -12.50; the reply amounts are negated again below.
               dValue = dValue * -1
               szSoapString &= "            <TranCode>Return</TranCode>" & vbCrLf
         End Select

         ' The invoice number serves as both invoice and reference number.
         szSoapString &= "            <InvoiceNo>" & lInvoiceNo & "</InvoiceNo>" & vbCrLf
         szSoapString &= "            <RefNo>" & lInvoiceNo & "</RefNo>" & vbCrLf
         szSoapString &= "            <Memo>" & szPOSLinkVersion & "</Memo>" & vbCrLf
         szSoapString &= "            <Frequency>" & objCreditTransactionResult.Frequency & "</Frequency>" & vbCrLf
         ' The RecordNo parsed from the reply is what later lets ReverseTransaction pick the
         ' by-record-number void.
         szSoapString &= "            <RecordNo>RecordNumberRequested</RecordNo>" & vbCrLf

         ' Always written; with eUNKNOWN it stays empty.
         szSoapString &= "            <Account>" & vbCrLf
         '  Select CASE:
         '   1. Swiped
         '   2. Keyed
         '   3. Encrypted/Swiped
         '   4. Encrpyted/Keyed
         Select Case eEntryType
            Case eMercuryEntryType.eSwiped     '1st. Unencrypted (Not Secure)
               szSoapString &= "                  <Track2>" & szTrack2 & "</Track2>" & vbCrLf
            Case eMercuryEntryType.eManual     '2nd. Unencrypted (Not Secure)
               ' For keyed entry, the szTrack2 argument carries the account number.
               szSoapString &= "                  <AcctNo>" & szTrack2 & "</AcctNo>" & vbCrLf
               szSoapString &= "                  <ExpDate>" & szExpDate & "</ExpDate>" & vbCrLf
            Case eMercuryEntryType.eSwipedEncryped     '3rd. Encrypted (Secure)
               ' <AccountSource> = Source of card information
               '     Valid entries:
               '        Swiped
               ' <EncryptedBlock> = Encrypted or clear card information
               ' <EncryptedKey> =Secure device encryption key. Required when using encryption.
               ' <EncryptedFormat> = MagneSafe
               szSoapString &= "                  <EncryptedFormat>MagneSafe</EncryptedFormat>" & vbCrLf
               szSoapString &= "                  <AccountSource>Swiped</AccountSource>" & vbCrLf
               szSoapString &= "                  <EncryptedBlock>" & szTrack2 & "</EncryptedBlock>" & vbCrLf
               szSoapString &= "                  <EncryptedKey>" & szEncryptedKey & "</EncryptedKey>" & vbCrLf
            Case eMercuryEntryType.eManualEncryped     '4th. Encrypted (Secure) Keyed Numbers
               ' <AccountSource> = Source of card information
               '     Valid entries:
               '        Keyed
               szSoapString &= "                  <EncryptedFormat>MagneSafe</EncryptedFormat>" & vbCrLf
               szSoapString &= "                  <AccountSource>Keyed</AccountSource>" & vbCrLf
               szSoapString &= "                  <EncryptedBlock>" & szTrack2 & "</EncryptedBlock>" & vbCrLf
               szSoapString &= "                  <EncryptedKey>" & szEncryptedKey & "</EncryptedKey>" & vbCrLf
         End Select
         szSoapString &= "            </Account>" & vbCrLf

         szSoapString &= "            <Amount>" & vbCrLf
         szSoapString &= "                  <Purchase>" & Format(dValue, "#0.00") & "</Purchase>" & vbCrLf
         szSoapString &= "            </Amount>" & vbCrLf

         ' The PIN element is added only when a PIN block was passed; the derived key is sent with
         ' it unchecked.
         If szPinBlock.Length > 0 Then
            szSoapString &= "        <PIN>" & vbCrLf
            szSoapString &= "            <PINBlock>" & szPinBlock & "</PINBlock>" & vbCrLf
            szSoapString &= "            <DervdKey>" & szDervdKey & "</DervdKey>" & vbCrLf
            szSoapString &= "        </PIN>"
         End If

         If objCreditTransactionResult.TerminalName.Length > 0 Then
            szSoapString &= "            <TerminalName>" & System.Security.SecurityElement.Escape(objCreditTransactionResult.TerminalName) & "</TerminalName>" & vbCrLf
            szSoapString &= "            <TerminalID>" & objCreditTransactionResult.TerminalID & "</TerminalID>" & vbCrLf
         End If

         ' Operator ID is the clerk description, escaped; it is left out when the clerk is Nothing
         ' or the description empty.
         If Not (objClerk Is Nothing) AndAlso (objClerk.Description.Length > 0) Then
            szSoapString &= "            <OperatorID>" & System.Security.SecurityElement.Escape(objClerk.Description) & "</OperatorID>" & vbCrLf
         End If

         szSoapString &= "      </Transaction>" & vbCrLf
         szSoapString &= "</TStream>"


         ' Send the message 
         For iCnt As Integer = 1 To 2
            ' The error state is reset on each attempt so that only the latest attempt's outcome
            ' remains.
            objCreditTransactionResult.m_szError = String.Empty
            objCreditTransactionResult.m_bError = False
            Try
               szResponse = m_objService.CreditTransaction(szSoapString, szPWD)
            Catch ex As Exception
               objCreditTransactionResult.m_szError = ex.Message
               objCreditTransactionResult.m_bError = True
               HandleException(ex, 265)
            End Try
            ' Exits after the first attempt unless it failed with a time-out-like message, so a
            ' declined or otherwise failed send is not repeated; a success exits because IsTimeOut
            ' needs m_bError.
            If Not (objCreditTransactionResult.IsTimeOut) Then Exit For
         Next

         If Not (objCreditTransactionResult.m_bError) Then
            If Not (szResponse Is Nothing) AndAlso (szResponse.Length > 0) Then

               Dim objXmlDocument As New XmlDocument
               ' With no resolver, LoadXml does not fetch external DTDs or entities from the
               ' reply.
               objXmlDocument.XmlResolver = Nothing

               Try
                  objXmlDocument.LoadXml(szResponse)
               Catch ex As Exception
                  objCreditTransactionResult.m_szError = ex.Message
                  objCreditTransactionResult.m_bError = True
               End Try

               If Not (objCreditTransactionResult.m_bError) Then

                  objCreditTransactionResult.m_szResponseOrigin = GetXMLElement(objXmlDocument, "ResponseOrigin")
                  objCreditTransactionResult.m_szDSIXReturnCode = GetXMLElement(objXmlDocument, "DSIXReturnCode")
                  objCreditTransactionResult.CmdStatus = GetXMLElement(objXmlDocument, "CmdStatus")
                  objCreditTransactionResult.TextResponse = GetXMLElement(objXmlDocument, "TextResponse")
                  objCreditTransactionResult.m_szUserTraceData = GetXMLElement(objXmlDocument, "UserTraceData")
                  objCreditTransactionResult.m_szMerchantID = GetXMLElement(objXmlDocument, "MerchantID")
                  objCreditTransactionResult.m_szAcctNo = GetXMLElement(objXmlDocument, "AcctNo")
                  objCreditTransactionResult.m_szExpDate = GetXMLElement(objXmlDocument, "ExpDate")
                  objCreditTransactionResult.m_szCardType = GetXMLElement(objXmlDocument, "CardType")
                  objCreditTransactionResult.TranCode = GetXMLElement(objXmlDocument, "TranCode")
                  objCreditTransactionResult.AuthCode = GetXMLElement(objXmlDocument, "AuthCode")
                  objCreditTransactionResult.m_szCaptureStatus = GetXMLElement(objXmlDocument, "CaptureStatus")
                  objCreditTransactionResult.RefNo = GetXMLElement(objXmlDocument, "RefNo")
                  objCreditTransactionResult.InvoiceNo = GetXMLElement(objXmlDocument, "InvoiceNo")
                  objCreditTransactionResult.OperatorID = GetXMLElement(objXmlDocument, "OperatorID")
                  objCreditTransactionResult.Memo = GetXMLElement(objXmlDocument, "Memo")
                  objCreditTransactionResult.m_dPurchase = GetXMLElementDecimal(objXmlDocument, "Purchase")
                  ' This authorized value is what a later ReverseTransaction sends as the void
                  ' amount.
                  objCreditTransactionResult.m_dAuthorizedValue = GetXMLElementDecimal(objXmlDocument, "Authorize")
                  objCreditTransactionResult.m_szAcqRefData = GetXMLElement(objXmlDocument, "AcqRefData")
                  objCreditTransactionResult.RecordNo = GetXMLElement(objXmlDocument, "RecordNo")
                  objCreditTransactionResult.m_szProcessData = GetXMLElement(objXmlDocument, "ProcessData")

                  ' Return amounts come back with the sign flipped, so a return the server reports
                  ' as 12.50 is stored as -12.50.
                  If objCreditTransactionResult.m_eTransType = eNumTransType.eRefund Then
                     objCreditTransactionResult.m_dPurchase = objCreditTransactionResult.m_dPurchase * -1
                     objCreditTransactionResult.m_dAuthorizedValue = objCreditTransactionResult.m_dAuthorizedValue * -1
                  End If

                  ' The same Approved check as the void path; TextResponse becomes the error text
                  ' on any other status.
                  If objCreditTransactionResult.CmdStatus.ToUpper <> "APPROVED" Then
                     objCreditTransactionResult.m_bError = True
                     objCreditTransactionResult.m_szError = objCreditTransactionResult.TextResponse
                  End If

               End If

            Else
               objCreditTransactionResult.m_bError = True
               objCreditTransactionResult.m_szError = "No Data"
            End If
         End If

      Else
         objCreditTransactionResult.m_bError = True
         objCreditTransactionResult.m_szError = "Failed To Setup Service"
      End If

      Return objCreditTransactionResult

   End Function

   ''' <summary>
   ''' Returns the inner text of the first element with that tag name anywhere in the document, or
   ''' String.Empty when none exists; it never returns Nothing.
   ''' </summary>
   Private Function GetXMLElement(objDoc As XmlDocument, szTagName As String) As String

      Dim objNodeList As XmlNodeList

      objNodeList = objDoc.GetElementsByTagName(szTagName)
      If Not (objNodeList Is Nothing) AndAlso (objNodeList.Count >= 1) Then
         Dim objNode As XmlNode = objNodeList(0)
         If Not (objNode Is Nothing) AndAlso (Not (objNode.InnerText Is Nothing)) Then
            Return objNode.InnerText
         End If
      End If

      Return String.Empty
   End Function

   ''' <summary>
   ''' A missing tag, empty text or text CDec cannot convert gives 0; "12.50" gives 12.5 and "abc"
   ''' gives 0. A real amount of 0 and a failure cannot be told apart.
   ''' </summary>
   Private Function GetXMLElementDecimal(objDoc As XmlDocument, szTagName As String) As Decimal

      Dim objNodeList As XmlNodeList

      objNodeList = objDoc.GetElementsByTagName(szTagName)
      If Not (objNodeList Is Nothing) AndAlso (objNodeList.Count >= 1) Then
         Dim objNode As XmlNode = objNodeList(0)
         If Not (objNode Is Nothing) AndAlso (Not (objNode.InnerText Is Nothing)) Then

            Dim dRet As Decimal = 0

            If objNode.InnerText.Length > 0 Then
               Try
                  dRet = CDec(objNode.InnerText)
               Catch ex As Exception
                  dRet = 0
               End Try
            End If

            Return dRet

         End If
      End If

      Return 0

   End Function

   ''' <summary>
   ''' The request object is created once but has its URL, timeout, proxy and connection options
   ''' reapplied on every call, so property changes on the base class take effect on the next
   ''' transaction.
   ''' </summary>
   Private Function SetupService() As cSetupServiceResult

      Dim objSetupServiceResult As New cSetupServiceResult

      objSetupServiceResult.m_bResult = True
      objSetupServiceResult.m_szError = String.Empty

      ClearExceptions()   ' 20110906

      If m_objService Is Nothing Then
         Try
            m_objService = New cMercuryPaymentsSoapRequests
         Catch ex As Exception
            ' Creation failure keeps m_objService Nothing, so the block below is skipped and the
            ' next call tries to create it again.
            LastException = ex.Message    ' 20110906
            objSetupServiceResult.m_bResult = False
         End Try
      End If

      If Not (m_objService Is Nothing) Then

         Try
            ' Uses the URL stored by the constructor; an exception here fails the setup.
            m_objService.Url = URL
         Catch ex As Exception
            objSetupServiceResult.m_szError = ex.Message
            objSetupServiceResult.m_bResult = False
         End Try

         If objSetupServiceResult.m_bResult Then
            ' Set on each setup; since both send loops may make two attempts, one transaction can
            ' wait through this timeout twice.
            m_objService.Timeout = 70000
            Dim objGetProxyResult = cProxy.GetProxy(m_objThisEcr)
            ' When no proxy is reported, the request object keeps whatever proxy it already had.
            If objGetProxyResult.m_bOK Then
               m_objService.Proxy = objGetProxyResult.m_objProxy
            End If
            m_objService.KeepAliveService = KeepAliveService
            m_objService.SendChunked = SendChunked
         End If

      End If

      ' On failure the error text is rebuilt from LastException, which replaces any message caught
      ' from the URL setter.
      If Not (objSetupServiceResult.m_bResult) Then
         objSetupServiceResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
      End If

      Return objSetupServiceResult

   End Function

   Private Sub CloseService()

      ' Disposing and clearing the field means a later SetupService would create a fresh request
      ' object.
      If Not (m_objService Is Nothing) Then
         m_objService.Dispose()
         m_objService = Nothing
      End If

   End Sub

   ''' <summary>
   ''' Used only for the proxy lookup in SetupService; CreditTransaction takes its own terminal
   ''' record for LaneID and terminal name.
   ''' </summary>
   Private m_objThisEcr As cECRRec = Nothing

   ''' <summary>
   ''' Both global flags are read once here, so later changes to them do not affect this instance;
   ''' keep-alive is on unless the disable flag is set.
   ''' </summary>
   Public Sub New(ByVal objThisEcr As cECRRec,
                  ByVal szAppPath As String,
                  ByVal szURL As String)    ' 20110906
      MyBase.New()
      m_objThisEcr = objThisEcr
      m_eLogId = cLog.eLogType.eEftMercuryPayments
      AppPath = szAppPath
      URL = szURL
      KeepAliveService = Not (cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eDisableEftPosStayConnected))    ' 20110906
      SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eEftSendChunked)  ' 20121016
   End Sub

#Region "IDisposable Support"
   ''' <summary>
   ''' Set after the first Dispose so that later calls do not close the service again.
   ''' </summary>
   Private disposedValue As Boolean ' To detect redundant calls

   ' IDisposable
   Protected Overridable Sub Dispose(disposing As Boolean)
      ' The disposing flag is not checked, so CloseService runs on the first call whichever value
      ' is passed.
      If Not Me.disposedValue Then
         CloseService()
      End If
      Me.disposedValue = True
   End Sub

   ' This code added by Visual Basic to correctly implement the disposable pattern.
   Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(True)
      ' Tells the garbage collector not to run a finalizer for this object, since its resources
      ' are already released.
      GC.SuppressFinalize(Me)
   End Sub
#End Region

End Class
