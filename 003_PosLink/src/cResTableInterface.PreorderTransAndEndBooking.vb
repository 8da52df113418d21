' Turns a decoded pre-order into point-of-sale transaction lines, and pushes spend and duration
' changes back to a reservation booking when a table ends. For each pre-order item, GetTransaction
' calls the two DecodeItem overloads: a parent PLU line, plus option lines linked to it by GUID. A
' "menu" item's price is split so its components keep their own prices, and the menu line carries
' the leftover, or an adjustment line carries the shortfall. Decode fills the record, including
' m_arrItems, from a JSON reader, and GetTransaction must run after it.
' cEndReservationBooking.Start copies everything from the transaction into fields before DoWork
' runs, on a new thread or inline.
Imports EposDatabase
Imports PosLink.WebCommsEx

Partial Public Class cResTableInterface

#Region "Design My Night Booking Rec"

	Partial Private Class cDesignMyNightBookingRec

#Region "Booking Upates Record"

		Partial Public Class cPreorderRec

#Region "Trans Creation"

			''' <summary>
			''' Appends the item's lines to arrRet at catalogue-style pricing: the parent line's
			''' total is unit price times quantity, and each non-measure option value becomes its
			''' own line at that quantity.
			''' </summary>
			Private Sub DecodeItem(ByVal objItem As cPreOrderItemRec, ByRef arrRet() As cPosTransaction, ByVal objInterface As cInterfaces.cTableResInterface,
								   ByVal szMenuGUID As String)
				Dim objTrans As cPosTransaction = Nothing
				Dim objPLU As New cPlu
				Dim objPLUItem As cPluRec
				' Becomes the parent line's m_szId and each option line's LinkedId, which is what
				' ties the options to their parent.
				Dim sLinkGUID As String = System.Guid.NewGuid.ToString

				' A zero or negative PLU or quantity produces no lines at all, not even the option
				' lines.
				If objItem.m_lplu > 0 And objItem.m_iQty > 0 Then

					' When the parent PLU is not in the cache, no parent line is added and
					' objTrans stays Nothing, so measure values are skipped, but non-measure
					' option lines are still appended.
					objPLUItem = objPLU.FindCache(objItem.m_lplu)
					If objPLUItem IsNot Nothing Then

						objTrans = New cPosTransaction
						objTrans.m_szId = sLinkGUID
						objTrans.m_szMenuGUID = szMenuGUID
						objTrans.m_eType = EposDatabase.cTransItem.eLineTypes.PLU
						objTrans.m_iQty = objItem.m_iQty
						objTrans.m_dPrice = objItem.m_dbase_price
						' Example: base price 4.50 and quantity 2 give a total of 9.00, while
						' m_dPrice keeps the unit price 4.50.
						objTrans.m_dTotalValue = objItem.m_dbase_price * objItem.m_iQty
						objTrans.m_szDescription = objPLUItem.Description
						objTrans.m_lOffset = objItem.m_lplu
						' Stays 1 unless a measure option value overrides it below.
						objTrans.Modifier = 1
						objTrans.m_iPriceLevel = objInterface.DefaultPriceLevel

						' Grows the array by one slot; arrRet is ByRef, so the caller gets the
						' resized array, and Nothing becomes a one-element array.
						Dim iNum As Integer = 0
						If arrRet Is Nothing = False Then iNum = arrRet.Length
						ReDim Preserve arrRet(iNum)
						arrRet(iNum) = objTrans

					End If

					If objItem.m_arrOptions Is Nothing = False Then
						For Each objOption As cPreOrderItemOptionsRec In objItem.m_arrOptions

							Dim bMeasure As Boolean = False

							' The label is lower-cased first, so "Measure" and "MEASURE" are also
							' treated as measure options.
							If objOption.m_szlabel.ToLower = "measure" Then
								bMeasure = True
							Else
								bMeasure = False
							End If

							If objOption.m_arrValues Is Nothing = False Then
								For Each objValue As cPreOrderItemOptionsValuesRec In objOption.m_arrValues

									If bMeasure Then
										'Find out what modifier to use and apply it to the parent product.
										'This value will be added to the price of the parent.

										If objTrans Is Nothing = False Then
											' A positive modifier group wins; otherwise the
											' value's own PLU number is used as the modifier.
											If objValue.m_iModifier_Group > 0 Then
												objTrans.Modifier = objValue.m_iModifier_Group
											Else
												objTrans.Modifier = objValue.m_lplu
											End If
											' A measure option changes the parent line's total
											' per quantity, and leaves m_dPrice as the
											' base price.
											objTrans.m_dTotalValue += objValue.m_dprice_change * objItem.m_iQty
										End If
									Else

										' Values with no PLU, or whose PLU is not in the cache,
										' are dropped without a line.
										If objValue.m_lplu > 0 Then
											objPLUItem = objPLU.FindCache(objValue.m_lplu)
											If objPLUItem IsNot Nothing Then

												Dim objOptionTrans As New cPosTransaction
												objOptionTrans.m_szMenuGUID = szMenuGUID
												' Each option line gets its own fresh id and points
												' at the parent through LinkedId.
												objOptionTrans.m_szId = System.Guid.NewGuid.ToString
												objOptionTrans.m_eType = cTransItem.eLineTypes.PLU
												objOptionTrans.m_lOffset = objValue.m_lplu
												' Quantity follows the parent item. Example: a price
												' change of 1.00 with quantity 3 gives a line total
												' of 3.00.
												objOptionTrans.m_iQty = objItem.m_iQty
												objOptionTrans.m_dPrice = objValue.m_dprice_change
												objOptionTrans.m_dTotalValue = objValue.m_dprice_change * objItem.m_iQty
												objOptionTrans.m_szDescription = objPLUItem.Description
												objOptionTrans.LinkedId = sLinkGUID
												' Copied as is, even when the group is 0, unlike the
												' parent line's measure fallback to the PLU.
												objOptionTrans.Modifier = objValue.m_iModifier_Group
												objOptionTrans.m_iPriceLevel = objInterface.DefaultPriceLevel

												Dim iNum As Integer = 0
												If arrRet Is Nothing = False Then iNum = arrRet.Length
												ReDim Preserve arrRet(iNum)
												arrRet(iNum) = objOptionTrans

											End If
										End If
									End If
								Next
							End If
						Next
					End If
				End If
			End Sub

			''' <summary>
			''' Same as the first overload, except that the parent line is priced at dForceTotal
			''' instead of base price times quantity. GetTransaction uses it for a menu's leftover
			''' charge.
			''' </summary>
			Private Sub DecodeItem(ByVal objItem As cPreOrderItemRec, ByRef arrRet() As cPosTransaction, ByVal objInterface As cInterfaces.cTableResInterface, ByVal szMenuGUID As String,
								   ByVal dForceTotal As Decimal)
				Dim objTrans As cPosTransaction = Nothing
				Dim objPLU As New cPlu
				Dim objPLUItem As cPluRec
				Dim sLinkGUID As String = System.Guid.NewGuid.ToString

				If objItem.m_lplu > 0 And objItem.m_iQty > 0 Then

					objPLUItem = objPLU.FindCache(objItem.m_lplu)
					If objPLUItem IsNot Nothing Then

						objTrans = New cPosTransaction
						objTrans.m_szId = sLinkGUID
						objTrans.m_szMenuGUID = szMenuGUID
						objTrans.m_eType = EposDatabase.cTransItem.eLineTypes.PLU
						objTrans.m_iQty = objItem.m_iQty
						' Price and total are both the forced amount and are not multiplied by
						' quantity. Example: quantity 2 and dForceTotal 10 give price 10 and total
						' 10.
						objTrans.m_dPrice = dForceTotal
						objTrans.m_dTotalValue = dForceTotal
						objTrans.m_szDescription = objPLUItem.Description
						objTrans.m_lOffset = objItem.m_lplu
						objTrans.Modifier = 1
						objTrans.m_iPriceLevel = objInterface.DefaultPriceLevel

						Dim iNum As Integer = 0
						If arrRet Is Nothing = False Then iNum = arrRet.Length
						ReDim Preserve arrRet(iNum)
						arrRet(iNum) = objTrans

					End If

					If objItem.m_arrOptions Is Nothing = False Then
						For Each objOption As cPreOrderItemOptionsRec In objItem.m_arrOptions

							Dim bMeasure As Boolean = False

							If objOption.m_szlabel.ToLower = "measure" Then
								bMeasure = True
							Else
								bMeasure = False
							End If

							If objOption.m_arrValues Is Nothing = False Then
								For Each objValue As cPreOrderItemOptionsValuesRec In objOption.m_arrValues

									If bMeasure Then
										'Find out what modifier to use and apply it to the parent product.
										'This value will be added to the price of the parent.

										If objTrans Is Nothing = False Then
											If objValue.m_iModifier_Group > 0 Then
												objTrans.Modifier = objValue.m_iModifier_Group
											Else
												objTrans.Modifier = objValue.m_lplu
											End If
											' Here a measure option adds its price change once,
											' not once per quantity as in the first overload.
											objTrans.m_dTotalValue += objValue.m_dprice_change
										End If
									Else

										If objValue.m_lplu > 0 Then
											objPLUItem = objPLU.FindCache(objValue.m_lplu)
											If objPLUItem IsNot Nothing Then

												Dim objOptionTrans As New cPosTransaction
												objOptionTrans.m_szMenuGUID = szMenuGUID
												objOptionTrans.m_szId = System.Guid.NewGuid.ToString
												objOptionTrans.m_eType = cTransItem.eLineTypes.PLU
												objOptionTrans.m_lOffset = objValue.m_lplu
												objOptionTrans.m_iQty = objItem.m_iQty
												objOptionTrans.m_dPrice = objValue.m_dprice_change
												objOptionTrans.m_dTotalValue = objValue.m_dprice_change * objItem.m_iQty
												objOptionTrans.m_szDescription = objPLUItem.Description
												objOptionTrans.LinkedId = sLinkGUID
												objOptionTrans.Modifier = objValue.m_iModifier_Group
												objOptionTrans.m_iPriceLevel = objInterface.DefaultPriceLevel

												Dim iNum As Integer = 0
												If arrRet Is Nothing = False Then iNum = arrRet.Length
												ReDim Preserve arrRet(iNum)
												arrRet(iNum) = objOptionTrans

											End If
										End If
									End If
								Next
							End If
						Next
					End If
				End If
			End Sub

			''' <summary>
			''' Builds the full line list for the pre-order. Non-menu items are decoded at their own
			''' prices. Each "menu" item is priced so that its total equals m_dtotal, through a menu
			''' line or an adjustment line.
			''' </summary>
			Public Function GetTransaction() As cPosTransaction()
				Dim arrRet() As cPosTransaction = Nothing
				' Looked up once per call; it supplies the default price level and the default
				' adjustment number.
				Dim objInterface As cInterfaces.cTableResInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eDMNBookingBooking)

				If m_arrItems Is Nothing = False Then
					For Each objItem As cPreOrderItemRec In m_arrItems

						' The type is compared lower-cased, so any casing of "menu" takes this
						' branch.
						If objItem.m_sztype.ToLower = "menu" Then
							' Every line produced for this menu carries this GUID, which groups it
							' for summing and for adjustment tagging.
							Dim szMenuGUID As String = System.Guid.NewGuid.ToString
							Dim dLineTotalCosts As Decimal = 0
							Dim arrItems() As cPosTransaction = Nothing

							'Find the total cost of the menu items

							If objItem.m_arrItems Is Nothing = False Then
								For Each objSubItem As cPreOrderItemRec In objItem.m_arrItems
									' First pass into a scratch array, used only to total the
									' components; these lines are never returned.
									DecodeItem(objSubItem, arrItems, objInterface, szMenuGUID)
								Next
							End If

							'Add on the cost of these items
							If arrItems Is Nothing = False Then
								For Each objSaleItem As cPosTransaction In arrItems
									' Every line from the scratch pass was given szMenuGUID, so
									' all of them count towards the sum.
									If objSaleItem.m_szMenuGUID = szMenuGUID Then
										dLineTotalCosts += objSaleItem.m_dTotalValue
									End If
								Next
							End If

							'Any left over charge being passed in
							Dim dForceTotal As Decimal = objItem.m_dtotal - dLineTotalCosts
							' Example: menu total 30 with components totalling 20 gives 10, so the
							' menu line is priced 10. With components totalling 35 it gives -5 and
							' goes to the adjustment branch.
							If dForceTotal >= 0 Then
								' Adds the menu line before its components, so in arrRet it comes
								' ahead of them.
								DecodeItem(objItem, arrRet, objInterface, szMenuGUID, dForceTotal)
							End If

							If objItem.m_arrItems Is Nothing = False Then
								For Each objSubItem As cPreOrderItemRec In objItem.m_arrItems
									' Second pass that produces the kept component lines;
									' DecodeItem makes new GUIDs on every call, so these ids
									' differ from the scratch pass.
									DecodeItem(objSubItem, arrRet, objInterface, szMenuGUID)
								Next
							End If

							' The components cost more than the menu total, so the difference is
							' booked as a negative amount.
							If dForceTotal < 0 Then
								Dim objAdjustments As New cAdjustments

								' Writes the default adjustment number back onto the item record
								' itself, so the record keeps it after this call.
								If objItem.m_lplu < 1 Then objItem.m_lplu = objInterface.DefaultAdjustmentNo

								If objItem.m_lplu > 0 Then

									' The number must exist as an adjustment in the cache;
									' otherwise the else branch treats the amount as a PLU line.
									If objAdjustments.FindCache(objItem.m_lplu) Is Nothing = False Then

										Dim szAdjustmentGUID As String = System.Guid.NewGuid.ToString
										Dim objAjustment As New cPosTransaction
										' Unlike the other lines, the adjustment line's id is the
										' pre-order record's own id, not a new GUID.
										objAjustment.m_szId = m_szid
										objAjustment.m_szMenuGUID = szMenuGUID
										objAjustment.m_eType = cTransItem.eLineTypes.Adjustment
										objAjustment.m_iQty = objItem.m_iQty
										' Holds the negative leftover, e.g. -5; m_dPrice is not
										' set on this line.
										objAjustment.m_dTotalValue = dForceTotal
										objAjustment.m_szDescription = objItem.m_szname
										objAjustment.m_lOffset = objItem.m_lplu
										objAjustment.m_iPriceLevel = objInterface.DefaultPriceLevel
										objAjustment.m_szAdjustmentGUID = szAdjustmentGUID

										Dim iNum As Integer = 0
										If arrRet Is Nothing = False Then iNum = arrRet.Length
										ReDim Preserve arrRet(iNum)
										arrRet(iNum) = objAjustment

										If arrRet Is Nothing = False Then
											' Stamps the adjustment GUID on every line already in
											' arrRet with this menu's GUID, including the
											' components just added; lines from other menus have
											' other GUIDs and are left alone.
											For Each objSubItem As cPosTransaction In arrRet
												'Only assign the Adjustment GUID for this menu as the ajustments will be assigned for both existing and new transactions
												If objSubItem.m_szMenuGUID = szMenuGUID Then objSubItem.m_szAdjustmentGUID = szAdjustmentGUID
											Next
										End If
									Else
										' With no adjustment record, a PLU line with a negative
										' forced total and no menu GUID is tried instead;
										' DecodeItem adds it only if m_lplu is found in the PLU
										' cache.
										DecodeItem(objItem, arrRet, objInterface, "", dForceTotal)	'No Menu guid as this does not belong to a menu
									End If
								End If
							End If
						Else
							' Plain items carry an empty menu GUID, so they never match a menu's
							' grouping.
							DecodeItem(objItem, arrRet, objInterface, "")
						End If

					Next
				End If

				' Nothing when m_arrItems is Nothing or no item produced a line.
				Return arrRet
			End Function

#End Region

			''' <summary>
			''' Fills this record from element x of the szRoot array in the parsed JSON, then
			''' decodes each entry of that element's "items" array into a cPreOrderItemRec.
			''' </summary>
			Public Sub Decode(ByVal objReader As cSimpleJSONRead, ByVal szRoot As String, ByVal x As Integer)

				' Every key is read relative to szRoot[x].
				Me.m_szid = objReader.GetString(szRoot, x, "id")
				Me.m_dtcreated_date = objReader.GetDate(szRoot, x, "created_date")
				Me.m_szName = objReader.GetString(szRoot, x, "Name")
				Me.m_szemail = objReader.GetString(szRoot, x, "email")

				Me.m_dtotal_cost = objReader.GetDouble(szRoot, x, "total_cost")
				Me.m_damount_paid = objReader.GetDouble(szRoot, x, "amount_paid")
				Me.m_dservice_charge_percentage = objReader.GetDouble(szRoot, x, "service_charge_percentage")
				Me.m_dservice_charge_amount = objReader.GetDouble(szRoot, x, "service_charge_amount")

				Me.m_szsource = objReader.GetString(szRoot, x, "source")
				Me.m_szstatus = objReader.GetString(szRoot, x, "status")

				'Decode the items
				Dim objItemsField As cSimpleJSONRead.cFieldRec = objReader.GetValue(szRoot & "[" & x & "].items")
				' Without an items field, m_arrItems is left as it was.
				If objItemsField Is Nothing = False Then
					' A maximum index of -1 means the items array has no elements.
					If objItemsField.m_iMaxArray > -1 Then
						For y = 0 To objItemsField.m_iMaxArray
							Dim objRec As New cPreOrderItemRec
							' Each item decodes itself from the items field path at index y.
							objRec.Decode(objReader, objItemsField.m_szField, y)
							Dim iNum As Integer = 0
							If m_arrItems Is Nothing = False Then iNum = m_arrItems.Length
							' Appends to whatever m_arrItems already holds, so calling Decode
							' twice on one record adds the items twice.
							ReDim Preserve m_arrItems(iNum)
							m_arrItems(iNum) = objRec

						Next
					End If
				End If

			End Sub
		End Class

#End Region

	End Class

#End Region

	''' <summary>
	''' Pairs an id with a display description, both set by the constructor.
	''' </summary>
	Public Class TableDisplayRec
		Public m_szId As String = ""
		Public m_szDescription As String = ""
		Sub New(ByVal szId As String, ByVal szDesc As String)
			m_szId = szId
			m_szDescription = szDesc
		End Sub
	End Class

	''' <summary>
	''' Carries an error flag and error text; Start clears the text before work begins.
	''' </summary>
	Public Class cCreateResSendFileResult
		Public m_bError As Boolean
		Public m_szError As String

		Public Sub New()
		End Sub

	End Class

#Region "End Reservation"

	Partial Public Class cEndReservationBooking

#Region "Variables"

		Private m_szAppPath As String = String.Empty
		Private m_szVersionString As String = String.Empty
		Private m_eInterface As cInterfaces.cTableResInterface.enumReservationInterface
		Private m_objOAuth As cOAuth
		Private m_szTableLocation As String
		Private m_szAppID As String = String.Empty
		Private m_szResURL As String = String.Empty
		Private m_szResSecondSecret As String = String.Empty
		Private m_eLogType As cLog.eLogType
		Private m_szResCheckID As String

		Private m_objCurrentClerk As cClerkRec
		Private m_lTableNo As Long
		Private m_szReceiptXML As String
		Private m_dSaleTotal As Double
		Private m_iCovers As Integer
		Private m_iPort As Integer
		Private m_szIP As String
		Private m_iTableDuration As Integer
		Private m_iTimeout As Integer
		''' <summary>
		''' Created with the instance; Start resets only m_szError, not m_bError.
		''' </summary>
		Private m_objResult As New cCreateResSendFileResult
		Private m_eType As eProcessType
		Private m_szLocation As String
		Private m_szCompanyCode As String
		Private m_lCurrentTransNo As Long

		Private m_eReservationStatus As cTransaction.eNumResStatus = cTransaction.eNumResStatus.NotSet
		''' <summary>
		''' Filled in Start with the transaction's items that are not error corrected.
		''' </summary>
		Private m_arrTransItems As New ArrayList
		Private m_objTotals As cGetTotalsResult

#End Region

#Region "Update End Booking"

		''' <summary>
		''' Copies the interface settings and a snapshot of the transaction into fields, then runs
		''' DoWork. Everything DoWork may read is assigned before it starts, including when it runs
		''' on a new thread.
		''' </summary>
		Public Sub Start(ByVal eInterface As cInterfaces.cTableResInterface.enumReservationInterface, ByVal objOAuth As cOAuth, ByVal szTableLocation As String, ByVal szAppPath As String, ByVal objTrans As cTransaction, ByVal eLogType As cLog.eLogType,
				  ByVal bOnThread As Boolean, ByVal iPortNo As Integer, ByVal szIPAddress As String, ByVal eType As eProcessType, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String,
				 ByVal objClerkRec As cClerkRec, ByVal lCurrentTransNo As Long, ByVal szAppID As String, ByVal szResSecondSecret As String, ByVal szResURL As String, ByVal iTableDuration As Integer, ByVal szVersionString As String)

			m_szAppPath = szAppPath
			m_szVersionString = szVersionString

			m_eInterface = eInterface

			m_iTableDuration = iTableDuration

			m_szTableLocation = szTableLocation
			m_szAppID = szAppID
			m_szResSecondSecret = szResSecondSecret
			m_szResURL = szResURL
			m_objOAuth = objOAuth
			m_eLogType = eLogType

			' The booking id also forms part of the PUT path in UpdateBookingObject.
			m_szResCheckID = objTrans.ResCheckID

			m_lTableNo = objTrans.Offset
			m_szReceiptXML = objTrans.ResDiaryReceiptXML(m_eInterface)

			m_dSaleTotal = objTrans.SaleTotal(True, True)
			m_objTotals = objTrans.GetTotals(False)
			m_iCovers = objTrans.Covers(True)
			m_objResult.m_szError = String.Empty
			m_iPort = iPortNo
			m_szIP = szIPAddress
			m_eType = eType
			m_iTimeout = iTimeout

			m_szLocation = szLocation
			m_szCompanyCode = szCompanyCode
			m_objCurrentClerk = objClerkRec
			m_lCurrentTransNo = lCurrentTransNo

			m_eReservationStatus = objTrans.TableReservationStatus

			'Only add in items not error corrected
			For Each objItem As cTransItem In objTrans.Transaction.Items.Items()
				' Error-corrected items are left out of the copied list.
				If objItem.ErrorCorrected = False Then
					m_arrTransItems.Add(objItem)
				End If
			Next

			' With bOnThread, Start returns at once and DoWork runs on a new thread; otherwise
			' Start returns only after DoWork finishes.
			If bOnThread Then
				Dim objThread As New Threading.Thread(AddressOf DoWork)
				objThread.Start()
			Else
				DoWork()
			End If

		End Sub

		''' <summary>
		''' Replaces a field's value inside a flat JSON string. Example: with
		''' {"Duration":90,"Spend":5} and new value 120, the match "Duration":90, becomes
		''' "Duration":120,. It returns True only when the text was changed.
		''' </summary>
		Private Function UpdateField(ByVal szField As String, ByRef szPostData As String, ByVal szNewVal As String) As Boolean

			Dim szJSONSearch As String = """" & szField & """:"
			Dim szCurrentVal As String = String.Empty

			Dim iLocate As Integer = szPostData.IndexOf(szJSONSearch)
			If iLocate > -1 Then
				' Copies characters from the opening quote of the key up to and including the
				' first comma after it.
				For x = iLocate To szPostData.Length - 1
					szCurrentVal = szCurrentVal & szPostData.Chars(x)
					If szPostData.Chars(x) = "," Then Exit For
				Next
			End If

			Dim szNewField As String = """" & szField & """:" & szNewVal & ","

			If szCurrentVal.Length > 0 Then
				If szNewField.Length > 0 Then
					If szCurrentVal <> szNewField Then
						' String.Replace swaps every occurrence of the matched text, not just the
						' first.
						szPostData = szPostData.Replace(szCurrentVal, szNewField)
						Return True
					Else
						Return False
					End If
				Else
					Return False
				End If
			Else
				' A key that is not present leaves szPostData untouched.
				Return False
			End If

		End Function

		''' <summary>
		''' Re-reads the booking from objDecoder and sends a PUT with the whole booking only when
		''' spend or duration differ from the new values. szCall only labels the log lines.
		''' </summary>
		Private Sub UpdateBookingObject(ByVal objDecoder As cJSONDecoderEx, ByVal dNewSpend As Double, ByVal lNewDuration As Long, ByVal szCall As String)

			Dim m_dSpend As Double = objDecoder.GetDouble("CustomerSpend")

			Dim m_lAreaId As Long = objDecoder.GetLong("AreaId")
			Dim m_lStatus As Long = objDecoder.GetLong("Status")
			Dim m_szRestaurantId As String = objDecoder.GetString("RestaurantId")
			Dim m_eArrivalState As eNumArivalStatus = objDecoder.GetInteger("ArrivalStatus")
			Dim m_szBookingId As String = objDecoder.GetString("BookingId")
			Dim m_szBookingReference As String = objDecoder.GetString("BookingReference")
			Dim m_lCovers As Long = objDecoder.GetLong("Covers")
			Dim m_lDuration As Long = objDecoder.GetLong("Duration")
			Dim m_szTables As String = objDecoder.GetString("Tables")
			Dim m_dVisitDateTime As String = objDecoder.GetString("VisitDateTime")
			Dim m_dBookingDateTime As String = objDecoder.GetString("BookingDateTime")
			Dim m_iMealStatus As Integer = objDecoder.GetInteger("MealStatus")
			Dim m_iNumberOfBookings As Integer = objDecoder.GetInteger("NumberOfBookings")
			Dim m_lServiceId As Long = objDecoder.GetLong("ServiceID")
			Dim m_dCustomerSpend As Double = objDecoder.GetDouble("CustomerSpend")

			' Removes backslashes from the date strings before they are written back.
			m_dVisitDateTime = m_dVisitDateTime.Replace("\", "")
			m_dBookingDateTime = m_dBookingDateTime.Replace("\", "")

			'If something has changed - update
			Dim bChange As Boolean = False
			' Only spend and duration are compared; the other fields are copied through unchanged.
			If m_dCustomerSpend <> dNewSpend Then bChange = True
			If m_lDuration <> lNewDuration Then bChange = True

			If bChange Then

				Dim szPostData As String = String.Empty
				szPostData &= "{"
				szPostData &= cUtilities.AddJSONField("AreaId", m_lAreaId, False, True)
				szPostData &= cUtilities.AddJSONField("RestaurantId", m_szRestaurantId, False, True)
				szPostData &= cUtilities.AddJSONField("ArrivalStatus", CInt(m_eArrivalState), False, True)
				szPostData &= cUtilities.AddJSONField("ServiceID", m_lServiceId, False, True)

				szPostData &= cUtilities.AddJSONField("Status", m_lStatus, False, True)
				szPostData &= cUtilities.AddJSONField("BookingId", m_szBookingId, False, True)
				szPostData &= cUtilities.AddJSONField("BookingReference", m_szBookingReference, True, True)
				szPostData &= cUtilities.AddJSONField("BookingDateTime", m_dBookingDateTime, True, True)
				szPostData &= cUtilities.AddJSONField("VisitDateTime", m_dVisitDateTime, True, True)
				szPostData &= cUtilities.AddJSONField("Covers", m_lCovers, False, True)
				' Sends the new duration when it differs; otherwise the current one is sent back.
				If m_lDuration <> lNewDuration Then
					szPostData &= cUtilities.AddJSONField("Duration", lNewDuration, False, True)
				Else
					szPostData &= cUtilities.AddJSONField("Duration", m_lDuration, False, True)
				End If
				If m_dCustomerSpend <> dNewSpend Then
					szPostData &= cUtilities.AddJSONField("CustomerSpend", dNewSpend, False, True)
				Else
					szPostData &= cUtilities.AddJSONField("CustomerSpend", m_dCustomerSpend, False, True)
				End If
				szPostData &= cUtilities.AddJSONField("MealStatus", m_iMealStatus, False, True)
				szPostData &= cUtilities.AddJSONField("NumberOfBookings", m_iNumberOfBookings, False, True)
				' The table text is wrapped in brackets so it is posted as an array.
				szPostData &= cUtilities.AddJSONField("Tables", "[" & m_szTables & "]", False, False)
				szPostData &= "}"

				' Added to every PUT path sent from here.
				Dim szQuery As String = "?overrideCovers=True"

				Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = m_objOAuth.MakePUTRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & m_szTableLocation & "/Booking/" & m_szResCheckID & szQuery, szPostData, m_eLogType)
				' A timed-out request is retried exactly once; a second timeout is not retried.
				If objResult.m_bTimeOut = True Then objResult = m_objOAuth.MakePUTRequest(m_szAppPath, "WebServices/Epos/V1/Restaurant/" & m_szTableLocation & "/Booking/" & m_szResCheckID & szQuery, szPostData, m_eLogType)
				' Only the eError code is logged as a failure; any other result is logged as
				' success.
				If objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
					cLog.Log(m_szAppPath, m_eLogType, "UpdateBookingObject " & szCall & " Error: " & objResult.m_szError)
				Else
					cLog.Log(m_szAppPath, m_eLogType, "UpdateBookingObject " & szCall & " Success")
				End If

			Else
				' With no change, no request is sent and only this log line is written.
				cLog.Log(m_szAppPath, m_eLogType, "UpdateBookingObject " & szCall & " No Changes To Booking")
			End If

		End Sub

#End Region

	End Class

#End Region

End Class
