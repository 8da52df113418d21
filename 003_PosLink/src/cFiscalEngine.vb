' Builds fiscal documents from till transactions as JSON, sends them to a remote fiscal service
' through m_objRetailForceRequests, and records the outcome on each line's document reference.
' Start must run first: it stores location, terminal and company details, creates the request
' client, checks that every tax rate has a VAT id, and launches a background thread that re-runs
' the cloud connect call on a timer. StoreTransaction turns transaction lines into process lines,
' writes them as positions and payments, and then marks each written line processed or in error.
' EndOfDay and Resubmit reuse the same client and VAT id cache to send end-of-day documents and to
' retry saved failed documents.
Imports EposDatabase
Imports System.Text
Imports EposDatabase.cTransItem

Public Class cFiscalEngine


	''' <summary>
	''' Selects the back end that Start sets up; any value other than the two listed makes Start
	''' return "Not Supported".
	''' </summary>
	Public Enum eEngineType
		eNone = 0
		eRetailForce = 1
	End Enum

	''' <summary>
	''' Result of Start. m_arrErrors holds per-rate VAT id warnings that do not set m_bError, so the
	''' engine can still start while rates are missing ids.
	''' </summary>
	Public Class cResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_bCloudConnectError As Boolean
		Public m_arrErrors As New List(Of String)
	End Class

	''' <summary>
	''' Result of StoreTransaction. m_szOrderJson holds the exact JSON built for the document,
	''' whether or not sending it succeeded.
	''' </summary>
	Public Class cStoreTransResult
		Public m_bError As Boolean
		Public m_szError As String = ""
		Public m_szDocGuid As String = ""
		Public m_lHeaderID As Long
		Public m_dtBookDate As Date
		Public m_dtCreateDate As Date
		Public m_szDocumentNo As String = ""
		Public m_szOrderJson As String = ""
		Public m_szUserMessage As String = ""
	End Class
	''' <summary>
	''' Pairs one transaction line with the reference it gets in the new document and with any
	''' reference it already carried from an earlier document. The earlier reference is what turns a
	''' position into a cancellation or follow-up.
	''' </summary>
	Private Class cProcessLine
		Public m_objNewDocRef As cDocumentReference
		Public m_objExistingDocRef As cDocumentReference
		Public m_objItem As cTransItem
	End Class


	''' <summary>
	''' Stays eNone until Start picks an engine; StopService puts it back to eNone, and the poll
	''' thread then stops calling the poll routine.
	''' </summary>
	Private m_eEngineType As eEngineType = eEngineType.eNone

	Private m_objRetailForceInterface As cInterfaces.cRetailForceInterface = Nothing

	Private m_rstInterfaces As New cInterfaces

	''' <summary>
	''' Loop flag for DoThread, set by Start and cleared by StopService.
	''' </summary>
	Private m_bRunning As Boolean

	''' <summary>
	''' The thread that owns polling. DoThread exits once this no longer points at itself, so
	''' clearing it in StopService ends the old thread even if Start later makes a new one.
	''' </summary>
	Private m_objThread As Threading.Thread = Nothing

	Private m_objRetailForceRequests As cRetailForceRequests

	Private m_szAppPath As String = ""

	''' <summary>
	''' Sent as ModelVersion in every transaction document.
	''' </summary>
	Public Const MODEL_VER As String = "1.4.1"

	Private m_szLocation As String = ""

	Private m_szCompanyCode As String = ""

	Private m_iEcrNo As Integer

	''' <summary>
	''' Starts at the current time so the first poll runs at once. StoreTransaction resets it to Now
	''' after a failure to force an early reconnect.
	''' </summary>
	Private m_dtNextPoll As Date = Date.Now

	''' <summary>
	''' Result of the last cloud connect call; read by Connected.
	''' </summary>
	Private m_objCloudConnectRes As cRetailForceRequests.cResult

	''' <summary>
	''' Cache of VAT id records keyed by tax rate, filled by GetVatId. Only successful lookups are
	''' stored, so failed rates are asked for again on later calls.
	''' </summary>
	Private m_arrTaxIds As New Hashtable

	Private m_rstFiscalVatId As New cFiscalisationVatId

	''' <summary>
	''' Joins location padded to 4 digits, terminal padded to 3 and the next control counter padded
	''' to 10. Example: location "12", ECR 5 and counter 345 give "0012" &amp; "005" &amp;
	''' "0000000345". PadLeft never shortens, so longer values make a longer number.
	''' </summary>
	Private Function NextDocumentNumber() As String
		Dim lDocNo As Long = (New cControl).NextNumber(cControl.ControlTypes.eFiscalDocNo)

		Return m_szLocation.PadLeft(4, "0"c) & (m_iEcrNo.ToString.PadLeft(3, "0"c) & (lDocNo.ToString.PadLeft(10, "0"c)))
	End Function

	''' <summary>
	''' Fetches the service's end-of-day template, creates an EndOfDay document, fills three
	''' placeholders in the template and stores the result. Any error from the fetch, create or
	''' store step is copied into the returned object, and later steps are skipped.
	''' </summary>
	Public Function EndOfDay(ByVal szAppPath As String, ByVal dtCurrentBusDate As Date, ByVal objCurrentClerk As cClerkRec) As cRetailForceRequests.cGetEodResult
		cLog.Log(szAppPath, cLog.eLogType.eFiscal, "In EndOfDay for " & dtCurrentBusDate.ToLongTimeString)
		Dim objGetEodRes As cRetailForceRequests.cGetEodResult = m_objRetailForceRequests.GetEndOfDayDoc
		If objGetEodRes.m_bError = False Then
			cLog.Log(szAppPath, cLog.eLogType.eFiscal, "EndOfDay Got: " & objGetEodRes.m_szJson)
			' Only the create result's error state is used here; its document details are not put
			' into the end-of-day JSON.
			Dim objDocRes As cRetailForceRequests.cCreateDocumentResult = CreateDocument(cRetailForceRequests.eDocumentType.EndOfDay)
			If objDocRes.m_bError = False Then
				' These three placeholders are matched as exact text with no spaces. If the
				' template spells them any other way, Replace leaves it unchanged and that field
				' is not filled.
				Const szDocId As String = """documentId"":null,"
				objGetEodRes.m_szDocGuid = Guid.NewGuid.ToString
				Const szClientId As String = """user"":{},"
				Const szTillId As String = """uniqueCashRegisterId"":null,"
				Dim sb As New StringBuilder("")
				Dim sbClient As New StringBuilder("")
				Dim sbTill As New StringBuilder("")
				If objCurrentClerk Is Nothing = False Then
					' The third argument true makes the user object end with a comma, so it can
					' stand where "user":{}, stood, trailing comma included.
					OutPutUserObject(sbClient, objCurrentClerk.ClerkID, True)
				Else
					' With no current clerk, 999999999 is used as the user id. The caption then
					' comes from the clerk cache, or falls back to "User 999999999".
					OutPutUserObject(sbClient, 999999999, True)
				End If
				sb.Append(cUtilities.AddJSONField("documentId", objGetEodRes.m_szDocGuid, True, True))
				sbTill.Append(cUtilities.AddJSONField("uniqueCashRegisterId", TerminalString, True, True))
				objGetEodRes.m_szJson = objGetEodRes.m_szJson.Replace(szDocId, sb.ToString)
				objGetEodRes.m_szJson = objGetEodRes.m_szJson.Replace(szClientId, sbClient.ToString)
				objGetEodRes.m_szJson = objGetEodRes.m_szJson.Replace(szTillId, sbTill.ToString)
				cLog.Log(szAppPath, cLog.eLogType.eFiscal, "EndOfDay Send: " & objGetEodRes.m_szJson)
				' NoContent is passed as the status for this call, where transaction documents
				' pass OK.
				Dim objRes As cRetailForceRequests.cStoreDocumentResult = m_objRetailForceRequests.StoreDocument(objGetEodRes.m_szJson, Net.HttpStatusCode.NoContent)
				If objRes.m_bError = True Then
					cLog.Log(szAppPath, cLog.eLogType.eFiscal, "EndOfDay StoreDocument Error " & objRes.m_szError)
					objGetEodRes.m_bError = objRes.m_bError
					objGetEodRes.m_szError = objRes.m_szError
				End If
			Else
				objGetEodRes.m_bError = objDocRes.m_bError
				objGetEodRes.m_szError = objDocRes.m_szError
				cLog.Log(szAppPath, cLog.eLogType.eFiscal, "EndOfDay CreateDoc Error " & objGetEodRes.m_szError)
			End If
		Else
			cLog.Log(szAppPath, cLog.eLogType.eFiscal, "EndOfDay GetEndOfDayDoc Error " & objGetEodRes.m_szError)
			'Do Nothing.
		End If

		cLog.Log(szAppPath, cLog.eLogType.eFiscal, "Out EndOfDay for " & dtCurrentBusDate.ToLongTimeString)

		Return objGetEodRes
	End Function

	''' <summary>
	''' Thin pass-through so callers and Resubmit create documents through the same client.
	''' </summary>
	Public Function CreateDocument(ByVal eDocType As cRetailForceRequests.eDocumentType) As cRetailForceRequests.cCreateDocumentResult
		Return m_objRetailForceRequests.CreateDocument(eDocType)
	End Function

	''' <summary>
	''' Retries one saved failed document. If the record has no fiscal document number yet, it first
	''' creates one and saves the new number, revision, start time and client id to the record. It
	''' then patches the zero placeholders in the saved JSON file and stores it again. On success
	''' the record is deleted; on failure the record keeps the newest error text.
	''' </summary>
	Public Sub Resubmit(ByRef objRec As cFiscalisationErrors.cFiscalisationErrorsRec)
		' If document creation fails, DocNo stays empty and the whole retry below is skipped,
		' leaving the record unchanged.
		If objRec.DocNo.Length = 0 Then
			Dim objCreateRes As cRetailForceRequests.cCreateDocumentResult = CreateDocument(CType(objRec.DocType, cRetailForceRequests.eDocumentType))
			If objCreateRes.m_bError = False Then
				'Update the doc details.
				objRec.DocNo = objCreateRes.m_szFiscalDocumentNumber
				objRec.DocRevision = objCreateRes.m_lDocRevision
				objRec.DocStartTime = objCreateRes.m_lDocStartTime
				objRec.ClientId = objCreateRes.m_szClientId
				objRec.Update()
			End If
		End If
		If objRec.DocNo.Length > 0 Then
			' Failed documents are read from the Fiscal\Failed folder under the application path,
			' named by the record's FileName.
			Dim szFileName As String = m_szAppPath & "Fiscal\Failed\" & objRec.FileName
			If cUtilities.FileExists(szFileName) Then
				Dim szJson As String = cUtilities.ReadFile(szFileName)
				If szJson.Length > 0 Then
					Dim bSave As Boolean = False
					Dim iVatId As Integer = 0
					Dim iLen As Integer = 0
					Dim dVatPercent As Decimal = 0.0
					' Walks every "VatIdentification": 0 in the text. For each one it reads the
					' VatPercent that follows, looks up the id for that rate and swaps it in. iLen
					' moves past the rate just read, so the next search starts beyond the one just
					' handled.
					Do Until iVatId = -1
						iVatId = szJson.IndexOf("""VatIdentification"": 0", iLen)
						If iVatId > -1 Then
							Const szVatPcString As String = """VatPercent"":"
							Dim iVatPc As Integer = szJson.IndexOf(szVatPcString, iVatId)
							If iVatPc > iVatId Then
								iLen = iVatPc
								Dim iCommaPos As Integer = szJson.IndexOf(",", iVatPc)
								' The extra +1 skips the space after the colon. Example: with
								' "VatPercent": 19, and the key at index 100, the key is 13
								' characters, so iStartVal is 114. Mid is 1-based, so Mid(szJson,
								' 115, 2) reads the characters at indexes 114 and 115, giving
								' "19".
								Dim iStartVal As Integer = iVatPc + szVatPcString.Length + 1
								dVatPercent = cUtilities.StringToDecimal(Mid(szJson, iStartVal + 1, iCommaPos - iStartVal))
								Dim lVatId As Long = 0
								Dim objVatId As cFiscalisationVatId.cFiscalisationVatIdRec = GetVatId(dVatPercent)
								If objVatId Is Nothing = False Then
									lVatId = objVatId.m_lId
									' Only the `"VatIdentification": 0` whose rate was just read
									' is swapped.
									szJson = szJson.Remove(iVatId, """VatIdentification"": 0".Length).Insert(iVatId, """VatIdentification"": " & lVatId)
									bSave = True
								End If
							End If
						End If
					Loop
					' Fills the empty client id, and below it the zero fiscal number, revision and
					' start time, with the values saved on the record. These are the same three
					' fields StoreTransaction writes as 0 when no fiscal document was available.
					If szJson.IndexOf("""UniqueClientId"": """"") > -1 Then
						szJson = szJson.Replace("""UniqueClientId"": """"", """UniqueClientId"": """ & objRec.ClientId & """")
						bSave = True
					End If

					If szJson.IndexOf("""fiscalDocumentNumber"": 0") > -1 Then
						szJson = szJson.Replace("""fiscalDocumentNumber"": 0", """fiscalDocumentNumber"": " & objRec.DocNo)
						bSave = True
					End If
					If szJson.IndexOf("""fiscalDocumentRevision"": 0") > -1 Then
						szJson = szJson.Replace("""fiscalDocumentRevision"": 0", """fiscalDocumentRevision"": " & objRec.DocRevision)
						bSave = True
					End If
					If szJson.IndexOf("""FiscalDocumentStartTime"": 0") > -1 Then
						szJson = szJson.Replace("""FiscalDocumentStartTime"": 0", """FiscalDocumentStartTime"": " & objRec.DocStartTime)
						bSave = True
					End If

					' The patched JSON is written back before sending, so a later retry starts
					' from the updated text even if this send fails.
					If bSave = True Then
						cUtilities.WriteToFile(szFileName, szJson, False)
					End If

					Dim objStoreDocRes As cRetailForceRequests.cStoreDocumentResult = m_objRetailForceRequests.StoreDocument(szJson, Net.HttpStatusCode.OK)
					If objStoreDocRes.m_bError = True Then
						objRec.ErrorMessage = objStoreDocRes.m_szError
						' On failure the document is sent to validation, and the text of the last
						' "error"-level entry replaces the store error as the saved message.
						Dim objValRes As cRetailForceRequests.cValidateDocumentResult = m_objRetailForceRequests.ValidateDocument(szJson)
						If objValRes.m_arrErrors Is Nothing = False Then
							For Each objError As cRetailForceRequests.cErrorRec In objValRes.m_arrErrors
								If objError.errorLevel = "error" Then
									objRec.ErrorMessage = objError.errorText
								End If
							Next
						End If
						objRec.Update()
					Else
						' A successful store removes the record; its message is cleared only on
						' the in-memory object.
						objRec.Delete(m_szAppPath)
						objRec.ErrorMessage = ""
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Writes "allocationGroups" as an array of quoted strings built from the table's values. A
	''' Hashtable gives no set order, so the group order in the JSON can differ from the order they
	''' were added.
	''' </summary>
	Private Sub OutPutAllocationGroupObject(ByRef objStringBuilder As StringBuilder, ByVal arrRefs As Hashtable, ByVal bAddComma As Boolean)
		Dim szData As String = ""
		For Each szInfoKey As String In arrRefs.Values
			If szData.Length > 0 Then
				szData &= ","
			End If
			szData &= cUtilities.AddJSONField("", szInfoKey, True, False)
		Next
		objStringBuilder.Append(cUtilities.AddJSONStartArray("allocationGroups"))
		objStringBuilder.Append(szData)
		objStringBuilder.Append(cUtilities.AddJSONEndArray(bAddComma))
	End Sub

	''' <summary>
	''' Writes a "User" object with the clerk id and the clerk's description from the cache. If the
	''' clerk is not found, the caption is "User " plus the id. bAddComma decides whether the object
	''' is followed by a comma.
	''' </summary>
	Public Sub OutPutUserObject(ByRef objStringBuilder As StringBuilder, ByVal lClerkId As Long, ByVal bAddComma As Boolean)
		Dim objClerk As cClerkRec = (New cClerk).FindCache(lClerkId)
		Dim szDesc As String = "User " & lClerkId
		If objClerk Is Nothing = False Then
			szDesc = objClerk.Description
		End If
		objStringBuilder.Append(cUtilities.AddJSONStartObject("User"))
		objStringBuilder.Append(cUtilities.AddJSONField("Id", lClerkId, True, True))
		objStringBuilder.Append(cUtilities.AddJSONField("Caption", szDesc, True, False))
		objStringBuilder.Append(cUtilities.AddJSONEndObject(bAddComma))
	End Sub

	''' <summary>
	''' Maps a till media type onto the service's payment type categories. Several unrelated media
	''' share one category, and any media type not listed falls to Cash.
	''' </summary>
	Public Function GetPayType(ByVal eMediaType As cMediaRec.eNumMediaTypes) As cRetailForceRequests.ePaymentTypes
		Select Case eMediaType
			Case cMediaRec.eNumMediaTypes.eCash
				Return cRetailForceRequests.ePaymentTypes.Cash

			Case cMediaRec.eNumMediaTypes.eCheque
				Return cRetailForceRequests.ePaymentTypes.Check

			Case cMediaRec.eNumMediaTypes.eCreditCard
				Return cRetailForceRequests.ePaymentTypes.CreditCard

			Case cMediaRec.eNumMediaTypes.eAccount,
				cMediaRec.eNumMediaTypes.eGiroTransfer
				Return cRetailForceRequests.ePaymentTypes.Nocash


			Case cMediaRec.eNumMediaTypes.eCredit
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher


			Case cMediaRec.eNumMediaTypes.ePaidOut
				Return cRetailForceRequests.ePaymentTypes.Nocash

			Case cMediaRec.eNumMediaTypes.eSuspendDeposit
				Return cRetailForceRequests.ePaymentTypes.Deposit

			Case cMediaRec.eNumMediaTypes.eRefunds
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher


			Case cMediaRec.eNumMediaTypes.eSuspendedOrders,
				cMediaRec.eNumMediaTypes.eCollection
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher


			Case cMediaRec.eNumMediaTypes.eMealVoucher
				Return cRetailForceRequests.ePaymentTypes.MobilePhoneApps


			Case cMediaRec.eNumMediaTypes.eLoanCheck,
				cMediaRec.eNumMediaTypes.eOtherTokens
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher

			Case cMediaRec.eNumMediaTypes.eApplePay,
				cMediaRec.eNumMediaTypes.eApplePaySanta,
				cMediaRec.eNumMediaTypes.eAndroidPay,
				cMediaRec.eNumMediaTypes.ePayBoxPay,
				cMediaRec.eNumMediaTypes.ePayPal
				Return cRetailForceRequests.ePaymentTypes.MobilePhoneApps
			Case cMediaRec.eNumMediaTypes.eESD,
				cMediaRec.eNumMediaTypes.eTillCredit
				Return cRetailForceRequests.ePaymentTypes.Loyalty

			Case cMediaRec.eNumMediaTypes.eGiftVoucher,
				cMediaRec.eNumMediaTypes.eLoyaltyPayment,
				cMediaRec.eNumMediaTypes.ePaymentLink,
				cMediaRec.eNumMediaTypes.eQuickPay
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher

			Case cMediaRec.eNumMediaTypes.eAirMiles
				Return cRetailForceRequests.ePaymentTypes.Loyalty

			Case cMediaRec.eNumMediaTypes.ePayLinkDeposit
				Return cRetailForceRequests.ePaymentTypes.Deposit

			Case cMediaRec.eNumMediaTypes.eVoucher
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher


			Case cMediaRec.eNumMediaTypes.eMposVoucher
				Return cRetailForceRequests.ePaymentTypes.Loyalty

			Case cMediaRec.eNumMediaTypes.eTotes
				Return cRetailForceRequests.ePaymentTypes.Loyalty

			Case cMediaRec.eNumMediaTypes.eFuelCard
				Return cRetailForceRequests.ePaymentTypes.Loyalty

			Case cMediaRec.eNumMediaTypes.eFastPass
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher

			Case cMediaRec.eNumMediaTypes.eCreditNote
				Return cRetailForceRequests.ePaymentTypes.Loyalty


			Case cMediaRec.eNumMediaTypes.eRFIDCard
				Return cRetailForceRequests.ePaymentTypes.Loyalty

			Case cMediaRec.eNumMediaTypes.eEmpCardId
				Return cRetailForceRequests.ePaymentTypes.Loyalty


			Case cMediaRec.eNumMediaTypes.eBonusEarned
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher


			Case cMediaRec.eNumMediaTypes.eElZahlen
				Return cRetailForceRequests.ePaymentTypes.Loyalty

			Case cMediaRec.eNumMediaTypes.eLinksera
				Return cRetailForceRequests.ePaymentTypes.MobilePhoneApps


			Case cMediaRec.eNumMediaTypes.eProMobility
				Return cRetailForceRequests.ePaymentTypes.Loyalty


			Case cMediaRec.eNumMediaTypes.ePreAuthCard
				Return cRetailForceRequests.ePaymentTypes.CreditCard


			Case cMediaRec.eNumMediaTypes.eSelfPayCard
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher


			Case cMediaRec.eNumMediaTypes.eMultiPurposeVoucherRefund
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher

			Case cMediaRec.eNumMediaTypes.ePoints
				Return cRetailForceRequests.ePaymentTypes.Loyalty


			Case cMediaRec.eNumMediaTypes.eCateringCard
				Return cRetailForceRequests.ePaymentTypes.Loyalty


			Case cMediaRec.eNumMediaTypes.eCoupon,
				cMediaRec.eNumMediaTypes.eLoyaltyPoints
				Return cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher

			Case Else
				Return cRetailForceRequests.ePaymentTypes.Cash
		End Select
	End Function

	''' <summary>
	''' Writes one payment object for a pay line and adds the line's transaction item to arrLines,
	''' so StoreTransaction can set its processed state afterwards. Corrected pay lines are left out
	''' completely: no JSON and no state update.
	''' </summary>
	Private Sub OutPutPaymentsJson(ByRef objPositionJson As StringBuilder, ByVal objItem As cProcessLine, ByRef arrLines As ArrayList)
		If objItem Is Nothing = False AndAlso objItem.m_objNewDocRef Is Nothing = False Then
			With objItem.m_objNewDocRef
				Dim bOk As Boolean = True

				If .CorrectionStatus Then
					bOk = False
				End If

				If bOk = True Then
					If objPositionJson.Length > 0 Then
						objPositionJson.Append(",")
					End If
					objPositionJson.Append("{")
					' SalesGroup on a pay line holds the media type. It picks both the payment
					' category and the readable identifier written below.
					Dim ePayType As cRetailForceRequests.ePaymentTypes = GetPayType(CType(objItem.m_objItem.SalesGroup, cMediaRec.eNumMediaTypes))
					' Amount is the new reference's GrossValue. For pay lines StoreTransaction set
					' this to media value minus change, plus the line's discount.
					objPositionJson.Append(cUtilities.AddJSONField("Amount", .GrossValue, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("CurrencyIsoCode", objItem.m_objItem.OtherCurrencyCode, True, True))
					objPositionJson.Append(cUtilities.AddJSONField("Caption", objItem.m_objItem.Description, True, True))
					Dim szUniqueReadablePaymentIdentifier As String = cMediaRec.TypeString(CType(objItem.m_objItem.SalesGroup, cMediaRec.eNumMediaTypes))
					objPositionJson.Append(cUtilities.AddJSONField("UniqueReadablePaymentIdentifier", szUniqueReadablePaymentIdentifier, True, True))
					objPositionJson.Append(cUtilities.AddJSONField("PaymentType", ePayType, False, True))
					' Foreign amount fields are added only when the line has a currency code. The
					' foreign amount is total minus change, and the exchange rate is sent as is.
					If objItem.m_objItem.OtherCurrencyCode.Length > 0 AndAlso objItem.m_objItem.ExchRate Then
						objPositionJson.Append(cUtilities.AddJSONField("foreignAmount", objItem.m_objItem.TotalValue - objItem.m_objItem.ChangeValue, False, True))
						objPositionJson.Append(cUtilities.AddJSONField("foreignAmountExchangeRate", objItem.m_objItem.ExchRate, False, True))
					End If
					Dim arrFields As New ArrayList
					' Voucher-type payments are sent as VAT-neutral: the VAT id for rate 0, with
					' zero percent and zero tax. The voucher id is the card number, or the voucher
					' code when no card number was used.
					If ePayType = cRetailForceRequests.ePaymentTypes.MultiPurposeVoucher Then
						Dim lVatId As Long = 0
						Dim objVatId As cFiscalisationVatId.cFiscalisationVatIdRec = GetVatId(0)
						If objVatId Is Nothing = False Then
							lVatId = objVatId.m_lId
						End If

						Dim szLinkText As String = objItem.m_objItem.CardNoUsed
						If szLinkText.Length = 0 Then
							szLinkText = objItem.m_objItem.VoucherCodeUsed
						End If
						arrFields.Add(cUtilities.AddJSONField("voucherId", szLinkText, True, False))
						objPositionJson.Append(cUtilities.AddJSONField("vatIdentification", lVatId, False, True))
						objPositionJson.Append(cUtilities.AddJSONField("vatpercent", 0, False, True))
						objPositionJson.Append(cUtilities.AddJSONField("taxvalue", 0, False, True))
					End If

					objPositionJson.Append(cUtilities.AddJSONStartObject("AdditionalFields"))
					For Each szAdditionalField As String In arrFields
						objPositionJson.Append(szAdditionalField)
					Next
					objPositionJson.Append(cUtilities.AddJSONEndObject(True))

					' ExternalIdentifier is written last with the final flag False, as the closing
					' field before the object's brace.
					objPositionJson.Append(cUtilities.AddJSONField("ExternalIdentifier", "[]", False, False))

					objPositionJson.Append("}")

					' The pay line keeps the new reference, so its processed state can be updated
					' once the store call returns.
					objItem.m_objItem.FiscalDocRef = objItem.m_objNewDocRef
					arrLines.Add(objItem.m_objItem)
				End If
			End With
		End If
	End Sub

	''' <summary>
	''' Writes the "Discounts" array for one item. Each adjustment that is not corrected becomes an
	''' entry whose discountValue and typeValue are the negated adjustment value. Example: a dValue
	''' of -2.50 is written as 2.5. The array is always written, even when it is empty.
	''' </summary>
	Private Sub OutPutDiscountsJson(ByRef objPositionJson As StringBuilder, ByVal objItem As cTransItem, ByVal bAddComma As Boolean)
		Dim objAdjustmentJson As New StringBuilder("")
		If objItem.AdjustMentKeys.Count > 0 Then
			Dim iAdjustmentOrder As Integer = 0
			Dim objAdjust As New cAdjustments
			For Each objAdjustTotal As cAdjustmentTotal In objItem.AdjustMentKeys.Items
				If objAdjustTotal Is Nothing = False Then
					If objAdjustTotal.bCorrected = False Then
						'Discount Value
						Dim dItemAdjustmentValue As Double = objAdjustTotal.dValue
						Dim iType As Integer = 0
						Dim dTypeValue As Double = objAdjustTotal.dValue * -1
						dItemAdjustmentValue *= -1
						If objAdjustmentJson.Length > 0 Then
							objAdjustmentJson.Append(",")
						End If
						objAdjustmentJson.Append("{")

						' The caption comes from the adjustment's description when it is found in
						' the cache, otherwise "Adjustment " plus its number.
						Dim objAdjustment As cAdjustmentsItem = objAdjust.FindCache(objAdjustTotal.lAdjustMentNo)
						objAdjustmentJson.Append(cUtilities.AddJSONField("discountValue", dItemAdjustmentValue, False, True))
						If objAdjustment Is Nothing = False Then
							objAdjustmentJson.Append(cUtilities.AddJSONField("caption", objAdjustment.Description(True), True, True)) 'Adjustment Description
						Else
							objAdjustmentJson.Append(cUtilities.AddJSONField("caption", "Adjustment " & objAdjustTotal.lAdjustMentNo, True, True)) 'Adjustment Description
						End If
						objAdjustmentJson.Append(cUtilities.AddJSONField("discountOrder", iAdjustmentOrder, False, True))
						objAdjustmentJson.Append(cUtilities.AddJSONField("type", iType, False, True))
						objAdjustmentJson.Append(cUtilities.AddJSONField("typeValue", dTypeValue, False, True))
						objAdjustmentJson.Append(cUtilities.AddJSONField("promotionKeys", "[]", False, True))
						objAdjustmentJson.Append(cUtilities.AddJSONField("identifier", "null", False, False))

						objAdjustmentJson.Append("}")
						' The order counts only entries actually written, so skipped corrected
						' adjustments leave no gaps: 0, 1, 2 and so on.
						iAdjustmentOrder += 1
					End If
				End If
			Next
		End If
		objPositionJson.Append(cUtilities.AddJSONStartArray("Discounts"))
		objPositionJson.Append(objAdjustmentJson.ToString)
		objPositionJson.Append(cUtilities.AddJSONEndArray(bAddComma))
	End Sub

	''' <summary>
	''' Writes one position object and gives it the next position number from the shared counter. A
	''' corrected line is written only if it has an earlier reference to cancel against. After
	''' writing, the earlier reference's amounts are added into the new reference, and the item is
	''' added to arrLines for the later state update.
	''' </summary>
	Private Sub OutPutPositionJson(ByRef objPositionJson As StringBuilder, ByVal objItem As cProcessLine, ByVal eDocType As cRetailForceRequests.eDocumentType, ByRef iPositionNumber As Integer, ByRef arrLines As ArrayList)
		If objItem Is Nothing = False AndAlso objItem.m_objNewDocRef Is Nothing = False Then
			With objItem.m_objNewDocRef
				Dim bOk As Boolean = True

				If .CorrectionStatus Then
					'If Corrected.
					If objItem.m_objExistingDocRef Is Nothing Then
						'And there is no existing doc.
						'The DO NOT include the line,
						bOk = False
					Else
						'And there is an existing doc.
						'Then process it.
					End If
				End If

				If bOk = True Then
					If objPositionJson.Length > 0 Then
						objPositionJson.Append(",")
					End If
					objPositionJson.Append("{")
					' The number set here replaces the PositionNumber assigned while the line was
					' built, so positions are numbered in the order they are written, starting
					' from the caller's counter.
					.PositionNumber = iPositionNumber
					If objItem.m_objItem.Description.Length > 0 Then
						objPositionJson.Append(cUtilities.AddJSONField("ItemCaption", objItem.m_objItem.Description, True, True))
					Else
						objPositionJson.Append(cUtilities.AddJSONField("ItemCaption", "Item " & objItem.m_objItem.Offset, True, True))
					End If

					' Only sale receipts list item-level adjustments; every other document type
					' writes an empty Discounts array.
					If eDocType = cRetailForceRequests.eDocumentType.SaleReceipt Then
						OutPutDiscountsJson(objPositionJson, objItem.m_objItem, True)
					Else
						objPositionJson.Append(cUtilities.AddJSONField("Discounts", "[]", False, True))
					End If

					objPositionJson.Append(cUtilities.AddJSONField("Type", .ItemType, False, True))
					Select Case .ItemType
						Case cRetailForceRequests.eDocumentPositionType.Item
						Case cRetailForceRequests.eDocumentPositionType.Text
							objPositionJson.Append(cUtilities.AddJSONField("caption", objItem.m_objItem.Description, True, True))
					End Select
					objPositionJson.Append(cUtilities.AddJSONField("InHouse", True, False, True))

					objPositionJson.Append(cUtilities.AddJSONField("Quantity", .Qty, False, True))
					' Lines without a positive Offset get a synthetic item id of "F" plus the line
					' type number, so each position still has an id.
					If objItem.m_objItem.Offset > 0 Then
						objPositionJson.Append(cUtilities.AddJSONField("ItemId", objItem.m_objItem.Offset, True, True))
					Else
						objPositionJson.Append(cUtilities.AddJSONField("ItemId", "F" & CStr(objItem.m_objItem.LineType), True, True))
					End If

					objPositionJson.Append(cUtilities.AddJSONField("BaseNetValue", .BaseNetValue, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("BaseGrossValue", .BaseGrossValue, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("BaseTaxValue", .BaseTaxValue, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("BusinessTransactionType", .BusinessTransactionType, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("VatIdentification", .VatIdentification, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("VatPercent", .VatPercent, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("NetValue", .NetValue, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("GrossValue", .GrossValue, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("TaxValue", .TaxValue, False, True))
					objPositionJson.Append(cUtilities.AddJSONField("PositionNumber", .PositionNumber, False, True))
					Dim eRefType As cRetailForceRequests.eReferenceType = cRetailForceRequests.eReferenceType.Predecessor
					' A corrected line is flagged as a cancellation position. Its reference to the
					' earlier document then uses Cancellation instead of Predecessor.
					If objItem.m_objItem.CorrectedStatus Then
						objPositionJson.Append(cUtilities.AddJSONField("cancellationPositionDocument", True, False, True))
						eRefType = cRetailForceRequests.eReferenceType.Cancellation
					End If

					iPositionNumber += 1

					' When the line came from an earlier document, that document's store,
					' terminal, numbers, GUID and book date are written as the position reference,
					' so the service can link the two.
					If objItem.m_objExistingDocRef Is Nothing = False Then
						objPositionJson.Append(cUtilities.AddJSONStartObject("documentPositionReference"))
						objPositionJson.Append(cUtilities.AddJSONField("PositionNumber", objItem.m_objExistingDocRef.PositionNumber, False, True))
						objPositionJson.Append(cUtilities.AddJSONField("ReferenceType", eRefType, False, True))
						objPositionJson.Append(cUtilities.AddJSONField("StoreNumber", objItem.m_objExistingDocRef.StoreNumber, True, True))
						objPositionJson.Append(cUtilities.AddJSONField("TerminalNumber", objItem.m_objExistingDocRef.TerminalNumber, True, True))
						objPositionJson.Append(cUtilities.AddJSONField("DocumentType", objItem.m_objExistingDocRef.DocumentType, False, True))
						objPositionJson.Append(cUtilities.AddJSONField("DocumentNumber", objItem.m_objExistingDocRef.DocumentNumber, True, True))
						objPositionJson.Append(cUtilities.AddJSONField("FiscalDocumentNumber", objItem.m_objExistingDocRef.FiscalDocumentNumber, False, True))
						objPositionJson.Append(cUtilities.AddJSONField("DocumentGuid", objItem.m_objExistingDocRef.DocumentGuid, True, True))
						objPositionJson.Append(cUtilities.AddJSONField("DocumentId", objItem.m_objExistingDocRef.DocumentId, True, True))
						objPositionJson.Append(cUtilities.AddJSONField("DocumentBookDate", cUtilities.FiscalDateTimeString(objItem.m_objExistingDocRef.DocumentBookDate), True, False))
						objPositionJson.Append(cUtilities.AddJSONEndObject(True))
					End If

					Dim arrFields As New ArrayList
					Select Case objItem.m_objItem.LineType
						Case cTransItem.eLineTypes.XPaidOut
							Select Case objItem.m_objItem.CreditType
								Case cTransItem.eCreditType.CanNotCredit,
									 cTransItem.eCreditType.CreditCash,
									 cTransItem.eCreditType.Multiple
								Case cTransItem.eCreditType.CreditToken
									arrFields.Add(cUtilities.AddJSONField("voucherId", objItem.m_objItem.CardNoUsed, True, False))
							End Select
						Case cTransItem.eLineTypes.ElZahlenSubtype
							arrFields.Add(cUtilities.AddJSONField("voucherId", objItem.m_objItem.CardNoUsed, True, False))
					End Select

					objPositionJson.Append(cUtilities.AddJSONStartObject("AdditionalFields"))
					For Each szAdditionalField As String In arrFields
						objPositionJson.Append(szAdditionalField)
					Next
					objPositionJson.Append(cUtilities.AddJSONEndObject(True))

					objPositionJson.Append(cUtilities.AddJSONField("ExternalIdentifier", "[]", False, False))

					objPositionJson.Append("}")

					' This runs after the JSON is built, so the position shows only this
					' document's values, while the stored reference carries running totals.
					' Example: an earlier gross of 10 and a new gross of -10 leave 0 on the new
					' reference. Tax value and VAT percent are not added together here.
					If objItem.m_objExistingDocRef Is Nothing = False Then
						objItem.m_objNewDocRef.BaseGrossValue += objItem.m_objExistingDocRef.BaseGrossValue
						objItem.m_objNewDocRef.GrossValue += objItem.m_objExistingDocRef.GrossValue
						objItem.m_objNewDocRef.NetValue += objItem.m_objExistingDocRef.NetValue
						objItem.m_objNewDocRef.BaseNetValue += objItem.m_objExistingDocRef.BaseNetValue
						objItem.m_objNewDocRef.BaseTaxValue += objItem.m_objExistingDocRef.BaseTaxValue
						objItem.m_objNewDocRef.Qty += objItem.m_objExistingDocRef.Qty
						objItem.m_objNewDocRef.TotalValue += objItem.m_objExistingDocRef.TotalValue
					End If

					objItem.m_objItem.FiscalDocRef = objItem.m_objNewDocRef
					arrLines.Add(objItem.m_objItem)
				End If
			End With
		End If
	End Sub

	''' <summary>
	''' Pay-in, paid-out and the two related line types become booking positions; every other line
	''' type is a normal item position.
	''' </summary>
	Private Function GetItemType(ByVal objItem As cTransItem) As cRetailForceRequests.eDocumentPositionType
		Select Case objItem.LineType
			Case cTransItem.eLineTypes.PaidOutTyp,
				 cTransItem.eLineTypes.ABOTyp,
				 cTransItem.eLineTypes.PayIntyp,
				 cTransItem.eLineTypes.XPayIn
				Return cRetailForceRequests.eDocumentPositionType.Booking

			Case Else
				Return cRetailForceRequests.eDocumentPositionType.Item

		End Select
	End Function

	''' <summary>
	''' Starts from the given default and switches to PayIn or PayOut from the transaction's flags.
	''' PayOut is checked second, so it wins if both flags are set. A Nothing transaction returns
	''' the default.
	''' </summary>
	Public Shared Function GetDocumentType(ByVal eDefault As cRetailForceRequests.eDocumentType, ByVal objTrans As cTransaction) As cRetailForceRequests.eDocumentType
		Dim eDocType As cRetailForceRequests.eDocumentType = eDefault
		If objTrans Is Nothing = False Then
			If objTrans.IsPaidIn = True Then
				eDocType = cRetailForceRequests.eDocumentType.PayIn
			End If
			If objTrans.IsPaidOut = True Then
				eDocType = cRetailForceRequests.eDocumentType.PayOut
			End If
		End If

		Return eDocType
	End Function

	''' <summary>
	''' Builds and stores one fiscal document for the given lines, using the document obtained
	''' earlier in objDoc. It gives each line a new reference, works out its tax and values, sorts
	''' lines into positions and payments, writes the header and arrays, and then sends the JSON.
	''' Each written line's reference ends up eProcessed or eError. An empty item list returns an
	''' empty result without logging or sending anything.
	''' </summary>
	Public Function StoreTransaction(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByVal arrItems As ArrayList, ByVal objDoc As cRetailForceRequests.cCreateDocumentResult, ByVal bFinal As Boolean) As cStoreTransResult
		Dim objRetVal As New cStoreTransResult
		Dim arrAllocationGroups As New Hashtable
		If arrItems.Count > 0 Then
			cLog.Log(m_szAppPath, cLog.eLogType.eFiscal, "** IN STORETRANS **")

			' The first item decides which clerk is written as the document user.
			Dim objRecItem As cTransItem = CType(arrItems.Item(0), cTransItem)

			' One new GUID serves as both DocumentGuid and DocumentId, in the header and in every
			' line reference.
			objRetVal.m_szDocGuid = Guid.NewGuid.ToString
			objRetVal.m_dtBookDate = Date.Now
			objRetVal.m_dtCreateDate = objRetVal.m_dtBookDate

			objRetVal.m_szDocumentNo = NextDocumentNumber()

			' For long-term orders, the transaction's track description is always listed as an
			' allocation group.
			If objDoc.m_eDocumentType = cRetailForceRequests.eDocumentType.LongTermOrder Then
				arrAllocationGroups.Add(objTrans.TrackDescription, objTrans.TrackDescription)
			End If

			If objRetVal.m_bError = False Then
				Dim arrLines As New ArrayList
				Dim arrPays As New ArrayList
				Dim arrDiscounts As New ArrayList
				Dim arrTexts As New ArrayList
				Dim iPositionNumber As Integer = 0
				Dim dtStartDate As Date = objRetVal.m_dtCreateDate
				For Each objItem As cTransItem In arrItems
					' Lines already carrying a reference add their allocation group once each, and
					' pull the process start date back to the earliest earlier create date after
					' 1900. That date is sent as processStartDate.
					If objItem.FiscalDocRef Is Nothing = False Then
						If objItem.FiscalDocRef.AllocationGroup.Length > 0 AndAlso arrAllocationGroups.ContainsKey(objItem.FiscalDocRef.AllocationGroup) = False Then
							arrAllocationGroups.Add(objItem.FiscalDocRef.AllocationGroup, objItem.FiscalDocRef.AllocationGroup)
						End If
						If dtStartDate.Year < 2000 Then
							dtStartDate = objItem.FiscalDocRef.DocumentCreateDate
						End If
						If objItem.FiscalDocRef.DocumentCreateDate.Year > 1900 AndAlso objItem.FiscalDocRef.DocumentCreateDate < dtStartDate Then
							dtStartDate = objItem.FiscalDocRef.DocumentCreateDate
						End If
					End If
					Dim iQty As Integer = objItem.Quantity
					Dim dTotalValue As Decimal = objItem.TotalValue
					Dim dDiscount As Decimal = objItem.Discount(True)
					' Pay lines use the media base value less change, rounded to 2 places.
					' Example: 50.00 tendered with 7.35 change gives 42.65.
					If objItem.LineType = cTransItem.eLineTypes.PayLineTyp Then
						'Adjust total to remove change.
						dTotalValue = System.Math.Round(objItem.MediaBaseValue - objItem.ChangeValue, 2)
					End If
					' Corrected lines flip the signs of quantity, total and discount, so they
					' reverse the original amounts.
					If objItem.CorrectedStatus Then
						iQty = iQty * -1
						dTotalValue = dTotalValue * -1
						dDiscount = dDiscount * -1
					End If

					Dim objProcessLine As New cProcessLine
					objProcessLine.m_objItem = objItem
					objProcessLine.m_objExistingDocRef = objItem.FiscalDocRef
					objProcessLine.m_objNewDocRef = New cDocumentReference
					objProcessLine.m_objNewDocRef.PositionNumber = iPositionNumber
					objProcessLine.m_objNewDocRef.StoreNumber = m_szLocation
					objProcessLine.m_objNewDocRef.TerminalNumber = TerminalString
					objProcessLine.m_objNewDocRef.DocumentType = objDoc.m_eDocumentType
					objProcessLine.m_objNewDocRef.DocumentCreateDate = objRetVal.m_dtCreateDate
					objProcessLine.m_objNewDocRef.DocumentNumber = objRetVal.m_szDocumentNo
					If objDoc.m_objDocument Is Nothing = False Then
						objProcessLine.m_objNewDocRef.FiscalDocumentNumber = objDoc.m_objDocument.FiscalDocumentNumber
					Else
						objProcessLine.m_objNewDocRef.FiscalDocumentNumber = ""
					End If
					objProcessLine.m_objNewDocRef.DocumentGuid = objRetVal.m_szDocGuid
					objProcessLine.m_objNewDocRef.DocumentId = objRetVal.m_szDocGuid
					objProcessLine.m_objNewDocRef.DocumentBookDate = objRetVal.m_dtBookDate
					objProcessLine.m_objNewDocRef.ProcessedState = cDocumentReference.eProcessedState.eWaiting
					objProcessLine.m_objNewDocRef.Qty = iQty
					objProcessLine.m_objNewDocRef.TotalValue = dTotalValue
					objProcessLine.m_objNewDocRef.CorrectionStatus = objItem.CorrectedStatus
					objProcessLine.m_objNewDocRef.ItemType = CInt(GetItemType(objItem))
					objProcessLine.m_objNewDocRef.AllocationGroup = objTrans.TrackDescription

					' Sale receipts reuse the tax already worked out on the item. Other document
					' types recalculate tax on the possibly negated total, using the global tax
					' options and the terminal's default seat area.
					Dim dItemTotalTax As Double
					Dim dTaxRateUsed As Double
					If objDoc.m_eDocumentType = cRetailForceRequests.eDocumentType.SaleReceipt Then
						dItemTotalTax = objItem.TotalTax
						dTaxRateUsed = objItem.TaxRateUsed
					Else
						Dim objCalcTaxRes As cTransItem.cCalcTaxValueResult = objItem.CalcTaxForValue(CDbl(dTotalValue), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.TranTaxModeNetGross) _
						 , objThisEcr.DefaultSeatArea _
						 , cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.TaxAdjustTaxRate) _
						 , cGlobalOptions.GetOption.m_iDefaultTaxRate _
						 , cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.TaxDefIncTaxRate) _
						 , 0, cGlobalOptions.GetOption.m_eTaxCalcSystem)
						dItemTotalTax = objCalcTaxRes.m_dTotalTax
						dTaxRateUsed = objCalcTaxRes.m_dTaxRateUsed
					End If
					' Base values use the total before discount, and net and gross use total plus
					' discount, with the same tax amount in both. Example: total 10.00, discount
					' 1.00 and tax 1.60 give base gross 10.00, base net 8.40, gross 11.00, net
					' 9.40 and tax value 1.60.
					objProcessLine.m_objNewDocRef.BaseGrossValue = dTotalValue
					objProcessLine.m_objNewDocRef.BaseNetValue = CDbl(dTotalValue) - dItemTotalTax
					objProcessLine.m_objNewDocRef.BaseTaxValue = objProcessLine.m_objNewDocRef.BaseGrossValue - objProcessLine.m_objNewDocRef.BaseNetValue
					' If no VAT id record comes back, VatIdentification keeps the new reference's
					' default, while VatPercent is still set.
					Dim objVatId As cFiscalisationVatId.cFiscalisationVatIdRec = GetVatId(dTaxRateUsed)
					If objVatId Is Nothing = False Then
						objProcessLine.m_objNewDocRef.VatIdentification = objVatId.m_lId
					End If
					objProcessLine.m_objNewDocRef.VatPercent = dTaxRateUsed
					objProcessLine.m_objNewDocRef.NetValue = CDbl(dTotalValue + dDiscount) - dItemTotalTax

					objProcessLine.m_objNewDocRef.GrossValue = dTotalValue + dDiscount
					objProcessLine.m_objNewDocRef.TaxValue = objProcessLine.m_objNewDocRef.GrossValue - objProcessLine.m_objNewDocRef.NetValue

					objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Sale

					' Each line type sets the business transaction type. Only lines added to
					' arrLines become positions, and pay lines go to arrPays for the payments
					' array. For other types not listed, a line becomes a position only when it
					' counts toward the subtotal.
					Select Case objItem.LineType
						Case cTransItem.eLineTypes.PayLineTyp
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Sale
							arrPays.Add(objProcessLine)
						Case cTransItem.eLineTypes.DiscountTyp
							arrDiscounts.Add(objProcessLine)
						Case cTransItem.eLineTypes.Text
							arrTexts.Add(objProcessLine)

						Case cTransItem.eLineTypes.XPaidOut
							Select Case objItem.CreditType
								Case cTransItem.eCreditType.CreditToken
									objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Refund
								Case cTransItem.eCreditType.CreditCash
									objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.CashWithdrawal
								Case cTransItem.eCreditType.CanNotCredit
									objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Sale
								Case Else
									objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Sale
							End Select
							arrLines.Add(objProcessLine)

						Case cTransItem.eLineTypes.Instalment
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.StoredValueCard
							arrLines.Add(objProcessLine)

						Case cTransItem.eLineTypes.XDeposit
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Sale
							arrLines.Add(objProcessLine)

						Case cTransItem.eLineTypes.ElZahlenSubtype
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Refund
							arrLines.Add(objProcessLine)

						Case cTransItem.eLineTypes.XPayIn
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.CashWithdrawal
							arrLines.Add(objProcessLine)

						Case cTransItem.eLineTypes.PaidOutTyp
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.CashDeposit
							arrLines.Add(objProcessLine)

						Case cTransItem.eLineTypes.Deposit
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.StoredValueCard
							arrLines.Add(objProcessLine)

						Case cTransItem.eLineTypes.ABOTyp
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.StoredValueCardCancellation
							arrLines.Add(objProcessLine)
						Case cTransItem.eLineTypes.PayIntyp
							objProcessLine.m_objNewDocRef.BusinessTransactionType = cRetailForceRequests.eBusinessTransactionTypes.Deposit

							arrLines.Add(objProcessLine)

						Case Else
							If objItem.AddToSubTotal = True Then
								'Add line to arrLines
								arrLines.Add(objProcessLine)
							End If
					End Select
				Next
				Dim iPositions As Integer = 0

				Dim objPositionJson As New StringBuilder("")
				Dim arrPayInfo As New ArrayList
				Dim objPaymentJson As New StringBuilder("")

				Dim bCancellation As Boolean = False
				' The position and payment writers both add to arrPayInfo, which holds every item
				' whose reference needs its processed state set after sending.
				For Each objLine As cProcessLine In arrLines
					OutPutPositionJson(objPositionJson, objLine, objDoc.m_eDocumentType, iPositions, arrPayInfo)
				Next
				Dim objJson As New StringBuilder("")
				objJson.Append("{")
				objJson.Append(cUtilities.AddJSONField("ModelVersion", MODEL_VER, True, True))
				objJson.Append(cUtilities.AddJSONField("UniqueClientId", objDoc.m_szClientId, True, True))
				objJson.Append(cUtilities.AddJSONField("AdditionalFields", "{}", False, True))
				objJson.Append(cUtilities.AddJSONField("AutomaticVatCalculation", "0", False, True))
				objJson.Append(cUtilities.AddJSONField("DocumentGuid", objRetVal.m_szDocGuid, True, True))
				objJson.Append(cUtilities.AddJSONField("DocumentId", objRetVal.m_szDocGuid, True, True))
				objJson.Append(cUtilities.AddJSONField("CreateDate", cUtilities.FiscalDateTimeString(objRetVal.m_dtCreateDate), True, True))
				objJson.Append(cUtilities.AddJSONField("BookDate", cUtilities.FiscalDateTimeString(objRetVal.m_dtBookDate), True, True))
				objJson.Append(cUtilities.AddJSONField("PositionCount", iPositions, False, True))
				objJson.Append(cUtilities.AddJSONField("isTraining", objTrans.TrainingTrack, False, True))
				objJson.Append(cUtilities.AddJSONField("CancellationDocument", bCancellation, False, True))
				' processStartDate is left out when no valid start date was found.
				If dtStartDate.Year > 1900 Then
					objJson.Append(cUtilities.AddJSONField("processStartDate", cUtilities.FiscalDateTimeString(dtStartDate), True, True))
				End If
				' Without a created fiscal document, number, revision and start time are written
				' as 0. Resubmit later replaces exactly these zeros.
				If objDoc.m_objDocument Is Nothing = False Then
					objJson.Append(cUtilities.AddJSONField("fiscalDocumentNumber", objDoc.m_objDocument.FiscalDocumentNumber, False, True))
					objJson.Append(cUtilities.AddJSONField("fiscalDocumentRevision", objDoc.m_objDocument.AdditionalFields.FiscalDocumentRevision, False, True))
					objJson.Append(cUtilities.AddJSONField("FiscalDocumentStartTime", objDoc.m_objDocument.FiscalDocumentStartTime, False, True))
				Else
					objJson.Append(cUtilities.AddJSONField("fiscalDocumentNumber", 0, False, True))
					objJson.Append(cUtilities.AddJSONField("fiscalDocumentRevision", 0, False, True))
					objJson.Append(cUtilities.AddJSONField("FiscalDocumentStartTime", 0, False, True))
				End If
				objJson.Append(cUtilities.AddJSONField("DocumentType", objDoc.m_eDocumentType, False, True))
				OutPutUserObject(objJson, objRecItem.ClerkSoldItem, True)
				OutPutAllocationGroupObject(objJson, arrAllocationGroups, True)
				' Payments are written only for a final document, so a document that is not final
				' carries positions alone.
				If bFinal = True Then
					For Each objItem As cProcessLine In arrPays
						OutPutPaymentsJson(objPaymentJson, objItem, arrPayInfo)
					Next
				End If

				objJson.Append(cUtilities.AddJSONStartArray("Positions"))
				objJson.Append(objPositionJson.ToString)
				objJson.Append(cUtilities.AddJSONEndArray(True))

				' payments is the last field, so its array closes without a comma.
				objJson.Append(cUtilities.AddJSONStartArray("payments"))
				objJson.Append(objPaymentJson.ToString)
				objJson.Append(cUtilities.AddJSONEndArray(False))


				objJson.Append("}")

				objRetVal.m_szOrderJson = objJson.ToString
				cLog.Log(m_szAppPath, cLog.eLogType.eFiscal, objJson.ToString)

				If objRetVal.m_bError = False Then
					If objDoc.m_bError = False Then
						' If the first send fails with the framework's "underlying connection was
						' closed" text, it is sent exactly once more.
						Dim objRes As cRetailForceRequests.cStoreDocumentResult = m_objRetailForceRequests.StoreDocument(objJson.ToString, Net.HttpStatusCode.OK)
						If objRes.m_szError.IndexOf("The underlying connection was closed") > -1 Then
							objRes = m_objRetailForceRequests.StoreDocument(objJson.ToString, Net.HttpStatusCode.OK)
						End If
						' Any user message in the response is passed back, even when the store
						' failed.
						If objRes.m_objResponse Is Nothing = False Then
							objRetVal.m_szUserMessage = objRes.m_objResponse.UserMessage
						End If
						If objRes.m_bError = True Then
							objRetVal.m_bError = True
							objRetVal.m_szError = objRes.m_szError
							' For validation failures the document is sent to validation, and the
							' last "error"-level message replaces the generic error.
							If objRetVal.m_szError.ToLower.IndexOf("validation") > -1 Then
								Dim objValidate As cRetailForceRequests.cValidateDocumentResult = m_objRetailForceRequests.ValidateDocument(objJson.ToString)
								If objValidate.m_arrErrors Is Nothing = False Then
									For Each objError As cRetailForceRequests.cErrorRec In objValidate.m_arrErrors
										If objError.errorLevel = "error" Then
											objRetVal.m_szError = objError.errorText
										End If
									Next
								End If
							End If
							For Each objItem As cTransItem In arrPayInfo
								objItem.FiscalDocRef.ProcessedState = cDocumentReference.eProcessedState.eError
							Next
						Else
							'OK
							If objRes.m_objResponse.AdditionalFields Is Nothing = False Then
								' On success the QR code data and print message from the response
								' are stored on the transaction for printing.
								objTrans.SetFiscalData(objRes.m_objResponse.AdditionalFields.QrCodeDataString, objRes.m_objResponse.PrintMessage)
							End If
							For Each objItem As cTransItem In arrPayInfo
								objItem.FiscalDocRef.ProcessedState = cDocumentReference.eProcessedState.eProcessed
							Next
						End If
					Else
						' When document creation had already failed, nothing is sent. The error is
						' passed on, and the next poll is brought forward so the poll thread
						' reconnects within about a second.
						objRetVal.m_bError = True
						m_dtNextPoll = Date.Now
						objRetVal.m_szError = objDoc.m_szError
						For Each objItem As cTransItem In arrPayInfo
							objItem.FiscalDocRef.ProcessedState = cDocumentReference.eProcessedState.eError
						Next
					End If
				Else
					m_dtNextPoll = Date.Now
				End If
			End If
			If objRetVal.m_bError = True Then
				cLog.Log(m_szAppPath, cLog.eLogType.eFiscal, "** OUT STORETRANS ERROR ** " & objRetVal.m_szError)
			Else
				cLog.Log(m_szAppPath, cLog.eLogType.eFiscal, "** OUT STORETRANS ** " & objRetVal.m_szError)
			End If
		End If
		Return objRetVal
	End Function

	Private Sub SendDoc()
	End Sub

	''' <summary>
	''' Looks up the VAT id for a rate: first the in-memory cache, then the remote service, then the
	''' local table if the service fails. A successful result is cached and written back to the
	''' local table. Cache keys are Double values, so rates must match exactly. The record is
	''' returned even when it carries an error, so callers check m_bError.
	''' </summary>
	Private Function GetVatId(ByVal dRate As Double) As cFiscalisationVatId.cFiscalisationVatIdRec
		Dim objRec As cFiscalisationVatId.cFiscalisationVatIdRec = Nothing

		If m_arrTaxIds.ContainsKey(dRate) Then
			objRec = CType(m_arrTaxIds.Item(dRate), cFiscalisationVatId.cFiscalisationVatIdRec)
		Else
			objRec = m_objRetailForceRequests.GetVatId(dRate)
			If objRec.m_bError = True Then
				objRec = m_rstFiscalVatId.GetVatId(dRate)
			End If
			If objRec.m_bError = False Then
				If m_arrTaxIds.ContainsKey(dRate) = False Then
					m_arrTaxIds.Add(dRate, objRec)
				End If
				'Update ours as well
				m_rstFiscalVatId.UpdateVatId(dRate, objRec.m_lId)
			End If
		End If

		Return objRec
	End Function

	''' <summary>
	''' Terminal number padded to 3 digits, for example ECR 5 gives "005". It is used in line
	''' references and the end-of-day document.
	''' </summary>
	Private ReadOnly Property TerminalString As String
		Get
			Return m_iEcrNo.ToString.PadLeft(3, "0"c)
		End Get
	End Property

	''' <summary>
	''' Stores the location, company and terminal details, then sets up the chosen engine. For the
	''' remote engine it builds the request client from the saved interface settings, calls
	''' InitClient and looks up a VAT id for every cached tax rate. The poll thread starts on
	''' success, and also when init failed only on the cloud connection so polling can keep
	''' retrying; any other failure stops the service.
	''' </summary>
	Public Function Start(ByVal eEngine As eEngineType, ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szLocation As String, ByVal szCompanyCode As String) As cResult
		Dim objRes As New cResult
		m_eEngineType = eEngine
		m_szAppPath = szAppPath
		m_szLocation = szLocation
		m_szCompanyCode = szCompanyCode
		m_iEcrNo = objThisEcr.EcrNo
		Select Case m_eEngineType
			Case eEngineType.eNone
				StopService()
			Case eEngineType.eRetailForce
				m_objRetailForceInterface = CType(m_rstInterfaces.GetInterFace(cInterfaces.eInterfaceType.eRetailForce), cInterfaces.cRetailForceInterface)
				' An interface that is not valid stops the service without setting an error in the
				' result.
				If m_objRetailForceInterface.InterfaceValid Then
					m_objRetailForceRequests = New cRetailForceRequests(objThisEcr, szAppPath, m_objRetailForceInterface.URL, m_objRetailForceInterface.ApiKey, m_objRetailForceInterface.ApiSecret, m_objRetailForceInterface.TimeOut, m_szLocation, m_szCompanyCode, m_objRetailForceInterface.IdentificationType, m_objRetailForceInterface.IdentificationText)
					Dim objInitRes As cRetailForceRequests.cResult = m_objRetailForceRequests.InitClient
					If objInitRes.m_bError = True Then
						objRes.m_bError = True
						objRes.m_szError = objInitRes.m_szError
						objRes.m_bCloudConnectError = objInitRes.m_bCloudConnectError
					Else
						'Check Vat Ids/
						Dim arrRates As SortedList = (New cTaxRates).SortedCache
						If arrRates Is Nothing = False AndAlso arrRates.Count > 0 Then
							' A missing VAT id for a rate adds a warning to m_arrErrors but does
							' not fail Start.
							For Each objRate As cTaxRatesRec In arrRates.Values
								Dim objVatId As cFiscalisationVatId.cFiscalisationVatIdRec = GetVatId(objRate.TaxRate)
								If objVatId.m_bError Then
									objRes.m_arrErrors.Add("No Vat ID For: " & objRate.Description)
								End If
							Next
						End If
					End If
					If objRes.m_bError = False Then
						' A thread is created only if none exists, so calling Start again while
						' running does not start a second poller.
						If m_objThread Is Nothing Then
							m_objThread = New Threading.Thread(AddressOf DoThread)
							m_bRunning = True
							m_objThread.Start()
						End If
					Else
						If objRes.m_bCloudConnectError = True Then
							If m_objThread Is Nothing Then
								m_objThread = New Threading.Thread(AddressOf DoThread)
								m_bRunning = True
								m_objThread.Start()
							End If
						Else
							StopService()
						End If
					End If
				Else
					StopService()
				End If
			Case Else
				StopService()
				objRes.m_bError = True
				objRes.m_szError = "Not Supported"
		End Select
		Return objRes
	End Function

	''' <summary>
	''' Polls about once a second until stopped or replaced. Any exception leaves the loop, and the
	''' thread then ends with no result recorded.
	''' </summary>
	Private Sub DoThread()
		Try
			Do While m_bRunning = True AndAlso m_objThread Is Threading.Thread.CurrentThread
				Select Case m_eEngineType
					Case eEngineType.eRetailForce
						DoRetailForcePoll()
				End Select
				If m_bRunning = True Then
					Threading.Thread.Sleep(1000)
				End If
			Loop
		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' True only after a cloud connect call has run and returned without error; before the first
	''' poll it is False.
	''' </summary>
	Public ReadOnly Property Connected As Boolean
		Get
			If m_objCloudConnectRes Is Nothing = False Then
				If m_objCloudConnectRes.m_bError = True Then
					Return False
				Else
					Return True
				End If
			Else
				Return False
			End If
		End Get
	End Property

	''' <summary>
	''' Calls cloud connect when the scheduled time has passed. A failure tries again after 1
	''' minute, and a success waits 2 hours.
	''' </summary>
	Private Sub DoRetailForcePoll()
		If m_bRunning = True AndAlso Date.Now >= m_dtNextPoll Then
			m_objCloudConnectRes = m_objRetailForceRequests.CloudConnect()
			If m_objCloudConnectRes.m_bError Then
				m_dtNextPoll = Date.Now.AddMinutes(1)
			Else
				m_dtNextPoll = Date.Now.AddHours(2)
			End If
		End If
	End Sub

	''' <summary>
	''' Clears the run flag, resets the engine type and lets go of the thread reference. DoThread
	''' sees either change on its next check and exits, without being joined.
	''' </summary>
	Public Sub StopService()
		m_bRunning = False
		m_eEngineType = eEngineType.eNone
		m_objThread = Nothing
	End Sub
End Class
