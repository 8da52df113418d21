' Client for the I-Coupon web service, used by one till. It gets and caches a bearer token with a
' client-credentials request, looks coupons up by barcode, redeems or voids them, and reports the
' sale that used them. Each remote call asks GetToken first and builds its JSON body by joining
' strings. It sends the body through the one cWebRequest helper made in the constructor and logs
' both the request and the response. A failed response becomes an error flag plus the clearest
' message found in the error body. SubmitSales is the longest path: it totals coupon values per
' code, builds receipt lines and GL lines, nets out amounts already refunded when an original
' transaction is given, and sends one body per coupon code.
Imports System.Text
Imports EposDatabase
Imports EposDatabase.cTransItem

Public Class cICouponRequests
	Implements IDisposable


	Private m_objThisEcr As EposDatabase.cECRRec					'The till this transaction was made on
	Private m_szAppPath As String										'Local path for debug logging
	Private m_szBaseURL As String										'The URL of I-Coupon Service
	Private m_iTimeOut As Integer										'How many seconds time Out for the Web Requests.
	Private m_szLocation As String									'The network location
	Private m_szCompanyCode As String								'This is NOT the same as the Company Name
	Private m_objWebRequests As EposWebComms.cWebRequest = Nothing	'Web request helper used for all calls to the service
	Private m_bKeepAliveService As Boolean							'Do we instruct the web service to keep connection open
	Private m_bSendChunked As Boolean								'Do we send web request in chunks or all at once.

	Private m_szTradingOutLetRef As String = String.Empty
	Private m_szLocationDesc As String = String.Empty
	Private m_szVersionString As String = String.Empty
	Private m_szLocationRef As String = String.Empty
	Private m_szServiceProviderRef As String = String.Empty
	''' <summary>
	''' Set in the constructor from the location, a dash and the till number padded to three digits;
	''' location ABC and till 7 give ABC-007, and till 1234 gives ABC-1234. Sent as tillRef by
	''' GetVouchers and UpdateCoupon.
	''' </summary>
	Private m_szTillRef As String = String.Empty	'Location-999
	Private m_szClientID As String = String.Empty
	Private m_szAPIKey As String = String.Empty

	''' <summary>
	''' Last token obtained. GetToken reuses it until it expires or the client ID or key changes,
	''' and clears it when a token request fails.
	''' </summary>
	Private m_objCurrentToken As cGetTokenResult = Nothing


#Region "Support Classes"

	''' <summary>
	''' Decode and UpdateCoupon cast the service's integer "type" field straight to this enum, so a
	''' number outside 0 to 2 is kept as it comes.
	''' </summary>
	Public Enum eVoucherType
		eUnknown = 0
		eAdjustment = 1
		eMedia = 2
	End Enum

	Public Enum eApplyType
		eFixedValue = 0
		ePercentage = 1
	End Enum

	''' <summary>
	''' One coupon as the service describes it. Decode fills every field, while UpdateCoupon fills
	''' only the redemption fields it reads.
	''' </summary>
	Public Class cCouponRec
		Public m_szcouponRef As String
		Public m_bredeemed As Boolean
		Public m_bexpired As Boolean
		Public m_szcouponTypeName As String
		Public m_dvalue As Decimal
		Public m_szcurrencyCode As String
		Public m_szcurrencySymbol As String
		Public m_dtstatusChangedDate As DateTime
		Public m_szobjectRef As String
		Public m_eVoucherType As eVoucherType

		''' <summary>
		''' Reads element x of the JSON array named szRoot, so x must be within that array;
		''' GetVouchers passes 0 up to the field's highest index. "value" is read as a Double and
		''' stored in a Decimal, and "type" is read as an integer and stored as eVoucherType.
		''' </summary>
		Public Sub Decode(ByVal szRoot As String, ByVal objReader As EposDatabase.cSimpleJSONRead, ByVal x As Integer)
			m_szcouponRef = objReader.GetString(szRoot, x, "couponRef")
			m_bredeemed = objReader.GetBool(szRoot, x, "redeemed")
			m_bexpired = objReader.GetBool(szRoot, x, "expired")
			m_szcouponTypeName = objReader.GetString(szRoot, x, "couponTypeName")
			m_dvalue = objReader.GetDouble(szRoot, x, "value")
			m_szcurrencyCode = objReader.GetString(szRoot, x, "currencyCode")
			m_szcurrencySymbol = objReader.GetString(szRoot, x, "currencySymbol")
			m_dtstatusChangedDate = objReader.GetDate(szRoot, x, "statusChangedDate")
			m_szobjectRef = objReader.GetString(szRoot, x, "objectRef")
			m_eVoucherType = objReader.GetInteger(szRoot, x, "type")

		End Sub
	End Class

	''' <summary>
	''' m_arrCoupons stays Nothing when the reply has no coupons array or the array has no elements.
	''' </summary>
	Public Class cGetVouchersResult
		Public m_bError As Boolean
		Public m_szError As String = String.Empty
		Public m_arrCoupons() As cCouponRec
	End Class

	''' <summary>
	''' m_dtExpires is m_dtIssued plus m_iExpiresIn seconds. m_szClientID and m_szKey record which
	''' credentials produced the token, so GetToken can tell whether it still fits the current
	''' settings.
	''' </summary>
	Public Class cGetTokenResult
		Public m_bError As Boolean
		Public m_szError As String = String.Empty
		Public m_szToken As String = String.Empty
		Public m_dtIssued As DateTime
		Public m_iExpiresIn As Integer
		Public m_dtExpires As DateTime
		Public m_szClientID As String
		Public m_szKey As String
	End Class

	Public Class cSubmitSalesResult
		Public m_bError As Boolean
		Public m_szError As String = String.Empty
	End Class

	''' <summary>
	''' Running redeemed value for one coupon code, built in SubmitSales and sent as redeemedValue.
	''' </summary>
	Private Class cCouponTotals
		Public m_szCouponCode As String
		Public m_dValue As Decimal
	End Class

	''' <summary>
	''' One line of the receipt sent to the service. m_dValue and m_iQty hold the line as recorded.
	''' The refund fields collect what later refunds took back, and Qty and Value report what is
	''' left.
	''' </summary>
	Public Class cReceiptRec
		Public m_iType As Integer				'1=Sale 2=Tender 4=Discount
		Public m_szText As String
		Public m_iQty As Integer
		Public m_dValue As Decimal
		Public m_bIsCoupon As Boolean			'used to separate coupons from other media
		'Refund Fields
		Public m_lOriginalLineNum As Long		'ECR being refunded.
		Public m_lOffset As Long				'Adjustment Number 
		Public m_eLineType As cTransItem.eLineTypes
		Public m_dRefundVal As Decimal
		Public m_iRefundQty As Integer

		''' <summary>
		''' Net quantity after refunds, raised to 1 when it falls below 1 while money is still left
		''' on the line. m_iQty 2 with m_iRefundQty 2 and Value 0 gives 0, and SubmitSales leaves
		''' that line out. m_iQty 1 with m_iRefundQty 1 and Value 1.50 gives 1.
		''' </summary>
		Public ReadOnly Property Qty() As Integer
			Get
				Dim iReturn As Integer = m_iQty - m_iRefundQty
				If iReturn < 1 AndAlso Me.Value <> 0 Then
					iReturn = 1
				End If
				Return iReturn
			End Get
		End Property

		''' <summary>
		''' Net value rounded to two places: m_dValue 10.00 less m_dRefundVal 4.00 gives 6.00.
		''' Math.Round on a Decimal rounds halves to even by default, so 2.345 gives 2.34.
		''' </summary>
		Public ReadOnly Property Value() As Decimal
			Get
				Return Math.Round(m_dValue - m_dRefundVal, 2)
			End Get
		End Property

	End Class

	''' <summary>
	''' One web voucher media line. SubmitSales adds m_dTotalValue for tender lines and
	''' m_dMediaBaseValue for every other line type.
	''' </summary>
	Public Class cSubmitVoucherRec
		Public m_szVoucherCodeUsed As String = String.Empty
		Public m_eLineType As cTransItem.eLineTypes
		Public m_dTotalValue As Decimal
		Public m_dMediaBaseValue As Double
	End Class

	''' <summary>
	''' One GL line made by MakeGLLines. m_lLineNum links it to the same line of an original
	''' transaction in FindGLLine, and m_dRefundVal collects the amounts refunded against it.
	''' </summary>
	Public Class cGLLineRec
		Public m_szGL As String = String.Empty
		Public m_szText As String = String.Empty
		Public m_dValue As Double
		Public m_dTaxRate As Double
		Public m_lLineNum As Long
		Public m_eLineType As cTransItem.eLineTypes
		Public m_dRefundVal As Double

		Public ReadOnly Property Value() As Double
			Get
				Return Math.Round(m_dValue - m_dRefundVal, 2)
			End Get
		End Property

		''' <summary>
		''' Builds one JSON object for the glLines array. The tax is worked out from the net Value,
		''' taken as gross, at m_dTaxRate. value and taxRate are written to two places and taxValue
		''' to six. String fields pass True as the third argument to AddJSONField and numbers pass
		''' False; only the last field passes False as the fourth.
		''' </summary>
		Public ReadOnly Property MakeJSON() As String
			Get
				Dim dTax As Decimal = EposDatabase.cUtilities.CalcTaxOnGross(Value, m_dTaxRate)
				Dim szReturn As String = String.Empty
				szReturn += "{"
				szReturn += EposDatabase.cUtilities.AddJSONField("gl", m_szGL, True, True)
				szReturn += EposDatabase.cUtilities.AddJSONField("text", m_szText, True, True)
				szReturn += EposDatabase.cUtilities.AddJSONField("value", EposDatabase.cUtilities.FormatNumber(Value, 2, ""), False, True)
				szReturn += EposDatabase.cUtilities.AddJSONField("taxValue", EposDatabase.cUtilities.FormatNumber(CDbl(dTax), 6, ""), False, True)
				szReturn += EposDatabase.cUtilities.AddJSONField("taxRate", EposDatabase.cUtilities.FormatNumber(m_dTaxRate, 2, ""), False, False)
				szReturn += "}"
				Return szReturn
			End Get
		End Property

	End Class

	Public Class cUpdateCouponResult
		Public m_bError As Boolean
		Public m_szError As String = String.Empty
		Public m_objCouponRec As cCouponRec
	End Class

#End Region

#Region "Dispose"
	' IDisposable
	Private disposedValue As Boolean 'To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		Me.disposedValue = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

	''' <summary>
	''' Stores the settings, derives the till reference and sets up the one cWebRequest helper that
	''' every later call uses, so construction must finish before any request. objThisEcr must not
	''' be Nothing, because its EcrNo is read here.
	''' </summary>
	Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String,
		   ByVal szClientID As String, ByVal szAPIKey As String,
		   ByVal szLocationRef As String,
		   ByVal szServiceProviderRef As String,
		   ByVal szTradingOutletRef As String,
		   ByVal szLocationDesc As String,
		   ByVal szVersionString As String)

		m_objThisEcr = objThisEcr
		m_szAppPath = szAppPath
		m_szBaseURL = szURL
		m_iTimeOut = iTimeout
		m_szLocation = szLocation
		m_szCompanyCode = szCompanyCode
		' Keep-alive is the inverse of the close-web option, and chunked sending follows its own
		' option. Both are read once, at construction.
		m_bKeepAliveService = Not EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_GENERAL101_CLOSE_WEB)
		m_bSendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_GENERAL105_SEND_CHUNKED)


		m_szTradingOutLetRef = szTradingOutletRef
		m_szLocationRef = szLocationRef
		m_szServiceProviderRef = szServiceProviderRef
		m_szTillRef = szLocation + "-" + m_objThisEcr.EcrNo.ToString.PadLeft(3, "0"c)
		m_szClientID = szClientID
		m_szAPIKey = szAPIKey
		m_szLocationDesc = szLocationDesc
		m_szVersionString = szVersionString
		EposDatabase.cUtilities.FixField(m_szLocationDesc)
		' When the description is empty after FixField, the trading outlet reference is sent as
		' tradingOutletName instead.
		If m_szLocationDesc.Length = 0 Then
			m_szLocationDesc = szTradingOutletRef
		End If

		' The helper is given the location, the terminal number, the company code and the timeout
		' in seconds for all later requests.
		m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
		m_objWebRequests.Location = m_szLocation
		m_objWebRequests.Terminal = m_objThisEcr.EcrNo
		m_objWebRequests.CompanyCode = m_szCompanyCode
		m_objWebRequests.TimeOutSeconds = m_iTimeOut
		m_objWebRequests.CompanyCode = m_szCompanyCode

	End Sub

	''' <summary>
	''' Never returns Nothing, so MakeURL can test its length without a null check.
	''' </summary>
	Public ReadOnly Property BaseURL() As String
		Get
			If m_szBaseURL Is Nothing Then
				Return String.Empty
			End If
			Return m_szBaseURL
		End Get
	End Property

	''' <summary>
	''' Adds a slash only when the base lacks a trailing one, then appends the path: base svc or
	''' svc/ plus token both give svc/token. When no base URL is set it returns an empty string
	''' rather than the bare path.
	''' </summary>
	Public Function MakeURL(ByVal szBit As String) As String

		Dim szReturn As String = Me.BaseURL

		If szReturn.Length > 0 Then
			If Not szReturn.EndsWith("/") Then
				szReturn = szReturn + "/"
			End If
			szReturn = szReturn + szBit
		End If

		Return szReturn

	End Function

	''' <summary>
	''' Returns the cached token while the current time is before its expiry and it was issued for
	''' the current client ID and key. Otherwise it posts a client-credentials form to the token
	''' path and caches the new result. A successful result is the same object that is kept in the
	''' cache, so changing it changes the cached token.
	''' </summary>
	Public Function GetToken() As cGetTokenResult

		'If we have one still valid then return that
		If m_objCurrentToken IsNot Nothing Then
			If DateTime.Now < m_objCurrentToken.m_dtExpires Then
				If m_objCurrentToken.m_szClientID = m_szClientID AndAlso m_objCurrentToken.m_szKey = m_szAPIKey Then
					Return m_objCurrentToken
				End If
			End If
		End If

		'Look up a new one
		Dim objReturn As New cGetTokenResult
		objReturn.m_szError = String.Empty
		objReturn.m_bError = False

		Dim objWebResult As EposWebComms.cWebRequest.cWebRequestResult
		Dim szURL As String = Me.MakeURL("token")
		Dim szPayload As String = String.Empty
		' POST /token
		' Content-Type: application/x-www-form-urlencoded
		' grant_type=client_credentials&client_id=<id>&client_secret=<secret>

		szPayload += "grant_type=client_credentials&"
		' Both credentials are URL-encoded so that characters such as & or = inside them cannot
		' split the form fields.
		szPayload += "client_id=" + cUtilities.UrlEncode2(m_szClientID) + "&"
		szPayload += "client_secret=" + cUtilities.UrlEncode2(m_szAPIKey)

		Dim dtStart As DateTime = DateTime.Now

		' Only the client ID goes into the log line; the secret is left out.
		EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "URL: " & szURL & " POST -> grant_type=client_credentials ID " & m_szClientID)
		objWebResult = m_objWebRequests.DoPostRequest(szURL, Nothing, szPayload, "application/x-www-form-urlencoded", "")
		If objWebResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
			EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE OK")

			Dim objReader As New EposDatabase.cSimpleJSONRead(objWebResult.m_szData)
			objReturn.m_szToken = objReader.GetString("access_token")
			objReturn.m_iExpiresIn = objReader.GetInteger("expires_in")
			' dtStart is taken before the request, so time spent waiting counts against the
			' token's life. With expires_in 3600 and a start at 10:00:00, the token counts as
			' expired from 11:00:00.
			objReturn.m_dtIssued = dtStart	'Issued At
			objReturn.m_dtExpires = dtStart.AddSeconds(objReturn.m_iExpiresIn)
			objReturn.m_szClientID = m_szClientID
			objReturn.m_szKey = m_szAPIKey
			'make the current token
			m_objCurrentToken = objReturn


		Else
			EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE ERROR-> " & objWebResult.m_szError & " Stat: " & objWebResult.m_iStatusCode & " Sec: " & objWebResult.m_dSeconds)
			' Clearing the cache makes the next call ask for a new token. The error text is the
			' body's "error" field when it has one, and the raw error otherwise.
			m_objCurrentToken = Nothing

			objReturn.m_szClientID = String.Empty
			objReturn.m_szKey = String.Empty
			objReturn.m_bError = True
			objReturn.m_szError = objWebResult.m_szError
			Dim objReader As New EposDatabase.cSimpleJSONRead(objWebResult.m_szError)
			Dim szTest As String = objReader.GetString("error")
			If szTest.Length > 0 Then
				objReturn.m_szError = szTest
			End If
		End If

		Return objReturn

	End Function

	''' <summary>
	''' Maps a transaction line to the type codes noted on cReceiptRec: Sale 1, Tender 2, Adjustment
	''' and Cashback 4. Any other line counts as a sale when it adds to the subtotal and otherwise
	''' gives 0, which MakeTransactionLines skips.
	''' </summary>
	Private Function GetLineType(ByVal objItem As EposDatabase.cTransItem) As Integer

		Select Case objItem.LineType
			Case EposDatabase.cTransItem.eLineTypes.Sale
				Return 1
			Case EposDatabase.cTransItem.eLineTypes.Tender
				Return 2
			Case EposDatabase.cTransItem.eLineTypes.Adjustment
				Return 4
			Case EposDatabase.cTransItem.eLineTypes.Cashback
				Return 4
			Case Else
				If objItem.AddToSubTotal Then
					Return 1	'treat as a sale
				End If
				Return 0

		End Select
	End Function

	''' <summary>
	''' A line counts as a coupon only when it was paid through this web voucher system and carries
	''' a voucher code.
	''' </summary>
	Private Function IsCoupon(ByVal objItem As EposDatabase.cTransItem) As Boolean
		If objItem.VoucherSystem = EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eIWebVoucher AndAlso objItem.VoucherCodeUsed.Length > 0 Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Sends one prepared body for one coupon code as a PUT to v1/coupons/&lt;code&gt;/sales with
	''' the bearer token. On failure the message comes from "message", then "error.message", and
	''' otherwise from the raw error text. A token failure gives the fixed text "Token Error" rather
	''' than the token's own message.
	''' </summary>
	Public Function SendSales(ByVal szCouponCode As String, ByVal szJSON As String) As cSubmitSalesResult

		Dim objReturn As New cSubmitSalesResult

		Dim objToken As cGetTokenResult = GetToken()
		If Not objToken.m_bError Then

			Dim objWebResult As EposWebComms.cWebRequest.cWebRequestResult
			Dim szURL As String = Me.MakeURL("v1/coupons/" & szCouponCode & "/sales")

			Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
			objHeaders.AddHeader("Authorization", "Bearer " & objToken.m_szToken)

			'Prepare data
			EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "URL: " & szURL & " PUT -> " & szJSON)

			Dim dtStart As DateTime = DateTime.Now
			objWebResult = m_objWebRequests.DoPUTRequest(szURL, objHeaders, szJSON, "application/json", "application/json")

			If objWebResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
				EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE OK-> " & objWebResult.m_szData)
				objReturn.m_bError = False	'OK
				objReturn.m_szError = String.Empty
			Else
				EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE ERROR-> " & objWebResult.m_szError & " Stat: " & objWebResult.m_iStatusCode & " Sec: " & objWebResult.m_dSeconds)

				Dim objReader As New EposDatabase.cSimpleJSONRead(objWebResult.m_szError)
				objReturn.m_szError = objWebResult.m_szError
				objReturn.m_bError = True
				Dim szTest As String = objReader.GetString("message")
				If szTest.Length > 0 Then
					objReturn.m_szError = szTest
					objReturn.m_bError = True
				Else
					szTest = objReader.GetString("error.message")
					If szTest.Length > 0 Then
						objReturn.m_szError = szTest
						objReturn.m_bError = True
					End If
				End If
			End If

		Else
			objReturn.m_bError = True
			objReturn.m_szError = "Token Error"
		End If

		Return objReturn

	End Function

	''' <summary>
	''' Turns each line that is not error-corrected into a cReceiptRec. On a refund transaction its
	''' value, media base value and quantity are negated, so a sale of quantity 2 and total 5.00
	''' becomes quantity -2 and value -5.00. Adjustments carry their media base value, cashback
	''' carries its media base value negated, and other lines carry TotalValue.
	''' </summary>
	Private Function MakeTransactionLines(ByVal objTrans As EposDatabase.cTransaction) As ArrayList

		Dim arrReturn As New ArrayList

		For Each objItem As EposDatabase.cTransItem In objTrans.TransItems.Items

			If Not objItem.ErrorCorrected Then
				Dim dValue As Double = objItem.TotalValue
				Dim dMediaBaseValue As Double = objItem.MediaBaseValue
				Dim iQty As Integer = objItem.Quantity
				If objTrans.RefundFlags.IsRefund Then
					dValue = dValue * -1
					dMediaBaseValue = dMediaBaseValue * -1
					iQty = iQty * -1
				End If

				Dim iT As Integer = GetLineType(objItem)
				If iT > 0 Then
					Dim objNew As New cReceiptRec
					objNew.m_iType = iT
					objNew.m_szText = objItem.Description
					objNew.m_iQty = iQty
					objNew.m_lOriginalLineNum = objItem.OriginalLineNum
					objNew.m_lOffset = objItem.Offset
					objNew.m_eLineType = objItem.LineType
					Select Case objItem.LineType
						Case cTransItem.eLineTypes.Adjustment
							objNew.m_dValue = dMediaBaseValue
						Case cTransItem.eLineTypes.Cashback
							objNew.m_dValue = dMediaBaseValue * -1
						Case Else
							objNew.m_dValue = dValue
					End Select

					objNew.m_bIsCoupon = IsCoupon(objItem)

					Dim bAdd As Boolean = True
					' Type 4 lines worth zero are dropped unless they are coupons, so a zero-value
					' coupon still reaches the receipt.
					If objNew.m_iType = 4 AndAlso objNew.m_dValue = 0 AndAlso Not objNew.m_bIsCoupon Then
						bAdd = False
					End If

					If bAdd Then
						arrReturn.Add(objNew)
					End If

				End If

			End If

		Next

		Return arrReturn

	End Function

	''' <summary>
	''' Returns the first line in arrLines with the same m_lLineNum. A line number of 0 or less
	''' never matches, so such GL lines are never netted against the original.
	''' </summary>
	Private Function FindGLLine(ByVal objGLLine As cGLLineRec, ByVal arrLines As ArrayList) As cGLLineRec
		For Each objLook As cGLLineRec In arrLines
			If objGLLine.m_lLineNum > 0 Then
				If objLook.m_lLineNum = objGLLine.m_lLineNum Then
					Return objLook
				End If
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Pairs a refund line with its original line. It matches on m_lOriginalLineNum when that is
	''' above 0, and otherwise on line type and offset together. The first match wins, so when two
	''' original lines share a key, every refund amount for that key is added to the first.
	''' </summary>
	Private Function FindLine(ByVal objLine As cReceiptRec, ByVal arrLines As ArrayList) As cReceiptRec
		For Each objAdd As cReceiptRec In arrLines
			If objLine.m_lOriginalLineNum > 0 Then
				If objAdd.m_lOriginalLineNum <> objLine.m_lOriginalLineNum Then
					Continue For
				End If
				Return objAdd
			Else
				'use the adjustment type and number
				If objAdd.m_eLineType = objLine.m_eLineType AndAlso objAdd.m_lOffset = objLine.m_lOffset Then
					Return objAdd
				End If
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Builds the GL lines for one coupon code from the transaction's web voucher lines. A tender
	''' line gives one line for each uncorrected sale line that carries an adjustment tied to that
	''' tender, with the sale's Offset as GL code. An adjustment line gives a single TENDER line
	''' valued at its media base value, negated on a refund.
	''' </summary>
	Private Function MakeGLLines(ByVal objTrans As EposDatabase.cTransaction, ByVal objTotal As cCouponTotals) As ArrayList

		Dim objAdjustments As New EposDatabase.cAdjustments
		Dim dThisTaxRateUsed As Double = 0.0
		Dim dBestTaxRateUsed As Double = 0.0

		Dim arrReturn As New ArrayList

		Dim arrVoucherLines As ArrayList = objTrans.GetVoucherItems(EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eIWebVoucher, objTotal.m_szCouponCode)
		If arrVoucherLines.Count > 0 Then

			Dim objNew As cGLLineRec

			For Each objTransItem As EposDatabase.cTransItem In arrVoucherLines

				Select Case objTransItem.LineType

					Case EposDatabase.cTransItem.eLineTypes.Tender

						'Check for additional lines
						'find sales lines
						Dim arrSales As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Sale)
						If arrSales IsNot Nothing AndAlso arrSales.Count > 0 Then
							For Each objSalesItem As cTransItem In arrSales
								' Only sale lines carrying an adjustment keyed to this tender
								' produce GL lines; all other sales are passed over.
								Dim objAdjustmentTotal As cAdjustmentTotal = objSalesItem.HasAdjustment(objTransItem.Key)	 'objTransItem.Offset = SaleItem.KeyNo
								If objAdjustmentTotal IsNot Nothing Then

									Dim bIgnoreAdjustment As Boolean = False
									' An adjustment marked IgnoreInTaxCalculations gives the line
									' a tax rate of 0, and that sale's rate is also kept out of
									' dBestTaxRateUsed.
									Dim objAdjustment As cAdjustmentsItem = objAdjustments.FindCache(objAdjustmentTotal.lAdjustMentNo)
									If objAdjustment IsNot Nothing Then
										bIgnoreAdjustment = objAdjustment.IgnoreInTaxCalculations
									End If

									'Calculate TaxRate used in previous screen
									If bIgnoreAdjustment = False Then	'Adjustment set NOT to affect the Tax Calculations?
										dThisTaxRateUsed = objSalesItem.TaxRateUsed
									Else
										dThisTaxRateUsed = 0.0
									End If

									' Keeps the highest positive rate seen so far; sale rates of 5
									' and then 20 leave 20.
									If dThisTaxRateUsed > 0.0 AndAlso dThisTaxRateUsed > dBestTaxRateUsed Then
										dBestTaxRateUsed = dThisTaxRateUsed
									End If

									' An adjustment total of -2.50 gives a GL value of 2.50 in a
									' sale and stays -2.50 in a refund.
									Dim dRefundAmount As Double = 0.0
									If objTrans.RefundFlags.IsRefund Then
										dRefundAmount = objAdjustmentTotal.dValue	'it IS already negative
									Else
										dRefundAmount = objAdjustmentTotal.dValue * -1
									End If

									objNew = New cGLLineRec
									objNew.m_lLineNum = objSalesItem.OriginalLineNum
									objNew.m_szGL = objSalesItem.Offset
									objNew.m_szText = objSalesItem.Description
									objNew.m_dValue = dRefundAmount
									objNew.m_eLineType = objTransItem.LineType

									If dThisTaxRateUsed > 0.0 Then
										objNew.m_dTaxRate = dThisTaxRateUsed
									End If

									arrReturn.Add(objNew)

								End If
							Next
						End If

					Case EposDatabase.cTransItem.eLineTypes.Adjustment

						objNew = New cGLLineRec
						objNew.m_eLineType = objTransItem.LineType
						objNew.m_lLineNum = objTransItem.OriginalLineNum
						objNew.m_szGL = "TENDER"
						objNew.m_szText = objTransItem.Description
						If objTrans.RefundFlags.IsRefund Then
							objNew.m_dValue = objTransItem.MediaBaseValue * -1
						Else
							objNew.m_dValue = objTransItem.MediaBaseValue
						End If

						' dBestTaxRateUsed holds only rates from tender lines handled earlier in
						' arrVoucherLines. An adjustment line that comes before any tender
						' therefore gets a rate of 0.
						If dBestTaxRateUsed > 0.0 Then
							objNew.m_dTaxRate = dBestTaxRateUsed
						End If

						arrReturn.Add(objNew)

				End Select

			Next

		End If

		Return arrReturn

	End Function

	''' <summary>
	''' Collects a transaction's web voucher medias. First come the allowed refund medias of this
	''' voucher system that have a code, then the transaction's own voucher items of the same
	''' system. A Nothing transaction gives an empty list, so SubmitSales can pass a missing
	''' original transaction straight in.
	''' </summary>
	Public Function MakeICouponLines(ByVal objTrans As EposDatabase.cTransaction) As ArrayList
		Dim arrMedia As New ArrayList
		If objTrans IsNot Nothing Then
			If objTrans.RefundFlags.AllowedMedias IsNot Nothing Then
				For Each objMed As EposDatabase.cTransaction.cRefundMediaRec In objTrans.RefundFlags.AllowedMedias
					If objMed.m_iVoucherSystem = EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eIWebVoucher Then
						If objMed.m_szVoucherCode.Length > 0 Then
							Dim objVoucherLine As New cSubmitVoucherRec
							objVoucherLine.m_dMediaBaseValue = objMed.m_dBaseValue
							objVoucherLine.m_dTotalValue = objMed.m_dValue
							objVoucherLine.m_eLineType = objMed.m_eLineType
							objVoucherLine.m_szVoucherCodeUsed = objMed.m_szVoucherCode
							arrMedia.Add(objVoucherLine)
						End If
					End If
				Next
			End If

			Dim arrVoucherLines As ArrayList = objTrans.GetVoucherItems(EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eIWebVoucher, "")
			If arrVoucherLines.Count > 0 Then
				For Each objTransItem As EposDatabase.cTransItem In arrVoucherLines
					Dim objVoucherLine As New cSubmitVoucherRec
					objVoucherLine.m_dMediaBaseValue = objTransItem.MediaBaseValue
					objVoucherLine.m_dTotalValue = objTransItem.TotalValue
					objVoucherLine.m_eLineType = objTransItem.LineType
					objVoucherLine.m_szVoucherCodeUsed = objTransItem.VoucherCodeUsed
					arrMedia.Add(objVoucherLine)
				Next
			End If
		End If
		Return arrMedia
	End Function

	''' <summary>
	''' Reports a sale paid with coupons by sending one body per coupon code. Each body carries the
	''' shared receipt lines plus that code's own GL lines and redeemed value. The result is that of
	''' the last send, or Nothing when the loop sends no body. A failed send before the last one
	''' shows up only in the saved sales file.
	''' </summary>
	Public Function SubmitSales(ByVal objThisEcr As EposDatabase.cECRRec, ByVal objTrans As EposDatabase.cTransaction,
		ByVal lCurrentTransNo As Long, ByVal iTransPOS As Integer,
		ByVal arrCouponLines As ArrayList, ByVal dtBusDate As DateTime, ByVal objOriginalTransaction As EposDatabase.cTransaction) As cSubmitSalesResult

		Dim objReturn As cSubmitSalesResult = Nothing

		If objTrans IsNot Nothing Then

			'Each Voucher ( Coupon Serial Number ) needs to be grouped
			Dim szReceiptDate As String = EposDatabase.cUtilities.MakeJSONDateTime(DateTime.Now, True)
			If arrCouponLines IsNot Nothing Then
				If arrCouponLines.Count > 0 Then

					Dim hash As New Hashtable
					Dim objTotal As cCouponTotals
					' Voucher medias of the original transaction, if there is one, are added into
					' the same per-code totals as the new coupon lines.
					Dim arrMedia As ArrayList = MakeICouponLines(objOriginalTransaction)
					If arrMedia.Count > 0 Then
						'Group Them Together
						For Each objVoucherLine As cSubmitVoucherRec In arrMedia
							If hash.ContainsKey(objVoucherLine.m_szVoucherCodeUsed) = False Then
								objTotal = New cCouponTotals
								objTotal.m_szCouponCode = objVoucherLine.m_szVoucherCodeUsed
								hash.Add(objVoucherLine.m_szVoucherCodeUsed, objTotal)
							Else
								objTotal = hash.Item(objVoucherLine.m_szVoucherCodeUsed)
							End If

							' For original medias a tender adds its total negated when the current
							' transaction is a sale, and unchanged when it is a refund. Other line
							' types add their media base value. An original tender of 10.00 adds
							' 10.00 to its code during a refund.
							If objVoucherLine.m_eLineType = cTransItem.eLineTypes.Tender Then
								If objTrans.RefundFlags.IsRefund = False Then
									objTotal.m_dValue += objVoucherLine.m_dTotalValue * -1
								Else
									objTotal.m_dValue += objVoucherLine.m_dTotalValue
								End If
							Else
								objTotal.m_dValue += objVoucherLine.m_dMediaBaseValue
							End If
						Next

						For Each objVoucherLine As cSubmitVoucherRec In arrCouponLines
							If hash.ContainsKey(objVoucherLine.m_szVoucherCodeUsed) = False Then
								objTotal = New cCouponTotals
								objTotal.m_szCouponCode = objVoucherLine.m_szVoucherCodeUsed
								hash.Add(objVoucherLine.m_szVoucherCodeUsed, objTotal)
							Else
								objTotal = hash.Item(objVoucherLine.m_szVoucherCodeUsed)
							End If

							' New coupon lines follow the opposite tender rule: negated in a
							' refund and unchanged otherwise. With an original tender of 10.00 and
							' a refund coupon line of 10.00 for the same code, the total is 10.00
							' + (-10.00) = 0.
							If objVoucherLine.m_eLineType = cTransItem.eLineTypes.Tender Then
								If objTrans.RefundFlags.IsRefund Then
									objTotal.m_dValue += objVoucherLine.m_dTotalValue * -1
								Else
									objTotal.m_dValue += objVoucherLine.m_dTotalValue
								End If
							Else
								objTotal.m_dValue += objVoucherLine.m_dMediaBaseValue
							End If
						Next

					Else
						' With no original medias, tenders follow the same rule as the
						' original-media loop: negated unless this is a refund.
						For Each objVoucherLine As cSubmitVoucherRec In arrCouponLines
							If hash.ContainsKey(objVoucherLine.m_szVoucherCodeUsed) = False Then
								objTotal = New cCouponTotals
								objTotal.m_szCouponCode = objVoucherLine.m_szVoucherCodeUsed
								hash.Add(objVoucherLine.m_szVoucherCodeUsed, objTotal)
							Else
								objTotal = hash.Item(objVoucherLine.m_szVoucherCodeUsed)
							End If

							If objVoucherLine.m_eLineType = cTransItem.eLineTypes.Tender Then
								If objTrans.RefundFlags.IsRefund = False Then
									objTotal.m_dValue += objVoucherLine.m_dTotalValue * -1
								Else
									objTotal.m_dValue += objVoucherLine.m_dTotalValue
								End If
							Else
								objTotal.m_dValue += objVoucherLine.m_dMediaBaseValue
							End If
						Next
					End If

					Dim szReceiptLines As String = String.Empty

					Dim dProductsTotal As Decimal = 0
					Dim dCouponTotal As Decimal = 0
					Dim arrReceiptLines As ArrayList = MakeTransactionLines(objTrans)

					For Each objLine As cReceiptRec In arrReceiptLines
						If objLine.m_iType = 4 Then
							dCouponTotal += objLine.m_dValue
						Else
							dProductsTotal += objLine.m_dValue
						End If
					Next

					' Each new line's value and quantity are added to the refund fields of its
					' matching original line. The original lines then replace the new ones, so the
					' receipt shows what is left. An original sale of quantity 3 and value 9.00
					' matched by a line of quantity 1 and value 3.00 is left with Qty 2 and Value
					' 6.00.
					If objOriginalTransaction IsNot Nothing Then
						'We need to add back the previously refunded totals
						Dim arrReceiptLinesOriginal As ArrayList = MakeTransactionLines(objOriginalTransaction)
						For Each objLine As cReceiptRec In arrReceiptLines
							Dim objAdd As cReceiptRec = FindLine(objLine, arrReceiptLinesOriginal)
							If objAdd IsNot Nothing Then
								objAdd.m_dRefundVal += objLine.m_dValue
								objAdd.m_iRefundQty += objLine.m_iQty
							End If
						Next
						arrReceiptLines = arrReceiptLinesOriginal
					End If

					'Now substract them all from the new lines
					dCouponTotal = 0
					dProductsTotal = 0
					For Each objLine As cReceiptRec In arrReceiptLines
						If objLine.m_iType = 4 Then
							dCouponTotal += objLine.Value
						Else
							dProductsTotal += objLine.Value
						End If
					Next

					' Receipt lines are built only when both the coupon (type 4) total and the
					' total of all other lines are non-zero. Otherwise szReceiptLines stays empty
					' and no body is sent.
					If dCouponTotal <> 0 And dProductsTotal <> 0 Then

						For Each objLine As cReceiptRec In arrReceiptLines
							' Lines with no net quantity left are left out of the receipt.
							If objLine.Qty > 0 Then
								If szReceiptLines.Length > 0 Then
									szReceiptLines += ","
								End If
								szReceiptLines += "{"
								szReceiptLines += EposDatabase.cUtilities.AddJSONField("type", objLine.m_iType, False, True)
								szReceiptLines += EposDatabase.cUtilities.AddJSONField("text", objLine.m_szText, True, True)
								szReceiptLines += EposDatabase.cUtilities.AddJSONField("quantity", objLine.Qty, False, True)
								szReceiptLines += EposDatabase.cUtilities.AddJSONField("value", EposDatabase.cUtilities.FormatNumber(CDbl(objLine.Value), 2, ""), False, True)
								szReceiptLines += EposDatabase.cUtilities.AddJSONField("isCoupon", objLine.m_bIsCoupon, False, False)
								szReceiptLines += "}"
							End If
						Next

					End If

					If hash.Count > 0 Then
						' Hashtable enumeration does not follow insertion order, so the order in
						' which coupon codes are sent is not fixed.
						For Each objDictionaryEntry As DictionaryEntry In hash
							objTotal = objDictionaryEntry.Value

							Dim arrGLLines As ArrayList
							' GL lines are only built when there are receipt lines to send with
							' them.
							If szReceiptLines.Length > 0 Then

								arrGLLines = MakeGLLines(objTrans, objTotal)
								' GL lines are netted the same way as receipt lines. Each amount
								' from this transaction is added to the refund value of the
								' original GL line with the same line number, and the original
								' list then replaces the new one.
								If objOriginalTransaction IsNot Nothing Then

									Dim arrGLLinesOriginal As ArrayList = MakeGLLines(objOriginalTransaction, objTotal)
									For Each objLine As cGLLineRec In arrGLLines
										Dim objAdd As cGLLineRec = FindGLLine(objLine, arrGLLinesOriginal)
										If objAdd IsNot Nothing Then
											objAdd.m_dRefundVal += objLine.m_dValue
										End If
									Next

									arrGLLines = arrGLLinesOriginal
								End If

								Dim szGLLines As String = String.Empty
								Dim dGLTotal As Decimal = 0
								For Each objLine As cGLLineRec In arrGLLines
									' GL lines whose net value is zero are left out of the body.
									If objLine.Value <> 0 Then

										If szGLLines.Length > 0 Then
											szGLLines += ","
										End If
										szGLLines += objLine.MakeJSON
										dGLTotal += objLine.Value
									End If
								Next

								If szGLLines.Length > 0 Then

									Dim szJSON As String = String.Empty
									szJSON += "{"
									szJSON += EposDatabase.cUtilities.AddJSONField("serviceProviderRef", m_szServiceProviderRef, True, True)
									szJSON += EposDatabase.cUtilities.AddJSONField("tradingOutletRef", m_szTradingOutLetRef, True, True)
									szJSON += EposDatabase.cUtilities.AddJSONField("tradingOutletName", m_szLocationDesc, True, True)
									szJSON += EposDatabase.cUtilities.AddJSONField("receiptNumber", lCurrentTransNo, True, True)
									szJSON += EposDatabase.cUtilities.AddJSONField("receiptDate", szReceiptDate, True, True)
									szJSON += EposDatabase.cUtilities.AddJSONField("redeemedValue", EposDatabase.cUtilities.FormatNumber(CDbl(objTotal.m_dValue), 2, ""), False, True)
									' receiptLines is written as an opened array; its items and
									' the closing bracket are appended by hand, and glLines is
									' added the same way after a comma.
									szJSON += EposDatabase.cUtilities.AddJSONField("receiptLines", "[", False, False)
									szJSON += szReceiptLines
									szJSON += "]"
									If szGLLines.Length > 0 Then
										szJSON += ","
										szJSON += EposDatabase.cUtilities.AddJSONField("glLines", "[", False, False)
										szJSON += szGLLines
										szJSON += "]"
									End If
									szJSON += "}"

									objReturn = SendSales(objTotal.m_szCouponCode, szJSON)

									' A failed send writes the coupon code and then the full JSON
									' body, as two lines, to an eICSaleFile sales file for
									' dtBusDate and this till. CloseFile is called even when
									' OpenFile fails.
									If objReturn.m_bError Then
										Dim objSalesWriter = New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.eICSaleFile, gblOptions.szAppPath, dtBusDate, objThisEcr.EcrNo, 0, "icp")
										If objSalesWriter.OpenFile Then
											objSalesWriter.WriteLine(objTotal.m_szCouponCode)
											objSalesWriter.WriteLine(szJSON)
										End If
										objSalesWriter.CloseFile()

									End If

								ElseIf objTrans.RefundFlags.IsRefund = True Then
									UpdateCoupon(objTotal.m_szCouponCode, enumAction.eVoid)
								End If
							ElseIf objTrans.RefundFlags.IsRefund = True Then
								UpdateCoupon(objTotal.m_szCouponCode, enumAction.eVoid)
							End If
						Next
					Else
						objReturn = New cSubmitSalesResult
						objReturn.m_bError = True
						objReturn.m_szError = "No Receipt Lines"
					End If

				Else
					objReturn = New cSubmitSalesResult
					objReturn.m_bError = True
					objReturn.m_szError = "No Coupon Lines"
				End If
			Else
				objReturn = New cSubmitSalesResult
				objReturn.m_bError = True
				objReturn.m_szError = "No Coupon Lines"
			End If

		Else
			objReturn = New cSubmitSalesResult
			objReturn.m_bError = True
			objReturn.m_szError = "No Transaction"
		End If

		Return objReturn

	End Function

	Enum enumAction
		eNONE
		eRedeem
		eVoid
	End Enum

	'''''''
	' Get Coupons information
	'''''''
	Public Function GetVouchers(ByVal szVoucherCode As String) As cGetVouchersResult

		Dim objReturn As New cGetVouchersResult
		objReturn.m_szError = String.Empty
		objReturn.m_bError = False

		Dim objWebResult As EposWebComms.cWebRequest.cWebRequestResult
		Dim szURL As String = Me.MakeURL("v1/coupons/barcode")
		Dim szJSON As String = String.Empty

		Dim objToken As cGetTokenResult = GetToken()
		If Not objToken.m_bError Then

			Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
			objHeaders.AddHeader("Authorization", "Bearer " & objToken.m_szToken)

			szJSON += "{"
			szJSON += EposDatabase.cUtilities.AddJSONField("barcode", szVoucherCode, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("barcodeFormat", "auto", True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("tillRef", m_szTillRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("locationRef", m_szLocationRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("serviceProviderRef", m_szServiceProviderRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("tradingOutletRef", m_szTradingOutLetRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("tradingOutletName", m_szLocationDesc, True, False)
			szJSON += "}"

			'Prepare data
			EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "URL: " & szURL & " POST -> " & szJSON)

			objWebResult = m_objWebRequests.DoPostRequest(szURL, objHeaders, szJSON, "application/json", "application/json")

			If objWebResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
				EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE OK-> " & objWebResult.m_szData)

				Dim objResults As New EposDatabase.cSimpleJSONRead(objWebResult.m_szData)
				Dim objField As EposDatabase.cSimpleJSONRead.cFieldRec = objResults.GetValue("coupons")
				If objField IsNot Nothing Then
					' When m_iMaxArray is -1 nothing is decoded. Otherwise the result array grows
					' by one element on each pass with ReDim Preserve, so three coupons resize it
					' to lengths 1, 2 and 3.
					If objField.m_iMaxArray > -1 Then
						For x As Integer = 0 To objField.m_iMaxArray
							ReDim Preserve objReturn.m_arrCoupons(x)
							objReturn.m_arrCoupons(x) = New cCouponRec
							' The field's own name is passed as the root, so Decode reads each
							' element under the array's name.
							objReturn.m_arrCoupons(x).Decode(objField.m_szField, objResults, x)
						Next
					End If
				End If

			Else
				EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE ERROR-> " & objWebResult.m_szError & " Stat: " & objWebResult.m_iStatusCode & " Sec: " & objWebResult.m_dSeconds)
				Dim objResults As New EposDatabase.cSimpleJSONRead(objWebResult.m_szError)
				objReturn.m_szError = objWebResult.m_szError
				objReturn.m_bError = True
				Dim szMessage As String = objResults.GetString("message")
				If szMessage.Length > 0 Then
					objReturn.m_szError = szMessage
				Else
					szMessage = objResults.GetString("error.message")
					If szMessage.Length > 0 Then
						objReturn.m_szError = szMessage
					End If
				End If

			End If

		Else
			objReturn.m_bError = True
			objReturn.m_szError = objToken.m_szError
		End If

		Return objReturn

	End Function

	'''''''
	' Redeem or void a coupon
	'''''''
	Public Function UpdateCoupon(ByVal couponRef As String, ByVal eAction As enumAction) As cUpdateCouponResult

		Dim objReturn As New cUpdateCouponResult
		objReturn.m_szError = String.Empty
		objReturn.m_bError = False

		Dim objWebResult As EposWebComms.cWebRequest.cWebRequestResult
		Dim szURL As String = Me.MakeURL("v1/coupons/" & couponRef)
		Dim szJSON As String = String.Empty

		Dim szAction As String = String.Empty
		Select Case eAction
			Case enumAction.eRedeem
				szAction = "redeem"
			Case enumAction.eVoid
				szAction = "void"
		End Select

		Dim objToken As cGetTokenResult = GetToken()
		If Not objToken.m_bError Then

			Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo
			objHeaders.AddHeader("Authorization", "Bearer " & objToken.m_szToken)

			szJSON += "{"
			szJSON += EposDatabase.cUtilities.AddJSONField("action", szAction, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("tillRef", m_szTillRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("locationRef", m_szLocationRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("serviceProviderRef", m_szServiceProviderRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("tradingOutletRef", m_szTradingOutLetRef, True, True)
			szJSON += EposDatabase.cUtilities.AddJSONField("tradingOutletName", m_szLocationDesc, True, False)
			szJSON += "}"

			'Prepare data
			EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "URL: " & szURL & " PUT -> " & szJSON)

			objWebResult = m_objWebRequests.DoPUTRequest(szURL, objHeaders, szJSON, "application/json", "application/json")

			If objWebResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
				EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE OK-> " & objWebResult.m_szData)

				Dim objResults As New EposDatabase.cSimpleJSONRead(objWebResult.m_szData)
				Dim objCoupon As EposDatabase.cSimpleJSONRead.cFieldRec = objResults.GetValue("redemption")
				If objCoupon IsNot Nothing Then
					objReturn.m_objCouponRec = New cCouponRec
					objReturn.m_objCouponRec.m_szobjectRef = objResults.GetString("redemption.objectRef")
					objReturn.m_objCouponRec.m_szcurrencyCode = objResults.GetString("redemption.currencyCode")
					objReturn.m_objCouponRec.m_dvalue = objResults.GetDouble("redemption.value")
					objReturn.m_objCouponRec.m_eVoucherType = objResults.GetInteger("redemption.type")
				End If

			Else
				EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.ICOUPONWEB, "RESPONSE ERROR-> " & objWebResult.m_szError & " Stat: " & objWebResult.m_iStatusCode & " Sec: " & objWebResult.m_dSeconds)
				' The error body is parsed for a message in the same order as GetVouchers:
				' "message", then "error.message", then the raw error text.
				Dim objResults As New EposDatabase.cSimpleJSONRead(objWebResult.m_szError)
				objReturn.m_szError = objWebResult.m_szError
				objReturn.m_bError = True
				Dim szMessage As String = objResults.GetString("message")
				If szMessage.Length > 0 Then
					objReturn.m_szError = szMessage
				Else
					szMessage = objResults.GetString("error.message")
					If szMessage.Length > 0 Then
						objReturn.m_szError = szMessage
					End If
				End If

			End If

		Else
			objReturn.m_bError = True
			objReturn.m_szError = objToken.m_szError
		End If

		Return objReturn

	End Function


End Class
