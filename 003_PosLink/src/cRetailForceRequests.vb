''' <summary>
''' Wraps the REST API of a remote fiscalisation service for one till, with the ECR record, base
''' URL, API key and secret, store location and company search key all fixed in the constructor.
''' Before each call, the public operations run GetClientId to resolve and cache the service's
''' client id for this store, terminal and identification. GetClientId first looks for a matching
''' client in the service's client list and activates a new one through ActivatePosClient only when
''' none matches. The usual order is InitClient, then CreateDocument, ValidateDocument and
''' StoreDocument or CancelDocument. InitClient also connects the client to the cloud and starts the
''' TSS once. Each call is logged with the key and secret masked. Failures come back as result
''' objects with an error flag and text, built by DecodeError from the error body, and are never
''' raised as exceptions.
''' </summary>
Public Class cRetailForceRequests
	Implements IDisposable

	''' <summary>
	''' Document kinds as the service numbers them; CreateDocument sends the number itself in the
	''' query, so Invoice goes out as documentType=1 and EndOfDay as documentType=99.
	''' </summary>
	Public Enum eDocumentType
		Receipt = 0
		Invoice = 1
		DeliveryNote = 2
		PayOut = 10
		PayIn = 11
		ProformaInvoice = 12
		CustomerOrder = 13
		PreliminaryReceipt = 14
		LongTermOrder = 80
		OpeningBalance = 90
		CashCheck = 98
		EndOfDay = 99
		Inventory = 100
		Purchase = 101
		NullReceipt = 1000
		PrintingReceipt = 1001
		MiscellaneousNonFiscal = 1100
		''' <summary>
		''' Shares the value 0 with Receipt, so every SaleReceipt is indistinguishable from a
		''' Receipt once converted, and DocumentTypeString labels it "[0] - Receipt".
		''' </summary>
		SaleReceipt = Receipt
	End Enum

	''' <summary>
	''' Implicitly numbered, so Cancellation is 0 and Predecessor is 1.
	''' </summary>
	Public Enum eReferenceType
		Cancellation
		Predecessor
	End Enum

	''' <summary>
	''' Item to Booking take 0 to 3 implicitly, then SubTotal and Total jump to 9 and 10.
	''' </summary>
	Public Enum eDocumentPositionType
		Item
		SubItem
		Text
		Booking
		SubTotal = 9
		Total = 10
	End Enum

	''' <summary>
	''' Numbered implicitly in declaration order, from Cash = 0 through CreditNote = 15.
	''' </summary>
	Public Enum ePaymentTypes
		Cash
		EcCard
		CreditCard
		SinglePurposeVoucher
		MultiPurposeVoucher
		PaymentProvider
		Deposit
		Nocash
		None
		Crypto
		MobilePhoneApps
		BankAccount
		CustomerCard
		Loyalty
		Check
		CreditNote
	End Enum

	''' <summary>
	''' Implicit numbering resumes after each explicit value, so PayIn is 11, CashDifference 91,
	''' GrantGenuine 92 and GrantUnreal 93.
	''' </summary>
	Public Enum eBusinessTransType
		Revenue
		Discount
		DepositOnEmpties
		SinglePurposeVoucher
		MultiPurposeVoucher
		Tip
		CompanyTip
		Deposit
		PayOut = 10
		PayIn
		MoneyTransfer = 90
		CashDifference
		GrantGenuine
		GrantUnreal
	End Enum

	''' <summary>
	''' The fiscal engine's names for a line's business transaction, each sent as the
	''' eBusinessTransType number it is: a refund or a cancelled stored-value card is revenue or a
	''' multi-purpose voucher with a negative value.
	''' </summary>
	Public Enum eBusinessTransactionTypes
		Sale = eBusinessTransType.Revenue
		Refund = eBusinessTransType.Revenue
		Deposit = eBusinessTransType.Deposit
		CashWithdrawal = eBusinessTransType.PayOut
		CashDeposit = eBusinessTransType.PayIn
		StoredValueCard = eBusinessTransType.MultiPurposeVoucher
		StoredValueCardCancellation = eBusinessTransType.MultiPurposeVoucher
	End Enum

	''' <summary>
	''' One company identification of a client; Management_Clients and InitClientId match Type by
	''' its bracketed numeric prefix, such as "[1]", and Identification by exact equality with the
	''' search text.
	''' </summary>
	Public Class IdentificationRec
		Public Type As String
		Public Identification As String = ""

	End Class

	Public Class AddressRec
		Public Street As String
		Public StreetNumber As String
		Public PostalCode As String
		Public City As String
		Public CountryCode As String

	End Class

	Public Class CashRegisterRec
		Public Id As String
		Public Brand As String
		Public Modelname As String
		Public SerialNumber As String
		Public CurrencyIsoCode As String

	End Class

	Public Class TseParameter
		Public ParameterName As String
		Public ParameterValue As String

	End Class

	Public Class TaxonomyFileStoreConfiguration
		Public LocalStorePath As String
		Public Compress As String

	End Class

	''' <summary>
	''' One client as the service's management/clients endpoints return it, deserialized by
	''' Newtonsoft.Json; StoreNumber and TerminalNumber are compared with the location and the
	''' zero-padded terminal string to decide whether a client belongs to this till.
	''' </summary>
	Public Class ClientRec
		Public UniqueClientId As String
		Public LicenseConsumerId As String
		Public UsedVersion As String
		Public DistributerId As String
		Public LicenseKey As String
		Public FiscalCountry As String
		Public FiscalRegion As String
		Public CompanyName As String
		Public CompanyAddress As AddressRec
		Public CompanyIdentification As List(Of IdentificationRec)
		Public CompanyVatNumber As String
		Public CompanyTaxNumber As String
		Public FiscalYearStartMonth As Integer
		Public StoreNumber As String
		Public StoreName As String
		Public StoreAddress As AddressRec
		Public TerminalNumber As String
		Public CashRegister As CashRegisterRec
		Public TestClient As Boolean
		Public FiscalModulImplementationConfiguration As ModuleImplementationConfiguration
		Public SimpleCashPointClosing As Boolean
	End Class

	Public Class TseRec
		Public TseDriver As String
		Public TseId As String
		Public TseGuid As String
		Public UseTseGuid As Boolean
		Public TseParameter As List(Of TseParameter)

	End Class

	Public Class ModuleImplementationConfiguration
		Public PrimaryTse As TseRec
		Public FiscalCountry As String
		Public TaxonomyFileStoreConfiguration As TaxonomyFileStoreConfiguration
		Public TaxonomyCloudStoreConfiguration As TaxonomyFileStoreConfiguration

	End Class

	''' <summary>
	''' Result of listing every client; Management_Clients sets m_objThisClientRec to the client
	''' matching this till and identification, and m_bFoundCompany when any client carries the
	''' identification, whatever its store or terminal.
	''' </summary>
	Public Class cClientsResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_ClientRecs As List(Of ClientRec)
		Public m_objThisClientRec As ClientRec
		Public m_bFoundCompany As Boolean = False
		''' <summary>
		''' A parse failure is caught and recorded in m_bError and m_szError, leaving m_ClientRecs
		''' Nothing, so Management_Clients skips its matching loop and returns no client.
		''' </summary>
		Public Sub Decode(ByVal objDecoder As EposDatabase.cSimpleJSONRead)
			Try
				m_ClientRecs = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of ClientRec))(objDecoder.Json)
			Catch ex As Exception
				m_bError = True
				m_szError = "Decode Error: " & ex.Message
			End Try
		End Sub

	End Class

	''' <summary>
	''' m_szClientId holds the id the activation call returned, already stripped of JSON quotes.
	''' </summary>
	Public Class cActivatePosClientResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_szClientId As String = ""
	End Class

	''' <summary>
	''' m_szJson carries the end-of-day document body exactly as the service returned it, for the
	''' caller to parse.
	''' </summary>
	Public Class cGetEodResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_szClientId As String = ""
		Public m_szJson As String = ""
		Public m_szDocGuid As String = ""
	End Class

	''' <summary>
	''' Filled by CreateDocument; the number, revision and start time are copied out of the decoded
	''' DocumentRec so callers need not walk the nested object.
	''' </summary>
	Public Class cCreateDocumentResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_szClientId As String = ""
		Public m_eDocumentType As eDocumentType
		Public m_szFiscalDocumentNumber As String = ""
		Public m_lDocRevision As Long
		Public m_lDocStartTime As Long
		Public m_objDocument As DocumentRec
		Public Sub Decode(ByVal szJson As String)
			Try
				m_objDocument = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DocumentRec)(szJson)
			Catch ex As Exception
				m_bError = True
				m_szError = "Decode Error: " & ex.Message
			End Try
			' Whenever a document did decode, AdditionalFields is forced non-null, so later reads
			' of its revision or TSS fields need no null check.
			If (Not m_objDocument Is Nothing) Then
				If (m_objDocument.AdditionalFields Is Nothing) Then
					m_objDocument.AdditionalFields = New AdditionalFieldsRec
				End If
			End If
		End Sub

	End Class

	Public Class TaxPositionsRec
		Public VatIdentification As Integer
		Public VatLabel As String
		Public VatPercent1 As Double
		Public VatAmount As Double
		Public NetAmount As Double
		Public GrossAmount As Double

	End Class

	Public Class AdditionalFieldsRec
		Public QrCodeDataString As String
		Public TransactionStartTime As Long
		Public TransactionEndTime As Long
		Public ProcessData As String
		Public ProcessType As String
		Public TseSerial As String
		Public TseTimeFormat As String
		Public TseHashAlgorithm As String
		Public TsePublicKey As String
		Public TseSignatureCounter As Long
		Public TseCertificate As String
		Public FiscalDocumentRevision As Long
	End Class

	''' <summary>
	''' The document shape the service returns from createDocument, storeDocument and
	''' cancelDocument; strings default to empty so an absent number or revision reads as "".
	''' </summary>
	Public Class DocumentRec
		Public FiscalCountry As String
		Public FiscalisationDocumentNumber As Long
		Public FiscalDocumentNumber As String = ""
		Public FiscalDocumentRevision As String = ""
		Public TaxPositions As TaxPositionsRec
		Public FiscalDocumentStartTime As Long
		Public ProcessStartTime As Long
		Public ErrorDescription As String
		Public CashRegisterId As String
		Public Signature As String
		Public UserMessage As String
		Public PrintMessage As String
		Public RequestTime As DateTime
		Public RequestCompletionTime As DateTime
		Public RetailForceReceiptId As String
		Public AdditionalFields As AdditionalFieldsRec

	End Class

	''' <summary>
	''' One entry of the error list the validateDocument endpoint returns.
	''' </summary>
	Public Class cErrorRec
		Public level As String
		Public errorLevel As String
		Public errorText As String
		Public errorSource As String

	End Class

	''' <summary>
	''' m_arrErrors is decoded from the response body even when the status turns out not to be 200,
	''' so a rejected document can still carry its error list alongside "Invalid Status Code".
	''' </summary>
	Public Class cValidateDocumentResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_szClientId As String = ""
		Public m_arrErrors As List(Of cErrorRec)
		Public m_szOrderJson As String
		Public Sub Decode(ByVal szJson As String)
			Try
				m_arrErrors = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of cErrorRec))(szJson)
			Catch ex As Exception
				m_bError = True
				m_szError = "Decode Error: " & ex.Message
			End Try
		End Sub

	End Class

	''' <summary>
	''' m_objResponse is decoded before the status is checked, so it may be filled even when
	''' m_bError ends up True because of an unexpected status.
	''' </summary>
	Public Class cStoreDocumentResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_szClientId As String = ""
		Public m_objResponse As DocumentRec
		Public m_szOrderJson As String
		Public Sub Decode(ByVal szJson As String)
			Try
				m_objResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DocumentRec)(szJson)
			Catch ex As Exception
				m_bError = True
				m_szError = "Decode Error: " & ex.Message
			End Try
		End Sub

	End Class

	Public Class cSubmitDocumentResult
		Public m_bError As Boolean
		Public m_szError As String = ""
	End Class

	Public Class UserRec
		Public Id As String
		Public Caption As String

	End Class

	Public Class DocumentPositionItem
		Public ItemCaption As String
		Public Type As String ' use eDocumentPositionType
		Public InHouse As Boolean
		Public Quantity As Double
		Public ItemId As String
		Public BaseNetValue As Double
		Public BaseGrossValue As Double
		Public BaseTaxValue As Double
		Public BusinessTransactionType As String ' use eBusinessTransType
		Public VatIdentification As Integer
		Public VatPercent As Double
		Public NetValue As Double
		Public GrossValue As Double
		Public TaxValue As Double
		Public PositionNumber As Integer
		Public CancellationPosition As Boolean

	End Class

	Public Class FiscalDocumentRec
		Public ModelVersion As String
		Public UniqueClientId As String
		Public AutomaticVatCalculation As Integer
		Public DocumentGuid As String
		Public DocumentId As String
		Public DocumentNumber As String
		Public CreateDate As DateTime
		Public BookDate As DateTime
		Public DocumentType As eDocumentType
		Public User As UserRec
		Public Positions As List(Of DocumentPositionItem)
	End Class

	Public Class cInitTssResult
		Public m_bError As Boolean
		Public m_szError As String = ""
	End Class

	''' <summary>
	''' m_bTssInit is copied from the cached client record by CloudConnect; m_bCloudConnectError is
	''' set only by InitClient's connect attempts.
	''' </summary>
	Public Class cResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_bTssInit As Boolean
		Public m_bCloudConnectError As Boolean

	End Class

	Public Class cInitClientResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_objClientRec As ClientRec
		''' <summary>
		''' Same catch-and-flag pattern as the other Decode methods: a malformed body sets m_bError
		''' and leaves m_objClientRec Nothing.
		''' </summary>
		Public Sub Decode(ByVal objDecoder As EposDatabase.cSimpleJSONRead)
			Try
				m_objClientRec = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ClientRec)(objDecoder.Json)
			Catch ex As Exception
				m_bError = True
				m_szError = "Decode Error: " & ex.Message
			End Try
		End Sub
	End Class

	''' <summary>
	''' Supplies EcrNo for the terminal string and the client-id cache key, and PosLinkVersion for
	''' the request version string.
	''' </summary>
	Dim m_objThisEcr As EposDatabase.cECRRec
	Dim m_szAppPath As String
	Dim m_eLogId As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.RetailForce
	Dim m_szBaseURL As String
	Dim m_szApiKey As String
	Dim m_szApiSecret As String
	Dim m_iTimeOut As Integer
	Dim m_szLocation As String
	Dim m_szCompanyCode As String
	''' <summary>
	''' Held as an Integer and cast to eIdentificationType where an enum is needed; CStr of it gives
	''' the plain number used in "[n]" prefixes and in the stored-record lookup.
	''' </summary>
	Dim m_eIdSearchType As Integer
	Dim m_szSearchText As String = ""
	Dim m_bKeepAliveService As Boolean
	Dim m_bSendChunked As Boolean

	''' <summary>
	''' A fresh request object per call, so nothing is shared between requests except these
	''' settings. The terminal goes out numerically: EcrNo 7 becomes "007" and then 7.
	''' </summary>
	Private Function InitWebRequest() As EposWebComms.cWebRequest
		Dim objInit As New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)

		objInit.Location = m_szLocation
		objInit.Terminal = CInt(TerminalString)
		objInit.CompanyCode = m_szCompanyCode
		objInit.TimeOutSeconds = m_iTimeOut
		objInit.CompanyCode = m_szCompanyCode

		Return objInit
	End Function

	''' <summary>
	''' Blanks the trimmed secret and the key in both raw and URL-encoded form, because the key
	''' appears URL-encoded in query strings and the secret as a quoted request body. The encoded
	''' key is replaced first. Only URLs and bodies pass through here; response data is logged as
	''' received.
	''' </summary>
	Private Function MaskSecrets(ByVal szText As String) As String
		If String.IsNullOrEmpty(szText) Then
			Return szText
		End If
		Dim szMasked As String = szText
		If ApiSecret.Length > 0 Then
			szMasked = szMasked.Replace(ApiSecret, "***")
		End If
		If ApiKey.Length > 0 Then
			Dim szEncodedKey As String = EposDatabase.cUtilities.UrlEncode(ApiKey)
			If Not String.IsNullOrEmpty(szEncodedKey) Then
				szMasked = szMasked.Replace(szEncodedKey, "***")
			End If
			szMasked = szMasked.Replace(ApiKey, "***")
		End If
		Return szMasked
	End Function

	''' <summary>
	''' Logs the masked URL, sends a JSON GET that accepts text/plain, and logs the body or the
	''' error with its status. The result goes back unchanged for the caller to interpret.
	''' </summary>
	Private Function DoGETRequest(ByVal szURL As String) As EposWebComms.cWebRequest.cWebRequestResult
		Dim objHeaderData As EposWebComms.cWebRequest.cHeaderInfo = New EposWebComms.cWebRequest.cHeaderInfo
		Dim objWebRequest As EposWebComms.cWebRequest = InitWebRequest()

		EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "HTTP GET -> " & MaskSecrets(szURL))
		Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = objWebRequest.DoGETRequest(szURL, objHeaderData, "application/json", "text/plain")

		If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "GOT -> " & objResult.m_szData & " Status: " & CInt(objResult.m_iStatusCode))
		Else
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ERROR -> " & objResult.m_szError & " Status: " & CInt(objResult.m_iStatusCode))
		End If

		Return objResult
	End Function

	''' <summary>
	''' PUT always sends the json-patch content type; an empty body is sent but not logged.
	''' </summary>
	Private Function DoPUTRequest(ByVal szURL As String, ByVal szData As String) As EposWebComms.cWebRequest.cWebRequestResult
		Dim objHeaderData As EposWebComms.cWebRequest.cHeaderInfo = New EposWebComms.cWebRequest.cHeaderInfo
		Dim objWebRequest As EposWebComms.cWebRequest = InitWebRequest()

		EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "HTTP PUT -> " & MaskSecrets(szURL))
		If (szData.Length > 0) Then
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "PUT BODY -> " & MaskSecrets(szData))
		End If

		Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = objWebRequest.DoPUTRequest(szURL, objHeaderData, szData, "application/json-patch+json", "text/plain")

		If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "GOT -> " & objResult.m_szData & " Status: " & CInt(objResult.m_iStatusCode))
		Else
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ERROR -> " & objResult.m_szError & " Status: " & CInt(objResult.m_iStatusCode))
		End If

		Return objResult
	End Function

	Private m_szVersionString As String = String.Empty

	Dim m_szClientId As String = ""
	''' <summary>
	''' Cached client id together with the location, search type, search text and ECR number it was
	''' resolved for; GetClientId compares these keys to decide whether the id is still valid.
	''' </summary>
	Dim m_objClientId As EposDatabase.cFiscalisationClientID.cFiscalisationClientIDRec = Nothing
	''' <summary>
	''' Empty until a client record is cached, so every caller tests ClientId.Length after
	''' GetClientId to detect failure.
	''' </summary>
	Public ReadOnly Property [ClientId]() As String
		Get
			If m_objClientId Is Nothing Then
				Return String.Empty
			Else
				Return m_objClientId.ClientId
			End If
		End Get
	End Property
	''' <summary>
	''' The only request helper whose content type the caller chooses: "application/json" for
	''' documents and cloud connect, json-patch for TSS initialisation.
	''' </summary>
	Private Function DoPOSTRequest(ByVal szURL As String, ByVal szData As String, ByVal szContentType As String) As EposWebComms.cWebRequest.cWebRequestResult
		Dim objHeaderData As EposWebComms.cWebRequest.cHeaderInfo = New EposWebComms.cWebRequest.cHeaderInfo
		Dim objWebRequest As EposWebComms.cWebRequest = InitWebRequest()

		EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "HTTP POST -> " & MaskSecrets(szURL))

		If (szData.Length > 0) Then
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "POST BODY -> " & MaskSecrets(szData))
		End If

		Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = objWebRequest.DoPostRequest(szURL, objHeaderData, szData, szContentType, "text/plain")

		If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "GOT -> " & objResult.m_szData & " Status: " & CInt(objResult.m_iStatusCode))
		Else
			EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ERROR -> " & objResult.m_szError & " Status: " & CInt(objResult.m_iStatusCode))
		End If

		Return objResult
	End Function

	''' <summary>
	''' Builds the Type query value for ActivatePosClient; only VAT and tax numbers have labels, and
	''' any other type yields an empty string.
	''' </summary>
	Private Function GetTypeString(ByVal eType As EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType) As String
		Select Case eType
			Case EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType.eVatNumber
				Return "[0] = VatNumber"
			Case EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType.eTaxNumber
				Return "[1] = TaxNumber"
			Case Else
				Return String.Empty
		End Select

	End Function

	''' <summary>
	''' Label of the form "[number] - Name" for each document type; values outside the enum return
	''' "".
	''' </summary>
	Private Function DocumentTypeString(ByVal eDocType As eDocumentType) As String
		Select Case eDocType
			Case eDocumentType.Receipt
				Return "[0] - Receipt"
			Case eDocumentType.Invoice
				Return "[1] - Invoice"
			Case eDocumentType.DeliveryNote
				Return "[2] - DeliveryNote"
			Case eDocumentType.PayOut
				Return "[10] - PayOut"
			Case eDocumentType.PayIn
				Return "[11] - PayIn"
			Case eDocumentType.ProformaInvoice
				Return "[12] - ProformaInvoice"
			Case eDocumentType.CustomerOrder
				Return "[13] - CustomerOrder"
			Case eDocumentType.PreliminaryReceipt
				Return "[14] - PreliminaryReceipt"
			Case eDocumentType.LongTermOrder
				Return "[80] - LongTermOrder"
			Case eDocumentType.OpeningBalance
				Return "[90] - OpeningBalance"
			Case eDocumentType.CashCheck
				Return "[98] - CashCheck"
			Case eDocumentType.EndOfDay
				Return "[99] - EndOfDay"
			Case eDocumentType.Inventory
				Return "[100] - Inventory"
			Case eDocumentType.Purchase
				Return "[101] - Purchase"
			Case eDocumentType.NullReceipt
				Return "[1000] - NullReceipt"
			Case eDocumentType.PrintingReceipt
				Return "[1001] - PrintingReceipt"
			Case eDocumentType.MiscellaneousNonFiscal
				Return "[1100] - MiscellaneousNonFiscal"
			Case Else
				Return ""
		End Select
	End Function

	''' <summary>
	''' Midnight timestamp in ISO form with two-digit month and day; month 3, day 5 gives
	''' "year-03-05T00:00:00".
	''' </summary>
	Private Function MakeUrlDate(ByVal dtDate As Date) As String
		Return (dtDate.Year & "-" & dtDate.Month.ToString.PadLeft(2, "0"c) & "-" & dtDate.Day.ToString.PadLeft(2, "0"c) & "T00:00:00")
	End Function

	''' <summary>
	''' Asks the service which VAT identification it uses for a rate on today's date. The rate is
	''' written in invariant culture so 7.5 goes out as "7.5", not "7,5". Only status 200 counts as
	''' success, and then m_dRate keeps the requested rate.
	''' </summary>
	Public Function GetVatId(ByVal dTaxRate As Double) As EposDatabase.cFiscalisationVatId.cFiscalisationVatIdRec
		Dim objVatIdRec As New EposDatabase.cFiscalisationVatId.cFiscalisationVatIdRec
		GetClientId()

		If ClientId.Length > 0 Then
			Dim szURL As String = MakeURL("information/client/" & ClientId & "/getVatIdentification?vatPercent=" & dTaxRate.ToString(Globalization.CultureInfo.InvariantCulture) & "&requestDate=" & MakeUrlDate(Date.Now))

			Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoGETRequest(szURL)
			If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
				' it's an error
				Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)
				objVatIdRec.m_bError = True
				' DecodeError receives the status code ByRef, so afterwards it holds the code from
				' the error body, or 9999 when the body has no statusCode.
				DecodeError(objJson, objReqRes, objVatIdRec.m_szError, objReqRes.m_iStatusCode)
			Else
				If objReqRes.m_iStatusCode = Net.HttpStatusCode.OK Then
					' must be 200 ok for success
					objVatIdRec.m_bError = False
					objVatIdRec.Decode(objReqRes.m_szData)
					objVatIdRec.m_dRate = dTaxRate
				Else
					objVatIdRec.m_bError = True
					objVatIdRec.m_szError = "No Data"
				End If
			End If
		Else
			objVatIdRec.m_bError = True
			objVatIdRec.m_szError = "Failed To Get Client Id"
		End If

		Return objVatIdRec
	End Function

	''' <summary>
	''' POSTs the document JSON to validateDocument with cancellation and reprint both off. The
	''' original JSON stays in m_szOrderJson, so the caller still has what was sent when validation
	''' fails.
	''' </summary>
	Public Function ValidateDocument(ByVal szData As String) As cValidateDocumentResult
		Dim objVaidateResult As New cValidateDocumentResult

		objVaidateResult.m_szOrderJson = szData
		GetClientId()

		If ClientId.Length > 0 Then
			objVaidateResult.m_szClientId = ClientId
			Dim szURL As String = MakeURL("transactions/validateDocument?cancelledDocument=false&reprintDocument=false")
			Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoPOSTRequest(szURL, szData, "application/json")
			If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
				' it's an error
				Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)
				objVaidateResult.m_bError = True
				DecodeError(objJson, objReqRes, objVaidateResult.m_szError, objReqRes.m_iStatusCode)
			Else
				objVaidateResult.m_bError = False
				objVaidateResult.Decode(objReqRes.m_szData)
				If objReqRes.m_iStatusCode = Net.HttpStatusCode.OK Then
					' must be 200 ok for success
				Else
					objVaidateResult.m_bError = True
					objVaidateResult.m_szError = "Invalid Status Code " & CInt(objReqRes.m_iStatusCode)
				End If
			End If
		Else
			objVaidateResult.m_bError = True
			objVaidateResult.m_szError = "Failed To Get Client Id"
		End If

		Return objVaidateResult
	End Function

	''' <summary>
	''' Unlike CancelDocument, success depends on the status the caller names, so an endpoint
	''' answering 201 Created can be accepted by passing that value.
	''' </summary>
	Public Function StoreDocument(ByVal szData As String, ByVal eExprectedStatus As Net.HttpStatusCode) As cStoreDocumentResult
		Dim objStoreResult As New cStoreDocumentResult

		objStoreResult.m_szOrderJson = szData
		GetClientId()

		If ClientId.Length > 0 Then
			objStoreResult.m_szClientId = ClientId
			Dim szURL As String = MakeURL("transactions/storeDocument")
			Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoPOSTRequest(szURL, szData, "application/json")
			If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
				' it's an error
				Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)
				objStoreResult.m_bError = True
				DecodeError(objJson, objReqRes, objStoreResult.m_szError, objReqRes.m_iStatusCode)
			Else
				objStoreResult.m_bError = False
				objStoreResult.Decode(objReqRes.m_szData)
				If objReqRes.m_iStatusCode = eExprectedStatus Then
					' must be the expected status for success
				Else
					objStoreResult.m_bError = True
					objStoreResult.m_szError = "Invalid Status Code " & CInt(objReqRes.m_iStatusCode)
				End If
			End If
		Else
			objStoreResult.m_bError = True
			objStoreResult.m_szError = "Failed To Get Client Id"
		End If

		Return objStoreResult
	End Function

	''' <summary>
	''' Same flow as StoreDocument but posts to cancelDocument and accepts only 200.
	''' </summary>
	Public Function CancelDocument(ByVal szData As String) As cStoreDocumentResult
		Dim objStoreResult As New cStoreDocumentResult

		objStoreResult.m_szOrderJson = szData
		GetClientId()

		If ClientId.Length > 0 Then
			objStoreResult.m_szClientId = ClientId
			Dim szURL As String = MakeURL("transactions/cancelDocument")
			Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoPOSTRequest(szURL, szData, "application/json")
			If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
				' it's an error
				Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)
				objStoreResult.m_bError = True
				DecodeError(objJson, objReqRes, objStoreResult.m_szError, objReqRes.m_iStatusCode)
			Else
				objStoreResult.m_bError = False
				objStoreResult.Decode(objReqRes.m_szData)
				If objReqRes.m_iStatusCode = Net.HttpStatusCode.OK Then
					' must be 200 ok for success
				Else
					objStoreResult.m_bError = True
					objStoreResult.m_szError = "Invalid Status Code " & CInt(objReqRes.m_iStatusCode)
				End If
			End If
		Else
			objStoreResult.m_bError = True
			objStoreResult.m_szError = "Failed To Get Client Id"
		End If

		Return objStoreResult
	End Function

	''' <summary>
	''' Requests the end-of-day document without closing the month, and hands back the raw body
	''' without checking the status code.
	''' </summary>
	Public Function GetEndOfDayDoc() As cGetEodResult
		Dim objGetEod As New cGetEodResult

		GetClientId()

		If ClientId.Length > 0 Then
			objGetEod.m_szClientId = ClientId
			Dim szURL As String = MakeURL("closing/" & EposDatabase.cUtilities.UrlEncode(ClientId) & "/endofdayDocument")
			szURL &= "?closeMonth=false"
			Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoGETRequest(szURL)
			If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
				' it's an error
				Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)
				objGetEod.m_bError = True
				DecodeError(objJson, objReqRes, objGetEod.m_szError, objReqRes.m_iStatusCode)
			Else
				objGetEod.m_bError = False
				objGetEod.m_szJson = objReqRes.m_szData
			End If
		Else
			objGetEod.m_bError = True
			objGetEod.m_szError = "Failed To Get Client Id"
		End If

		Return objGetEod
	End Function

	''' <summary>
	''' Asks the service to open a new document of the given type with an empty PUT body; the number
	''' goes out via CInt, so EndOfDay becomes documentType=99.
	''' </summary>
	Public Function CreateDocument(ByVal eDocType As eDocumentType) As cCreateDocumentResult
		Dim objCreateDoc As New cCreateDocumentResult
		objCreateDoc.m_eDocumentType = eDocType

		GetClientId()

		If ClientId.Length > 0 Then
			objCreateDoc.m_szClientId = ClientId
			Dim szData As String = ""
			Dim szURL As String = MakeURL("transactions/createDocument")
			szURL &= "?uniqueClientId=" & EposDatabase.cUtilities.UrlEncode(ClientId)
			szURL &= "&documentType=" & CInt(eDocType)
			Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoPUTRequest(szURL, szData)
			If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
				' it's an error
				Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)
				objCreateDoc.m_bError = True
				DecodeError(objJson, objReqRes, objCreateDoc.m_szError, objReqRes.m_iStatusCode)
			Else
				objCreateDoc.m_bError = False

				objCreateDoc.Decode(objReqRes.m_szData)

				' When decoding failed, m_objDocument is Nothing and the number, revision and
				' start time keep their defaults of "", 0 and 0.
				If Not objCreateDoc.m_objDocument Is Nothing Then
					objCreateDoc.m_szFiscalDocumentNumber = objCreateDoc.m_objDocument.FiscalDocumentNumber
					If Not objCreateDoc.m_objDocument.AdditionalFields Is Nothing Then
						objCreateDoc.m_lDocRevision = objCreateDoc.m_objDocument.AdditionalFields.FiscalDocumentRevision
					End If
					objCreateDoc.m_lDocStartTime = objCreateDoc.m_objDocument.FiscalDocumentStartTime
				End If
			End If
		Else
			objCreateDoc.m_bError = True
			objCreateDoc.m_szError = "Failed To Get Client Id"
		End If

		Return objCreateDoc
	End Function

	''' <summary>
	''' Resolves the client id lazily. Any change in location, search type, search text or ECR
	''' number since the last lookup, or an empty cached id, forces a new lookup. A lookup takes the
	''' matching client from the full list. When the list call succeeds but nothing matches, it
	''' activates a new client. When the list call fails, no activation is tried and the cache is
	''' left as it was.
	''' </summary>
	Private Sub GetClientId()
		Dim bNeedsALookup As Boolean = False

		If (m_objClientId Is Nothing) Then
			bNeedsALookup = True
		Else
			If m_objClientId.m_szLocation <> m_szLocation Then
				bNeedsALookup = True
			End If
			If m_objClientId.m_eType <> m_eIdSearchType Then
				bNeedsALookup = True
			End If
			If m_objClientId.SearchType <> m_szSearchText Then
				bNeedsALookup = True
			End If
			If m_objClientId.m_iEcrNo <> m_objThisEcr.EcrNo Then
				bNeedsALookup = True
			End If
			If m_objClientId.ClientId.Length = 0 Then
				bNeedsALookup = True
			End If
		End If

		If bNeedsALookup Then
			Dim objReadClients As cClientsResult = Management_Clients(CType(m_eIdSearchType, EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType), m_szSearchText)

			If Not objReadClients.m_objThisClientRec Is Nothing Then
				m_objClientId = New EposDatabase.cFiscalisationClientID.cFiscalisationClientIDRec
				m_objClientId.m_eType = CType(m_eIdSearchType, EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType)
				m_objClientId.SearchType = m_szSearchText
				m_objClientId.m_szLocation = m_szLocation
				m_objClientId.m_iEcrNo = m_objThisEcr.EcrNo
				m_objClientId.ClientId = objReadClients.m_objThisClientRec.UniqueClientId
				' GetTssInit runs before Update so the rebuilt record carries a TSS state for the
				' id found in the list, not a plain default.
				m_objClientId.GetTssInit()
				m_objClientId.Update()
			ElseIf Not objReadClients.m_bError Then
				Dim objActivateRes As cActivatePosClientResult = ActivatePosClient()
				If Not objActivateRes.m_bError Then
					m_objClientId = New EposDatabase.cFiscalisationClientID.cFiscalisationClientIDRec
					m_objClientId.m_eType = CType(m_eIdSearchType, EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType)
					m_objClientId.SearchType = m_szSearchText
					m_objClientId.m_szLocation = m_szLocation
					m_objClientId.m_iEcrNo = m_objThisEcr.EcrNo
					m_objClientId.ClientId = objActivateRes.m_szClientId
					' A freshly activated client has never had its TSS started, so InitClient's
					' InitTss call will run for it.
					m_objClientId.m_bTssInit = False
					m_objClientId.Update()
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Starts the TSS once per client. The body returned by GET document/{id}/start is posted
	''' unchanged to clients/initialize, so the order of the two calls matters. Either call outside
	''' 200 to 299 fails the whole step. Only full success sets the flag through SetTssInit, and a
	''' second call reports "Tss Already Initialized".
	''' </summary>
	Public Function InitTss() As cInitTssResult
		Dim objTssInitResult As New cInitTssResult

		GetClientId()

		If ClientId.Length > 0 Then
			If Not m_objClientId.m_bTssInit Then
				Dim szURL As String = MakeURL("transactions/document/") & ClientId & "/start"
				Dim objGet As EposWebComms.cWebRequest.cWebRequestResult = DoGETRequest(szURL)
				If objGet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
					' it's an error
					Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objGet.m_szError)

					objTssInitResult.m_bError = True
					DecodeError(objJson, objGet, objTssInitResult.m_szError, objGet.m_iStatusCode)
				ElseIf CInt(objGet.m_iStatusCode) < 200 OrElse CInt(objGet.m_iStatusCode) > 299 Then
					objTssInitResult.m_bError = True
					objTssInitResult.m_szError = "Invalid Status Code " & CInt(objGet.m_iStatusCode)
				Else
					objTssInitResult.m_bError = False
					Dim szData As String = objGet.m_szData

					szURL = MakeURL("management/clients/initialize")
					Dim objPut As EposWebComms.cWebRequest.cWebRequestResult = DoPOSTRequest(szURL, szData, "application/json-patch+json")
					If objPut.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
						' it's an error
						Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objPut.m_szError)

						objTssInitResult.m_bError = True
						DecodeError(objJson, objPut, objTssInitResult.m_szError, objPut.m_iStatusCode)
					ElseIf CInt(objPut.m_iStatusCode) < 200 OrElse CInt(objPut.m_iStatusCode) > 299 Then
						objTssInitResult.m_bError = True
						objTssInitResult.m_szError = "Invalid Status Code " & CInt(objPut.m_iStatusCode)
					Else
						objTssInitResult.m_bError = False
						m_objClientId.SetTssInit(True)
					End If
				End If
			Else
				objTssInitResult.m_bError = True
				objTssInitResult.m_szError = "Tss Already Initialized"
			End If
		Else
			objTssInitResult.m_bError = True
			objTssInitResult.m_szError = "No ClientId"
		End If

		Return objTssInitResult
	End Function

	''' <summary>
	''' Tries the client id stored for this search key, location and ECR. It fetches that client
	''' from the service and accepts it only when the store number, the terminal string and a
	''' "[n]"-prefixed identification equal to the search text all match. On any failure the record
	''' is Reset, so InitClient falls back to GetClientId.
	''' </summary>
	Private Function InitClientId() As cInitClientResult
		Dim objInit As New cInitClientResult

		m_objClientId = New EposDatabase.cFiscalisationClientID.cFiscalisationClientIDRec

		If m_objClientId.Load(CStr(m_eIdSearchType), m_szSearchText, m_szLocation, m_objThisEcr.EcrNo) Then
			If m_objClientId.ClientId.Length > 0 Then
				Dim szURL As String = MakeURL("management/clients/" & m_objClientId.ClientId)
				Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = DoGETRequest(szURL)

				' Same prefix rule as Management_Clients: a search type of 1 gives "[1]", matching
				' a Type such as "[1] = TaxNumber".
				Dim szIdentification As String = "[" & CStr(m_eIdSearchType) & "]"

				If objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
					Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objRes.m_szError)
					objInit.m_bError = True
					DecodeError(objJson, objRes, objInit.m_szError, objRes.m_iStatusCode)
				Else
					objInit.m_bError = False
					Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objRes.m_szData)
					objInit.Decode(objJson)
					If Not objInit.m_bError Then
						Dim bTestOk As Boolean = False
						If objInit.m_objClientRec.StoreNumber = m_szLocation Then
							If objInit.m_objClientRec.TerminalNumber = TerminalString Then
								If Not objInit.m_objClientRec.CompanyIdentification Is Nothing Then
									For Each objIdent As IdentificationRec In objInit.m_objClientRec.CompanyIdentification
										If objIdent.Type.StartsWith(szIdentification) Then
											If objIdent.Identification = m_szSearchText Then
												bTestOk = True
												Exit For
											End If
										End If
									Next
								End If
							End If
						End If
						If Not bTestOk Then
							objInit.m_bError = True
							objInit.m_szError = "Client id Not Valid"
						End If
					End If
				End If
			Else
				objInit.m_bError = True
				objInit.m_szError = "No Client Id"
			End If
		Else
			objInit.m_bError = True
			objInit.m_szError = "No Client Initialized"
		End If

		If objInit.m_bError Then
			m_objClientId.Reset()
		End If

		Return objInit
	End Function

	''' <summary>
	''' Tries the stored client first and falls back to GetClientId only when that fails. It then
	''' attempts the cloud connect up to twice, stopping on the first success. m_bCloudConnectError
	''' reflects the last attempt.
	''' </summary>
	Public Function InitClient() As cResult
		Dim objRes As New cResult

		If InitClientId().m_bError Then
			GetClientId()
		End If

		If ClientId.Length = 0 Then
			objRes.m_bError = True
			objRes.m_szError = "Failed To Get Client Id"
		Else
			For i As Integer = 1 To 2
				objRes = CloudConnect()
				If Not objRes.m_bError Then
					objRes.m_bCloudConnectError = False
					Exit For
				Else
					objRes.m_bCloudConnectError = True
				End If
			Next
		End If

		' InitTss's own result is not merged into the returned object, so callers see only the
		' client and connect outcome.
		If Not objRes.m_bError Then
			If Not objRes.m_bTssInit Then
				InitTss()
			End If
		End If

		Return objRes
	End Function

	''' <summary>
	''' Connects the client to the cloud with the key in the query string and the secret as the
	''' body. A secret s is sent as the literal text 's' in single quotes. Only status 200 counts as
	''' connected.
	''' </summary>
	Public Function CloudConnect() As cResult
		Dim objRes As New cResult
		GetClientId()

		If ClientId.Length > 0 Then
			objRes.m_bTssInit = m_objClientId.m_bTssInit
			Dim szData As String = ""
			Dim szURL As String = MakeURL("management/cloud/connect")
			szURL &= "?clientid=" & EposDatabase.cUtilities.UrlEncode(ClientId)
			szURL &= "&cloudApiKey=" & EposDatabase.cUtilities.UrlEncode(ApiKey)
			If ApiSecret.Length > 0 Then
				szData &= "'" & ApiSecret & "'"
			End If
			Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoPOSTRequest(szURL, szData, "application/json")
			If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
				' it's an error
				Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)

				objRes.m_bError = True
				DecodeError(objJson, objReqRes, objRes.m_szError, objReqRes.m_iStatusCode)
			Else
				If objReqRes.m_iStatusCode = Net.HttpStatusCode.OK Then
					' must be 200 ok for success
					objRes.m_bError = False
				Else
					objRes.m_bError = True
					objRes.m_szError = "Invalid Status Code " & CInt(objReqRes.m_iStatusCode)
				End If
			End If
		Else
			objRes.m_bError = True
			objRes.m_szError = "No ClientId"
		End If

		Return objRes
	End Function

	''' <summary>
	''' EcrNo left-padded to three digits: 7 gives "007" and 42 gives "042", while 1234 stays "1234"
	''' because PadLeft never truncates.
	''' </summary>
	Private ReadOnly Property TerminalString() As String
		Get
			Return m_objThisEcr.EcrNo.ToString.PadLeft(3, "0"c)
		End Get
	End Property

	''' <summary>
	''' Registers this till as a new client under the company identification, location and terminal.
	''' The body is the quoted secret, the same as CloudConnect. Only status 200 is accepted.
	''' </summary>
	Public Function ActivatePosClient() As cActivatePosClientResult
		Dim objRes As New cActivatePosClientResult

		Dim szData As String = ""
		Dim szURL As String = MakeURL("management/clients/byCloud")
		szURL &= "?Type=" & EposDatabase.cUtilities.UrlEncode(GetTypeString(CType(m_eIdSearchType, EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType)))
		szURL &= "&Identification=" & EposDatabase.cUtilities.UrlEncode(m_szSearchText)
		szURL &= "&storeNumber=" & EposDatabase.cUtilities.UrlEncode(m_szLocation)
		szURL &= "&terminalNumber=" & EposDatabase.cUtilities.UrlEncode(TerminalString)
		szURL &= "&cloudApiKey=" & EposDatabase.cUtilities.UrlEncode(ApiKey)

		If ApiSecret.Length > 0 Then
			szData &= "'" & ApiSecret & "'"
		End If

		Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoPUTRequest(szURL, szData)
		If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
			' it's an error
			Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)

			objRes.m_bError = True
			DecodeError(objJson, objReqRes, objRes.m_szError, objReqRes.m_iStatusCode)
		ElseIf objReqRes.m_iStatusCode <> Net.HttpStatusCode.OK Then
			objRes.m_bError = True
			objRes.m_szError = "Invalid Status Code " & CInt(objReqRes.m_iStatusCode)
		Else
			objRes.m_bError = False
			' The id comes back as a JSON string, so a body of "\"abc\"" becomes abc; an empty
			' result is treated as failure.
			objRes.m_szClientId = objReqRes.m_szData
			objRes.m_szClientId = objRes.m_szClientId.Replace("""", "")
			If objRes.m_szClientId.Length = 0 Then
				objRes.m_bError = True
				objRes.m_szError = "No ClientId Returned"
			End If
		End If

		Return objRes
	End Function

	''' <summary>
	''' Trimmed on every read and empty when unset, so callers can test Length without a null check.
	''' </summary>
	Private ReadOnly Property ApiSecret() As String
		Get
			If m_szApiSecret Is Nothing Then
				Return String.Empty
			Else
				Return Trim(m_szApiSecret)
			End If
		End Get
	End Property

	Private ReadOnly Property ApiKey() As String
		Get
			If m_szApiKey Is Nothing Then
				Return String.Empty
			Else
				Return Trim(m_szApiKey)
			End If

		End Get
	End Property


	''' <summary>
	''' Lists every client and scans all of them without stopping early. When several clients match
	''' this store, terminal and identification, the last one in the list becomes
	''' m_objThisClientRec. m_bFoundCompany needs only the identification to match.
	''' </summary>
	Public Function Management_Clients(ByVal eType As EposDatabase.cInterfaces.cRetailForceInterface.eIdentificationType, ByVal szIdString As String) As cClientsResult
		Dim objRes As New cClientsResult

		Dim szURL As String = MakeURL("management/clients")

		Dim objReqRes As EposWebComms.cWebRequest.cWebRequestResult = DoGETRequest(szURL)
		' The identification type as a number in brackets, so a type of 0 only matches Type
		' strings beginning "[0]".
		Dim szIdentification As String = "[" & CStr(eType) & "]"
		If objReqRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
			' it's an error
			Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szError)
			objRes.m_bError = True
			DecodeError(objJson, objReqRes, objRes.m_szError, objReqRes.m_iStatusCode)
		Else
			objRes.m_bError = False
			Dim objJson As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReqRes.m_szData)
			objRes.Decode(objJson)
			If Not objRes.m_ClientRecs Is Nothing Then
				For Each objClientRec As ClientRec In objRes.m_ClientRecs
					If Not objClientRec.CompanyIdentification Is Nothing Then
						For Each CompanyIdentification As IdentificationRec In objClientRec.CompanyIdentification
							If CompanyIdentification.Type.StartsWith(szIdentification) Then
								If CompanyIdentification.Identification = szIdString Then
									objRes.m_bFoundCompany = True
								End If
							End If
						Next
					End If
					If objClientRec.StoreNumber = m_szLocation Then
						If objClientRec.TerminalNumber = TerminalString Then
							If Not objClientRec.CompanyIdentification Is Nothing Then
								For Each CompanyIdentification As IdentificationRec In objClientRec.CompanyIdentification
									If CompanyIdentification.Type.StartsWith(szIdentification) Then
										If CompanyIdentification.Identification = szIdString Then
											objRes.m_objThisClientRec = objClientRec
										End If
									End If
								Next
							End If
						End If
					End If
				Next
			End If

		End If

		Return objRes
	End Function

	''' <summary>
	''' Chooses the best error text in a fixed order: the description field, then error_msg, then
	''' the HTML page title, then error_description, error and message, and finally the raw error
	''' text. Each later source is tried only while the text is still empty. The status code comes
	''' from the body's statusCode, or 9999 when that is missing.
	''' </summary>
	Private Sub DecodeError(ByVal objDecoder As EposDatabase.cSimpleJSONRead, _
						    ByRef objReqRes As EposWebComms.cWebRequest.cWebRequestResult, _
							ByRef szErr As String, ByRef iErrCode As Integer)
		If (szErr Is Nothing) Then
			szErr = String.Empty
		End If

		If objDecoder.GetString("statusCode").Length > 0 Then
			iErrCode = objDecoder.GetInteger("statusCode")
		Else
			iErrCode = 9999
		End If

		If (objDecoder.GetString("description").Length > 0) Then
			szErr = objDecoder.GetString("description")
		ElseIf (objDecoder.GetString("error_msg").Length > 0) Then
			szErr = objDecoder.GetString("error_msg")
		Else
			If szErr.Length = 0 Then
				szErr = EposDatabase.cUtilities.getHTTPElement("title", objReqRes.m_szError, False)
			End If

			If szErr.Length = 0 Then
				szErr = objDecoder.GetString("error_description")
			End If
			If szErr.Length = 0 Then
				szErr = objDecoder.GetString("error")
			End If
			If szErr.Length = 0 Then
				szErr = objDecoder.GetString("message")
				If (szErr.Length > 0) Then
					Dim objNewDecoder As EposDatabase.cSimpleJSONRead
					' A message may embed JSON after "Message: {". Mid is 1-based, so iPos + 10
					' starts exactly at the "{": with iPos 2, Mid starts at character 12, which is
					' index 11, the brace.
					Dim iPos As Integer = szErr.IndexOf("Message: {")
					If (iPos > -1) Then
						Dim szNewJson As String = Mid(szErr, iPos + 10)
						objNewDecoder = New EposDatabase.cSimpleJSONRead(szNewJson)
					Else
						objNewDecoder = New EposDatabase.cSimpleJSONRead(szErr)
					End If
					If (objNewDecoder.GetString("message").Length > 0) Then
						szErr = objNewDecoder.GetString("message")
					End If
				End If
			End If

			If szErr.Length = 0 Then
				szErr = objReqRes.m_szError
			End If
		End If

	End Sub

	''' <summary>
	''' Ensures a trailing slash and appends "api/v1/" unless the base already ends with it in any
	''' letter case, then the endpoint path. An empty base URL yields an empty string with the path
	''' dropped.
	''' </summary>
	Private Function MakeURL(ByVal szPart As String) As String
		Dim szURL As String = m_szBaseURL
		If (szURL.Length > 0) Then
			If (Not szURL.EndsWith("/")) Then
				szURL &= "/"
			End If

			If (Not szURL.ToLower.EndsWith("api/v1/")) Then
				szURL &= "api/v1/"
			End If
			szURL &= szPart
		End If
		Return szURL
	End Function
	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Only marks the instance disposed; nothing is released here.
		If Not Me.disposedValue Then
		End If
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' Trims the URL, key and secret once here; location and search text are kept exactly as given,
	''' because GetClientId and the client matching compare them verbatim. Two global flags are read
	''' once at construction.
	''' </summary>
	Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, _
				   ByVal szAppPath As String, _
				   ByVal szURL As String, _
				   ByVal szApiKey As String, _
				   ByVal szApiSecret As String, _
				   ByVal iTimeout As Integer, _
				   ByVal szLocation As String, _
				   ByVal szCompanyCode As String, _
				   ByVal eIdSearchType As Integer, _
				   ByVal szSearchText As String)

		m_objThisEcr = objThisEcr
		m_szAppPath = szAppPath
		m_szBaseURL = Trim(szURL)
		m_szApiKey = Trim(szApiKey)
		m_szApiSecret = Trim(szApiSecret)
		m_szVersionString = m_objThisEcr.PosLinkVersion
		m_iTimeOut = iTimeout
		m_szLocation = szLocation
		m_szCompanyCode = szCompanyCode
		m_eIdSearchType = eIdSearchType
		m_szSearchText = szSearchText
		m_bKeepAliveService = Not EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.NoKeepAlives)
		m_bSendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.SendChunked)

	End Sub

#Region " IDisposable Support "
	''' <summary>
	''' Set by Dispose so that later calls see the instance as already disposed.
	''' </summary>
	Private disposedValue As Boolean = False        ' To detect redundant calls

#End Region

End Class
