''' <summary>
''' Works out which sale-issued receipt vouchers a transaction qualifies for, asks the voucher web
''' service to issue them in one batched call, and prints each voucher it issues. The constructor
''' captures the transaction, its subtotal, its track name and the currency symbol. PrintVouchers
''' collects candidate voucher heads from the cache into m_arrVouchers and then runs
''' PrintVouchersSub, either on a new below-normal thread or inline. PrintVouchersSub passes each
''' candidate through PrintVoucher, which checks eligibility and gathers accepted heads into a
''' SortedList keyed by voucher number. CallService sends that list to the service and prints each
''' issued voucher through cPrinting.PrintVoucher.
''' </summary>
Public Class cVoucherPrinting

	Private m_objTransaction As EposDatabase.cTransaction

	Private m_iReceiptPrinterNo As Integer

	Private m_szCurrencySymbol As String = String.Empty
	Private m_objClerkRec As EposDatabase.cClerkRec
	Private m_lCurrentTransNo As Long
	Private m_lCustomerNo As Long = 0

	Private m_dSubTotal As Double = 0

	''' <summary>
	''' Holds cVoucherRec candidates. PrintVouchers fills it, and PrintVouchersSub reads it,
	''' possibly on another thread.
	''' </summary>
	Private m_arrVouchers As New ArrayList

	Private m_szTrackName As String

	Private m_szAppPath As String = String.Empty

	Private m_objThisEcr As EposDatabase.cECRRec

	''' <summary>
	''' Passed unchanged to cPrinting.PrintVoucher for every voucher printed.
	''' </summary>
	Private m_bOnThread As Boolean

	''' <summary>
	''' Nothing happens unless a positive receipt printer number, a transaction and a clerk were
	''' supplied. Candidates are gathered only when the printer is found in the printer cache with a
	''' positive printer number.
	''' </summary>
	Public Sub PrintVouchers(bOnThread As Boolean, bFinal As Boolean)
		m_bOnThread = bOnThread
		If m_iReceiptPrinterNo > 0 AndAlso Not m_objTransaction Is Nothing AndAlso Not m_objClerkRec Is Nothing Then

			Dim objPrinters As New EposDatabase.cPrinters()
			Dim objPrintDoc As New cPrintDocument()

			Dim objReceiptPrinter As EposDatabase.cPrintersRec = Nothing
			Dim lReceiptPrinterNo As Long = 0

			If m_iReceiptPrinterNo > 0 Then
				objReceiptPrinter = objPrinters.FindCache(m_iReceiptPrinterNo)
				If Not objReceiptPrinter Is Nothing Then lReceiptPrinterNo = objReceiptPrinter.m_lPrinterNo
			End If

			If lReceiptPrinterNo > 0 Then
				' Loads the print configuration for the printer model before any voucher is
				' printed.
				Call objPrintDoc.FindConfig(objReceiptPrinter.m_eModelNo, objReceiptPrinter)

				Dim objHead As EposDatabase.cReceiptVoucherHeadRec

				Dim objCache As SortedList = New EposDatabase.cReceiptVoucherHead().SortedCache

				If Not objCache Is Nothing AndAlso objCache.Count > 0 Then
					Dim it As IDictionaryEnumerator = objCache.GetEnumerator()
					Dim objEnt As DictionaryEntry

					While it.MoveNext()
						objEnt = CType(it.Current, DictionaryEntry)
						objHead = CType(objEnt.Value, EposDatabase.cReceiptVoucherHeadRec)

						' Only heads with the eVoucherSale issue type become candidates; every
						' other head in the cache is skipped.
						If objHead.m_eIssueType = EposDatabase.cReceiptVoucherHeadRec.eVoucherIssueType.eVoucherSale Then

							Dim objVoucherRec As New cVoucherRec()

							objVoucherRec.m_objHeadRec = objHead

							' A basket total is attached only to heads that have a basket group.
							' PrintVoucher returns without printing for any record whose basket
							' total is Nothing.
							If objHead.m_lBasketGroup > 0 Then

								Dim objBasketTotal As EposDatabase.cTransaction.cBasketTotalResult = m_objTransaction.BasketTotal(CInt(objHead.m_lBasketGroup), True, False)

								objVoucherRec.m_objBasketTotal = objBasketTotal

							End If

							m_arrVouchers.Add(objVoucherRec)

						End If

					End While

				End If
			End If

			If Not m_arrVouchers Is Nothing AndAlso m_arrVouchers.Count > 0 Then

				If bFinal = True Then EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eSoapProcessing, "In ProcessMediaFinal In PrintVouchers")

				' On the thread path, this method returns before printing finishes, and any
				' exception from creating or starting the thread is swallowed.
				If bOnThread = True Then
					Try
						Dim thrCallProcessMediaFinal As New Threading.Thread(AddressOf PrintVouchersSub)
						thrCallProcessMediaFinal.Name = "PrintVouchersSub"
						thrCallProcessMediaFinal.Priority = Threading.ThreadPriority.BelowNormal
						Call thrCallProcessMediaFinal.Start()
					Catch ex As Exception

					End Try
				Else
					Call PrintVouchersSub()
				End If

				If bFinal = True Then EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eSoapProcessing, "In ProcessMediaFinal Out PrintVouchers")

			End If

		End If
	End Sub

	Private Sub PrintVouchersSub()

		If Not m_arrVouchers Is Nothing AndAlso m_arrVouchers.Count > 0 Then

			Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eVoucherPrinting, "In PrintVouchersSub Count = " & m_arrVouchers.Count)

			' Passed in non-Nothing, so PrintVoucher only adds accepted heads to it and never
			' calls the service itself.
			Dim arrUseVouchers As SortedList = New SortedList

			For Each objVoucherRec As cVoucherRec In m_arrVouchers
				If Not objVoucherRec.m_objHeadRec Is Nothing AndAlso objVoucherRec.m_objHeadRec.m_eIssueType = EposDatabase.cReceiptVoucherHeadRec.eVoucherIssueType.eVoucherSale Then
					Call PrintVoucher(objVoucherRec, arrUseVouchers, TrackName)
				End If
			Next

			' Print final list of vouchers
			If arrUseVouchers.Count > 0 Then

				Dim objFinalResult As cPrintVoucherResult = New cPrintVoucherResult()

				' One batched service call for every accepted voucher, with 8 passed as
				' iTimeOutSeconds.
				Call CallService(objFinalResult, arrUseVouchers, 8, TrackName)

			End If

			Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eVoucherPrinting, "Out PrintVouchersSub")

		End If
	End Sub

	''' <summary>
	''' Checks run in this order: record, head and basket total present; voucher number above zero;
	''' head enabled; today inside the head's run dates; time restriction allows it. A failure in
	''' the first four leaves the result with no print and no error. A failed date-range or
	''' time-restriction check sets an error message instead.
	''' </summary>
	Public Function PrintVoucher(objVoucherRec As cVoucherPrinting.cVoucherRec, ByRef arrUseVouchers As SortedList, szTrackName As String) As cPrintVoucherResult

		Dim objResult As New cPrintVoucherResult

		If Not objVoucherRec Is Nothing Then
			If Not objVoucherRec.m_objHeadRec Is Nothing Then
				If Not objVoucherRec.m_objBasketTotal Is Nothing Then

					' Today's date at midnight, so the date-range check ignores the time of day.
					Dim dtCurr As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, 0, 0, 0)

					Dim objTimeRes As New EposDatabase.cTimeRestrictions()

					If objVoucherRec.m_objHeadRec.m_lVoucherNo > 0 Then

						If objVoucherRec.m_objHeadRec.m_bEnabled Then
							If EposDatabase.cUtilities.DateRangeValid(dtCurr, objVoucherRec.m_objHeadRec.RunFrom, objVoucherRec.m_objHeadRec.RunTo) Then

								If objTimeRes.IsAllowed(EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.eVoucher, objVoucherRec.m_objHeadRec.m_lVoucherNo) Then

									objResult.m_bPrint = True

									If objResult.m_bPrint Then
										If objVoucherRec.m_objHeadRec.m_lBasketGroup > 0 Then
											' A basket group with no items sold is an error, not
											' merely a skip.
											If objVoucherRec.m_objBasketTotal.m_lNoItemsSold < 1 Then
												objResult.m_bError = True
												objResult.m_bPrint = False
												objResult.m_szError = EposDatabase.cUsrTxt.Txt("No Items Sold For This Basket")
											Else
												' A zero minimum or maximum means no bound. For
												' example, with SubTotalMin 10 and a basket total of
												' 7.5, the voucher is not printed, but no error is
												' set.
												If objVoucherRec.m_objHeadRec.SubTotalMin <> 0 AndAlso CDbl(objVoucherRec.m_objBasketTotal.m_dTotal) < objVoucherRec.m_objHeadRec.SubTotalMin Then
													objResult.m_bPrint = False
												End If
												If objVoucherRec.m_objHeadRec.SubTotalMax <> 0 AndAlso CDbl(objVoucherRec.m_objBasketTotal.m_dTotal) > objVoucherRec.m_objHeadRec.SubTotalMax Then
													objResult.m_bPrint = False
												End If
											End If
										Else
											' Without a basket group, the limits are checked
											' against the transaction subtotal taken in the
											' constructor.
											If objVoucherRec.m_objHeadRec.SubTotalMin <> 0 AndAlso m_dSubTotal < objVoucherRec.m_objHeadRec.SubTotalMin Then
												objResult.m_bPrint = False
											End If
											If objVoucherRec.m_objHeadRec.SubTotalMax <> 0 AndAlso m_dSubTotal > objVoucherRec.m_objHeadRec.SubTotalMax Then
												objResult.m_bPrint = False
											End If
										End If

										If objResult.m_bPrint Then

											' The print count is the number of items sold, at
											' least 1, capped by m_iIssueQtyPerBasketUsed when
											' that is above zero. For example, 5 items sold with a
											' cap of 3 gives 3, and 2 items sold with a cap of 0
											' gives 2.
											objVoucherRec.m_objHeadRec.m_iPrintCount = CInt(objVoucherRec.m_objBasketTotal.m_lNoItemsSold)

											If objVoucherRec.m_objHeadRec.m_iPrintCount < 1 Then
												objVoucherRec.m_objHeadRec.m_iPrintCount = 1
											End If

											If objVoucherRec.m_objHeadRec.m_iIssueQtyPerBasketUsed > 0 _
	 AndAlso objVoucherRec.m_objBasketTotal.m_lNoItemsSold > objVoucherRec.m_objHeadRec.m_iIssueQtyPerBasketUsed Then
												objVoucherRec.m_objHeadRec.m_iPrintCount = objVoucherRec.m_objHeadRec.m_iIssueQtyPerBasketUsed
											End If

											If objResult.m_bPrint AndAlso objVoucherRec.m_objHeadRec.m_iPrintCount > 0 Then

												' Called with Nothing, this creates a one-voucher
												' list and calls the service at once with timeout 0.
												' Otherwise the head is only added, and the first
												' head added for a given voucher number is the one
												' kept.
												If arrUseVouchers Is Nothing Then
													arrUseVouchers = New SortedList
													arrUseVouchers.Add(objVoucherRec.m_objHeadRec.m_lVoucherNo, objVoucherRec.m_objHeadRec)
													Call CallService(objResult, arrUseVouchers, 0, szTrackName)
												Else
													If arrUseVouchers.ContainsKey(objVoucherRec.m_objHeadRec.m_lVoucherNo) = False Then
														arrUseVouchers.Add(objVoucherRec.m_objHeadRec.m_lVoucherNo, objVoucherRec.m_objHeadRec)
													End If
												End If

											End If

										End If
									End If
								Else
									objResult.m_bError = True
									objResult.m_szError = EposDatabase.cUsrTxt.Txt("Not Valid Due To Time Restriction")
								End If
							Else
								objResult.m_bError = True
								objResult.m_szError = EposDatabase.cUsrTxt.Txt("Not Valid For This Date Range")
							End If
						End If
					End If
				End If
			End If
		End If

		Return objResult
	End Function

	''' <summary>
	''' Does nothing for an empty or Nothing list. objRet collects the error state from the service
	''' results and from printing.
	''' </summary>
	Private Sub CallService(ByRef objRet As cPrintVoucherResult, ByRef arrUseVouchers As SortedList, iTimeOutSeconds As Integer, szTrackName As String)

		If Not arrUseVouchers Is Nothing AndAlso arrUseVouchers.Count > 0 Then

			Dim objWebps As cPosLinkVoucherRequests = New cPosLinkVoucherRequests _
								(gblOptions.cThisECR, m_szAppPath,
								EposDatabase.cGlobalOptions.GetOption.CompanyCode,
								EposDatabase.cGlobalOptions.GetOption.LocationCode,
								EposDatabase.cGlobalOptions.GetOption.WebServiceUserName,
								EposDatabase.cGlobalOptions.GetOption.WebServicePassword,
								gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

			Dim objResultIssueMultiVoucher As SoapApis.PosLinkVouchersReference.cOnIssueMultiVoucherResult

			Dim szVouchers As String = String.Empty

			Dim szQty As String = String.Empty

			Dim objVoucher As EposDatabase.cReceiptVoucherHeadRec

			Dim enumVouchers As IDictionaryEnumerator = arrUseVouchers.GetEnumerator()
			Dim objEnt As DictionaryEntry

			While enumVouchers.MoveNext()

				objEnt = CType(enumVouchers.Current, DictionaryEntry)
				objVoucher = CType(objEnt.Value, EposDatabase.cReceiptVoucherHeadRec)

				' The SortedList enumerates in ascending key order, so the two lists stay aligned.
				' For example, voucher 4 with count 1 and voucher 12 with count 3 give "4,12" and
				' "1,3".
				If szVouchers.Length > 0 Then szVouchers += ","
				Dim szVoucherNo As String = CStr(objEnt.Key)
				szVouchers += szVoucherNo

				If szQty.Length > 0 Then szQty += ","
				szQty += CStr(objVoucher.m_iPrintCount)

			End While

			objResultIssueMultiVoucher = objWebps.IssueMultiVoucher(szVouchers, gblOptions.cThisECR.BusinessDate, m_lCustomerNo, Date.Now.Hour, Date.Now.Minute, szQty, iTimeOutSeconds)

			' When the call fails or issues no vouchers, nothing is printed and objRet is left
			' unchanged.
			If Not objResultIssueMultiVoucher Is Nothing AndAlso objResultIssueMultiVoucher.m_bError = False AndAlso Not objResultIssueMultiVoucher.m_arrIssuedVouchers Is Nothing AndAlso objResultIssueMultiVoucher.m_arrIssuedVouchers.Length > 0 Then

				Dim enumVouchers2 As IDictionaryEnumerator = arrUseVouchers.GetEnumerator()

				Dim objEntry As DictionaryEntry

				While enumVouchers2.MoveNext()

					objEntry = CType(enumVouchers2.Current, DictionaryEntry)
					objVoucher = CType(objEntry.Value, EposDatabase.cReceiptVoucherHeadRec)

					If Not objVoucher Is Nothing Then
						Dim objRes As SoapApis.PosLinkVouchersReference.cOnIssueVoucherResult2
						' Scans the issued results for ones whose voucher number matches this
						' head.
						For Each objRes In objResultIssueMultiVoucher.m_arrIssuedVouchers
							If Not objRes Is Nothing AndAlso objVoucher.m_lVoucherNo = objRes.m_lVoucherNo Then

								If objRes Is Nothing Then
									objRet.m_bError = True
									objRet.m_szError = objWebps.LastException
								Else
									' A service error for this voucher is copied into objRet, and
									' the scan for this head stops.
									If objRes.m_bError = True Then
										objRet.m_bError = True
										objRet.m_szError = objRes.m_szError
									Else

										Dim dtExpire As Date

										' The expiry date is set only when the day, month and year
										' are all positive and form a valid date; an invalid date
										' is swallowed.
										If objRes.m_iExpireDay > 0 AndAlso objRes.m_iExpireMonth > 0 AndAlso objRes.m_iExpireYear > 0 Then
											Try
												dtExpire = New Date(objRes.m_iExpireYear, objRes.m_iExpireMonth, objRes.m_iExpireDay)
											Catch ex As Exception

											End Try
										End If

										Call cPrinting.PrintVoucher(m_szAppPath, objRes.m_lVoucherNo, objRes.m_szVoucherCode,
																														m_objThisEcr, m_iReceiptPrinterNo, m_lCurrentTransNo, m_szCurrencySymbol,
																														m_objClerkRec, szTrackName, m_bOnThread, dtExpire, objRet.m_szError, objRet.m_bError)
										' After a successful print, the scan continues, so further
										' results with the same voucher number are also printed. A
										' print error ends the scan for this head.
										If objRet.m_bError = False Then Continue For
									End If
								End If
								Exit For
							End If
						Next
					End If
				End While
			End If
			' The service client is disposed whether or not any vouchers were issued.
			objWebps.Dispose()
			objWebps = Nothing
		End If
	End Sub

	Public ReadOnly Property TrackName As String
		Get
			' Never returns Nothing, so callers can pass it on as a string.
			If m_szTrackName Is Nothing Then Return String.Empty
			Return m_szTrackName
		End Get
	End Property

	Public Sub New(objTransaction As EposDatabase.cTransaction, iReceiptPrinterNo As Integer, objClerkRec As EposDatabase.cClerkRec, lCurrentTransNo As Long, szAppPath As String, lCustomerNo As Long, objThisEcr As EposDatabase.cECRRec)
		' The currency symbol is read from the global currency settings and passed to every
		' printed voucher.
		Dim objCurr As EposDatabase.cGlobalSettings.cCurrencySettings = CType(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)
		m_objTransaction = objTransaction
		m_iReceiptPrinterNo = iReceiptPrinterNo
		m_szCurrencySymbol = objCurr.CurrencySymbol
		m_objClerkRec = objClerkRec
		m_lCurrentTransNo = lCurrentTransNo
		m_szAppPath = szAppPath
		m_lCustomerNo = lCustomerNo
		m_objThisEcr = objThisEcr
		' With no transaction, the track name stays Nothing and the subtotal stays 0.
		If Not m_objTransaction Is Nothing Then
			m_szTrackName = m_objTransaction.TrackName
			m_dSubTotal = CDbl(m_objTransaction.SaleTotal(True, True))
		End If
	End Sub

	''' <summary>
	''' Pairs a voucher head with the basket total for its basket group; the basket total stays
	''' Nothing when the head has no group.
	''' </summary>
	Public Class cVoucherRec
		Public m_objBasketTotal As EposDatabase.cTransaction.cBasketTotalResult
		Public m_objHeadRec As EposDatabase.cReceiptVoucherHeadRec
	End Class

	''' <summary>
	''' Outcome of one eligibility check or service call; m_bPrint and m_bError are set
	''' independently of each other.
	''' </summary>
	Public Class cPrintVoucherResult
		Public m_bError As Boolean
		Public m_szError As String
		Public m_bPrint As Boolean
		Public m_objIssueResult As SoapApis.PosLinkVouchersReference.cOnIssueVoucherResult

	End Class

End Class
