' Takes orders from self-service kiosks into the till. The kiosk event handlers build a
' cPosLinkOrder, either decoded from posted JSON or read from query values, and pass it to
' ProcessKioskOrderProc with the kiosk clerk and a copy of this terminal. That function either
' cancels an existing order by voiding its transaction, or finds or creates the KioskOrders row
' keyed by order ref and device id. It keeps the order's transaction serialized in a GUID-named
' .bin file under KioskOrders, adds the posted items, and, for a closed order, takes payment
' through ProcessMediaFinal. The answer goes into e.ResponseJson and is also returned;
' GenericKioskOrder keeps it in m_objLastKioskOrderResult, which the voucher handler reads after
' the call. Calc-only runs build the transaction in memory and write neither file nor row.
Imports EposDatabase.cMediaRec
Imports System.Net.Mail
Imports EposDatabase
Imports EposDatabase.cTransaction
Imports EposDatabase.cLog
Imports EposDatabase.cTransItem
Imports EposDatabase.cMediaSubCat
Imports EposDatabase.cMenu
Imports EposDatabase.cMenu.cItem
Imports PosLink.EngineEnums
Imports System.IO
Imports EposDatabase.cCussCaller
Imports CommsThreading

Partial Public Class cEposEngine
	Inherits cEngineBase

#Region "KIOSK ORDER ENTRY"
	''' <summary>
	''' Handles one kiosk order job and always ends by writing e.ResponseJson, including on error.
	''' Cancellation is its own branch. Any other job checks or allocates the table or tab, gets an
	''' order ref, creates or reopens the row and its track file, adds items, and optionally settles
	''' payment. The returned result carries the error state, the order JSON and the track type and
	''' offset.
	''' </summary>
	Private Function ProcessKioskOrderProc(ByRef e As cGenericKiosk.KioskEventArgs, _
											ByVal objPosLinkOrder As cPepperRequests.cPosLinkOrder, _
											ByVal bFromAPI As Boolean, _
										   ByVal objEcr As cECRRec, _
										   ByVal objKioskClerk As cClerkRec, _
										   ByVal eLogID As cLog.eLogType, _
										   ByVal szAppPath As String, _
										   ByVal eStockNetJobCode As cStockNetConnection.eJobCode, _
										   ByVal bCalcOnly As Boolean, _
										   ByVal eVersionNo As cStockNetConnection.eVersion) As ProcessKioskOrderProcResult


		' Error text set anywhere below is enough: m_bError is forced True from m_szError near the
		' end of the function.
		Dim objResult As ProcessKioskOrderProcResult = New ProcessKioskOrderProcResult()

		Dim cIfaceDevice As New cInterfaces()
		' The kiosk interface settings are read later only for OrderSequence, which decides how a
		' bill number is allocated.
		Dim objKioskOrderInterface As cInterfaces.cGenericKioskInterface = _
			cIfaceDevice.GetInterFace(cInterfaces.eInterfaceType.GenericKioskInterface)
		Dim objKioskOrders As cKioskOrders = New cKioskOrders()
		Dim szKioskOrderReceiptText As String = String.Empty
		Dim bPaid As Boolean = False
		Dim dTotalTakings As Double = 0.0
		Dim dRemainingBalance As Double = 0.0
		' Stays at the enum's zero value unless it is read from an existing row, set to Complete
		' after payment, or left as it is on cancel.
		Dim eStatus As cKioskOrders.cKioskOrdersRec.eStatusCode = Nothing

		Dim objKeyEventargs As New PosLinkKeyEventArgs()


		Dim objIFace2 As cInterfaces.cTabPaymentsInterface

		' The tab payments interface supplies the tab allocation range and the
		' AutoCloseOnTabComplete flag. V2 uses its own interface type, and any other version falls
		' back to the V1 interface.
		Select Case eVersionNo
			Case cStockNetConnection.eVersion.eV1
				objIFace2 = CType(cIfaceDevice.GetInterFace(cInterfaces.eInterfaceType.TabPaymentsInterface), cInterfaces.cTabPaymentsInterface)
			Case cStockNetConnection.eVersion.eV2
				objIFace2 = CType(cIfaceDevice.GetInterFace(cInterfaces.eInterfaceType.TabPaymentsInterfaceV2), cInterfaces.cTabPaymentsInterface)
			Case Else
				objIFace2 = CType(cIfaceDevice.GetInterFace(cInterfaces.eInterfaceType.TabPaymentsInterface), cInterfaces.cTabPaymentsInterface)
		End Select


		Log(szAppPath, eLogID, "In ProcessKioskOrderProc CalcOnly: " & bCalcOnly)

		' An order with no web order type counts as a kiosk order, so the row's OrderType and the
		' transaction carry a set value.
		If objPosLinkOrder.WebOrderType = eNumWebOrderType.not_set Then
			objPosLinkOrder.WebOrderType = eNumWebOrderType.kiosk
		End If

		Dim lKioskOrdersRef As Long = 0

		' A cancel request skips all table, tab and item handling. CancelOrder finds the order by
		' id and device and returns its transaction and resulting status.
		If objPosLinkOrder.OrderStatus = cKioskOrders.cKioskOrdersRec.eStatusCode.Cancelled Then

			If objPosLinkOrder.OrderID.Length > 0 Then

				Dim objCancelOrderResult As cKioskOrders.cSetOrderStatusResult = objKioskOrders.CancelOrder(szAppPath, objPosLinkOrder.OrderID, objPosLinkOrder.DeviceID)
				objResult.m_bError = objCancelOrderResult.m_bError
				objResult.m_szError = objCancelOrderResult.m_szError

				' The void runs only when CancelOrder succeeded and returned a transaction.
				' VOIDTransaction returns the items it removed.
				If objCancelOrderResult.m_objTransaction IsNot Nothing AndAlso objCancelOrderResult.m_bError = False Then

					Dim objItemsRemoved As ArrayList = objCancelOrderResult.m_objTransaction.VOIDTransaction(szAppPath, eLogID, Nothing, String.Empty, objKioskClerk, objEcr, Nothing, Nothing, Nothing, Nothing, 0, 0)

					If objItemsRemoved IsNot Nothing Then
						' Each removed item goes through the same before and after error-correct
						' hooks as a FullCorrect correction, under the kiosk clerk and the copied
						' terminal.
						For Each objItem As cTransItem In objItemsRemoved
							If objItem IsNot Nothing Then ' VOID TRANSACTION REMOVES ALL UNCORRECTED ITEMS AND TABLE MANAGED ITEMS
								OnBeforeErrorCorrectItem(objEcr, Nothing, objItem, cTransItem.eCorrectionType.FullCorrect, objKioskClerk, objKeyEventargs, objCancelOrderResult.m_objTransaction, Nothing, True, Nothing, Nothing, Nothing, True)

								OnAfterErrorCorrectItem(Nothing, _
													   objItem, _
													   cTransItem.eCorrectionType.FullCorrect, _
													   True, _
													   False, _
													   False, _
													   objCancelOrderResult.m_objTransaction, _
													   False, _
													   objKioskClerk, _
													   objKeyEventargs, _
													   Nothing, _
													   True, _
													   False, _
													   False, _
													   Nothing, _
													   objEcr, _
													   Nothing, _
													   Nothing, _
													   Nothing, _
													   Nothing, _
													   True, _
													   0, _
													   False, _
													   False)

							End If
						Next
					End If
				End If

				' Order JSON is still built when CancelOrder reported an error, as long as a
				' transaction came back. bPaid is False here, so the unpaid flag passed is True,
				' and the status is the one CancelOrder returned.
				If objCancelOrderResult.m_objTransaction IsNot Nothing Then

					Dim szBillCode As String = DoPrintBillCode(objPosLinkOrder, objCancelOrderResult.m_objTransaction, objKioskClerk, objEcr)

					objResult.m_szJSON = objCancelOrderResult.m_objTransaction.CreateOrderJSON(objPosLinkOrder.OrderID, _
																									  objPosLinkOrder.UserID, _
																									  objCancelOrderResult.m_objTransaction.TransactionPos, _
																									  objCancelOrderResult.m_objTransaction.TransactionGUID, _
																									  objPosLinkOrder.LocationID, _
																									  String.Empty, _
																									  Nothing, _
																									  Not bPaid, _
																									  False, _
																									  Nothing, _
																									  objPosLinkOrder.OrderType, _
																									  objCancelOrderResult.m_objTransaction.TrackType, _
																									  objCancelOrderResult.m_objTransaction.Offset, _
																									  objPosLinkOrder.DeviceID, _
																									  objCancelOrderResult.m_eStatus, _
																									  gblOptions.szVersionString, _
																									  szBillCode, _
																									  Nothing) ' Can be overwritten later
				End If

			Else
				' A cancel cannot proceed without an order id.
				objResult.m_bError = True
				objResult.m_szError = "No Order ID"
			End If
		Else

			' Only Table and Tab orders need a positive TrackOffset before going on. Other track
			' types pass straight through.
			Select Case objPosLinkOrder.TrackType

				Case eTrackType.Table

					' Only a new order (AddOrder job) with no table yet tries the delivery
					' location. Only a ValueDeliveryTable mapping with a positive offset fills the
					' table. For example, a mapping with offset 12 makes TrackOffset 12. Any other
					' mapping leaves the offset below 1, which then fails the check below.
					If objPosLinkOrder.TrackOffset < 1 AndAlso eStockNetJobCode = cStockNetConnection.eJobCode.eAddOrder Then
						If objPosLinkOrder.DeliveryLocation.Length > 0 Then
							Dim objMapping As cDeliveryLocationMappings.cDeliveryLocationMappingsRec = New cDeliveryLocationMappings().FindCacheFromCode(objPosLinkOrder.DeliveryLocation)
							If objMapping IsNot Nothing Then
								If objMapping.MappingType = cDeliveryLocationMappings.cDeliveryLocationMappingsRec.eMappingType.ValueDeliveryTable Then
									If objMapping.MappingOffset > 0 Then
										objPosLinkOrder.TrackOffset = objMapping.MappingOffset
									End If
								End If
							Else
								' A delivery location code with no cached mapping stops the order.
								objResult.m_bError = True
								objResult.m_szError = "Delivery Location Not Found"
							End If
						End If
					End If

					' Runs after any mapping, so a table given by the caller and one filled from
					' the mapping are checked the same way.
					If objResult.m_bError = False Then

						If objPosLinkOrder.TrackOffset < 1 Then
							objResult.m_bError = True
							objResult.m_szError = "Table Offset Not Specified"
						End If
					End If

				Case eTrackType.Tab

					' Tab numbers are allocated only for a new order with no tab, and only when
					' the interface sets a positive AllocateTabStart.
					If objPosLinkOrder.TrackOffset < 1 AndAlso eStockNetJobCode = cStockNetConnection.eJobCode.eAddOrder AndAlso objIFace2.AllocateTabStart > 0 Then

						Dim objKiosk As New cKioskOrders()

						' NextNo over the TrackOffset column of Tab rows gives the candidate tab.
						' A result below 1 fails the order.
						Dim lTabNo As Long = objKiosk.NextNo("TrackOffset", "TrackType=" & CStr(CInt(eTrackType.Tab)))
						If lTabNo > 0 Then

							' A candidate below the range is lifted to its start: with start 100,
							' a candidate of 5 becomes 100.
							If lTabNo < objIFace2.AllocateTabStart Then
								lTabNo = objIFace2.AllocateTabStart
							End If

							' A candidate past a set range end triggers a search for the lowest
							' free tab. For example, with range 100–110, candidate 111 and open
							' tabs {100, 101, 103}, the search gives 102.
							If objIFace2.AllocateTabEnd > 0 AndAlso lTabNo > objIFace2.AllocateTabEnd Then
								lTabNo = 0
								Dim lFreeTabNo As Long = 0

								' When the end is not above the start, no search runs and lTabNo
								' stays 0. The "Tab Offset Not Specified" check below then rejects
								' the order.
								If objIFace2.AllocateTabEnd > objIFace2.AllocateTabStart Then

									' Holds the offsets of Tab rows whose status is neither
									' Cancelled nor Closed. Both keys and lookups are Long values,
									' so the ContainsKey test in the loop matches.
									Dim hOpenTabsSet As New Hashtable()

									If objKiosk.Open("Select * From " & objKiosk.TableName & " Where TrackType=" & CStr(CInt(eTrackType.Tab)), False) Then
										Do While objKiosk.EOF = False

											If objKiosk.IntValue("StatusCode") <> cKioskOrders.cKioskOrdersRec.eStatusCode.Cancelled AndAlso _
												objKiosk.IntValue("StatusCode") <> cKioskOrders.cKioskOrdersRec.eStatusCode.Closed Then
												' A tab shared by several open rows is added once,
												' because Hashtable.Add throws on a key that is
												' already present.
												If hOpenTabsSet.ContainsKey(objKiosk.LongValue("TrackOffset")) = False Then
													hOpenTabsSet.Add(objKiosk.LongValue("TrackOffset"), objKiosk.LongValue("TrackOffset"))
												End If
											End If

											objKiosk.MoveNext()

										Loop
									End If
									' Runs whether or not Open succeeded. When it failed, the set
									' stays empty and the first tab in the range is taken.
									objKiosk.Close()

									' The scan runs upward from the start, so the lowest free tab
									' wins.
									For lTab As Long = objIFace2.AllocateTabStart To objIFace2.AllocateTabEnd
										If hOpenTabsSet.ContainsKey(lTab) = False Then
											lFreeTabNo = lTab
											Exit For
										End If
									Next

									If lFreeTabNo > 0 Then
										lTabNo = lFreeTabNo
									Else
										' Every tab in the range is held by an open order.
										objResult.m_bError = True
										objResult.m_szError = "Ran Out Of Free Tabs To Allocate"
									End If
								End If
							End If

							' Assigned even when lTabNo is 0 after a failed search. The error
							' already set stops the order.
							objPosLinkOrder.TrackOffset = lTabNo
						Else
							objResult.m_bError = True
							objResult.m_szError = "Failed to get next tab no"
						End If
					End If

					' Also checks a tab number the caller set and any tab left unallocated when
					' allocation did not run.
					If objResult.m_bError = False Then ' Found Tab No Pre Set

						If objPosLinkOrder.TrackOffset < 1 Then
							objResult.m_bError = True
							objResult.m_szError = "Tab Offset Not Specified"
						End If
					End If
			End Select

			If objResult.m_bError = False Then

				' An order id of "0" is treated as no id, so a new ref is allocated for it.
				If objPosLinkOrder.OrderID = "0" Then objPosLinkOrder.OrderID = ""

				' A ref is allocated only when a device id is present. Up to 20 KioskOrdersRef
				' numbers are tried, and the first one with no row for this device is used. If
				' every try collides or returns 0, OrderID stays empty and the order fails with
				' "No Order ID".
				If objPosLinkOrder.OrderID.Length = 0 AndAlso objPosLinkOrder.DeviceID.Length > 0 Then
					For lCount As Integer = 1 To 20

						Dim objControl As cControl = New cControl()

						Dim lNo As Long = objControl.NextNumber(cControl.ControlTypes.KioskOrdersRef)
						' The control record is closed right after each number is taken, before
						' the kiosk table is queried.
						objControl.Close()

						If lNo > 0 Then
							' Single quotes in the device id are doubled to fit inside the SQL
							' string literal.
							If objKioskOrders.Open("Select * From " & objKioskOrders.TableName & " Where KioskOrderRef='" & CStr(lNo) & "' AND KioskID='" & Replace(objPosLinkOrder.DeviceID, "'", "''") & "'", False) = True Then
								If objKioskOrders.EOF = True Then
									objPosLinkOrder.OrderID = CStr(lNo)
									' Remembered so the bill number can reuse the same ref when
									' the interface is not set to the BillNo sequence.
									lKioskOrdersRef = lNo
								End If
							End If
							objKioskOrders.Close()
						End If

						If objPosLinkOrder.OrderID.Length > 0 Then Exit For
					Next
				End If

				If objPosLinkOrder.OrderID.Length > 0 Then

					' The row for this ref and device decides the path: EOF means a new order, and
					' a found row means the order is being added to.
					If objKioskOrders.Open("Select * From " & objKioskOrders.TableName & " Where KioskOrderRef='" & Replace(objPosLinkOrder.OrderID, "'", "''") & "' AND KioskID='" & Replace(objPosLinkOrder.DeviceID, "'", "''") & "'", False) = True Then

						' CREATE & STORE TRANSACTION HERE
						Dim objTrans As cTransaction = Nothing
						Dim szTrackPath As String = szAppPath & "KioskOrders"
						Dim szTrackFileName As String = String.Empty
						Dim dtOrderDateTime As DateTime = DateTime.Now()
						' Business date is the terminal's date part only. A collection time is
						' taken as set when its year is above 1900, and then its day becomes the
						' business date instead.
						Dim dtBusinessDate As DateTime = cUtilities.MakeDate(objEcr.BusinessDate.Day, objEcr.BusinessDate.Month, objEcr.BusinessDate.Year)

						If objPosLinkOrder.WebOrderCollectionTimeFrom.Year > 1900 Then
							dtBusinessDate = cUtilities.MakeDate(objPosLinkOrder.WebOrderCollectionTimeFrom.Day, objPosLinkOrder.WebOrderCollectionTimeFrom.Month, objPosLinkOrder.WebOrderCollectionTimeFrom.Year)
						End If

						Dim bIsNew As Boolean = objKioskOrders.EOF

						' A calc-only run always builds a new in-memory order, so an existing row
						' is never opened for edit and its file is never read.
						If bCalcOnly = True Then
							bIsNew = True
						End If

						If bIsNew = True Then

							' A new row starts as Placed with no kitchen-print setup; the status
							' and KPStatus are rewritten further down.
							objKioskOrders.AddNew()
							objKioskOrders.SetFields("KioskOrderRef", objPosLinkOrder.OrderID)
							objKioskOrders.SetFields("KioskID", objPosLinkOrder.DeviceID)
							objKioskOrders.SetFields("BusinessDate", dtBusinessDate)
							objKioskOrders.SetFields("StatusCode", cKioskOrders.cKioskOrdersRec.eStatusCode.Placed)
							objKioskOrders.SetFields("OrderTime", dtOrderDateTime)
							objKioskOrders.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.NotSetUp)
							objKioskOrders.SetFields("IntegratorId", objPosLinkOrder.IntegratorId)

							' An order with no track type becomes a clerk-tracked order on the
							' kiosk clerk.
							If objPosLinkOrder.TrackType = eTrackType.not_set Then ' Weird Some Are Arriving Without A Track Type
								objPosLinkOrder.TrackType = eTrackType.Clerk
								objPosLinkOrder.TrackOffset = objKioskClerk.ClerkID
							End If

							Dim lTrackOffset As Long = objPosLinkOrder.TrackOffset
							Dim lTransClerk As Long = objKioskClerk.ClerkID

							' On a clerk track, a missing offset falls back to the kiosk clerk. A
							' known clerk id replaces objKioskClerk with a clone of that clerk for
							' the rest of this call and makes them the transaction clerk. An
							' unknown id keeps the offset but leaves the kiosk clerk on the
							' transaction.
							If objPosLinkOrder.TrackType = eTrackType.Clerk Then
								If lTrackOffset < 1 Then
									lTrackOffset = objKioskClerk.ClerkID
								Else
									Dim objClerk As cClerkRec = New cClerk().FindCache(lTrackOffset)
									If objClerk IsNot Nothing Then
										objKioskClerk = objClerk.Clone()
										lTransClerk = lTrackOffset
									End If
								End If
								' When the order names no clerk, its ClerkId follows the track
								' offset.
								If objPosLinkOrder.ClerkId < 1 Then
									objPosLinkOrder.ClerkId = lTrackOffset
								End If
							End If

							' CREATE NEW TRANSACTION OBJECT
							objTrans = New cTransaction(objPosLinkOrder.TrackType, lTrackOffset, lTransClerk, objEcr.EcrNo, False, objEcr.EcrLocation, False, objPosLinkOrder.SeatingArea)

							' A new transaction is set up as a Delivery order with its price level
							' and, if it has none, the terminal's default seating area. It is then
							' written to its GUID file at once, except in calc-only runs, so the
							' shared load step below finds it.
							If objTrans IsNot Nothing Then

								objTrans.OrderType = cTransaction.eNumOrderType.Delivery

								cTracking.InitPriceLevel(Nothing, Nothing, objTrans, Nothing, objKioskClerk, objEcr, Nothing, Nothing, Nothing)

								If objTrans.SeatingArea < 1 AndAlso objEcr.DefaultSeatArea > 0 Then
									ChangeSeatingArea(Nothing, _
														objEcr.DefaultSeatArea, _
														objTrans, _
														objKioskClerk, _
														objEcr)
								End If

								szTrackFileName = szTrackPath & "\" & objTrans.TransactionGUID & ".bin"

								If bCalcOnly = False Then
									objTrans.Serialize(szTrackFileName, objResult.m_szError)
								End If
							End If

							' TrackGUID is stored only when serialization reported no error, since
							' the row must point at a file that exists.
							If objResult.m_szError.Length = 0 Then
								objKioskOrders.SetFields("TrackGUID", objTrans.TransactionGUID)
							End If
						Else
							' For an existing row, the stored status and GUID file are used. Only
							' a Placed order is reopened for edit; any other status rejects the
							' request with the status text.
							eStatus = CType(objKioskOrders.IntValue("StatusCode"), cKioskOrders.cKioskOrdersRec.eStatusCode)
							szTrackFileName = szTrackPath & "\" & objKioskOrders.StringValue("TrackGUID") & ".bin"
							If objKioskOrders.IntValue("StatusCode") = cKioskOrders.cKioskOrdersRec.eStatusCode.Placed Then
								objKioskOrders.Edit()
							Else
								objResult.m_szError = "Order Status " & cKioskOrders.cKioskOrdersRec.GetStatusString(CType(objKioskOrders.IntValue("StatusCode"), cKioskOrders.cKioskOrdersRec.eStatusCode))
							End If
						End If

						' From here, new and existing orders follow the same path.
						If objResult.m_szError.Length = 0 Then

							' TableNo holds the offset for Table and Tab orders, and 0 for any
							' other track type.
							Select Case objPosLinkOrder.TrackType
								Case eTrackType.Table
									objKioskOrders.SetFields("TableNo", objPosLinkOrder.TrackOffset)
								Case eTrackType.Tab
									objKioskOrders.SetFields("TableNo", objPosLinkOrder.TrackOffset)
								Case Else
									objKioskOrders.SetFields("TableNo", 0)
							End Select

							If szTrackFileName.Length > 0 Then

								' A calc-only run wrote no file, so the check is bypassed and the
								' in-memory transaction is used. Otherwise the transaction is
								' always reloaded from disk, including one just written for a new
								' order.
								Dim bFound As Boolean = cUtilities.FileExists(szTrackFileName)

								If bCalcOnly Then
									bFound = True
								End If

								If bFound Then

									If bCalcOnly = False Then
										objTrans = cTransaction.Deserialize(szTrackFileName, False, objResult.m_szError)
									End If

									If objTrans IsNot Nothing Then

										objResult.m_eTrackType = objTrans.TrackType
										objResult.m_lTrackOffset = objTrans.Offset

										' A bill number is allocated once. The row's BillNo is
										' kept on later edits, and calc-only runs never take one.
										Dim lBillNo As Long = objKioskOrders.LongValue("BillNo")

										If bCalcOnly = False AndAlso lBillNo < 1 Then

											Dim objTrack As New cTracking

											' The BillNo sequence draws from the global bill
											' counter capped by MaxBillNo. Any other setting
											' reuses the kiosk ref allocated above, so bill and
											' order numbers match, and otherwise takes the next
											' KioskOrdersRef number.
											Select Case objKioskOrderInterface.OrderSequence
												Case cInterfaces.cGenericKioskInterface.eOrderSequence.Sequence_BillNo
													lBillNo = objTrack.NextNumber(cControl.ControlTypes.BillNo, _
																				  cGlobalOptions.GetOption.MaxBillNo, _
																				  objKioskClerk, _
																				  objEcr, True, _
																				  gblOptions.szAppPath)
												Case Else
													If lKioskOrdersRef > 0 Then
														lBillNo = lKioskOrdersRef
													Else
														lBillNo = objTrack.NextNumber(cControl.ControlTypes.KioskOrdersRef, _
													 objKioskClerk, objEcr, True, _
													 gblOptions.szAppPath)
													End If

											End Select

											objTrack.Disconnect()

											' A failed allocation (0) is not written to the row,
											' though the transaction still gets it below.
											If lBillNo > 0 Then
												objKioskOrders.SetFields("BillNo", lBillNo)
											End If
										End If

										objTrans.BillNo = lBillNo

										' A positive POS location from the order overrides the
										' transaction's location.
										If objPosLinkOrder.PosLocation > 0 Then
											objTrans.Location = objPosLinkOrder.PosLocation
										End If

										' ADD WEB ORDER INFO TO TRANSACTION HERE
										objTrans.WebOrderDisplayNo = objPosLinkOrder.WebOrderDisplayNo
										objTrans.WebOrderName = objPosLinkOrder.WebOrderName
										objTrans.WebOrderPhone = objPosLinkOrder.WebOrderPhone
										objTrans.WebOrderType = objPosLinkOrder.WebOrderType
										objTrans.WebOrderCollectionTimeFrom = objPosLinkOrder.WebOrderCollectionTimeFrom
										objTrans.WebOrderCollectionTimeTo = objPosLinkOrder.WebOrderCollectionTimeTo
										objTrans.IntegratorId = objPosLinkOrder.IntegratorId

										' Cooking time has a floor. For example, a transaction at
										' 5 minutes with a minimum of 10 is stored as 10.
										Dim dCookingTimeMins As Double = objTrans.CookingTimeMins

										If dCookingTimeMins < cGlobalOptions.GetOption.MinCookingTimeMins Then
											dCookingTimeMins = cGlobalOptions.GetOption.MinCookingTimeMins
										End If

										objKioskOrders.SetFields("CookingTimeMins", dCookingTimeMins)
										objKioskOrders.SetFields("OrderType", objPosLinkOrder.WebOrderType)

										objKioskOrders.SetFields("TrackType", objTrans.TrackType)
										objKioskOrders.SetFields("TrackOffset", objTrans.Offset)
										objKioskOrders.SetFields("IntegratorId", objTrans.IntegratorId)
										objKioskOrders.SetFields("TerminalNo", objEcr.EcrNo)

										' Collection time is the requested time when one is set.
										' Otherwise it is the row's OrderTime, which for an
										' existing order is when it was first placed.
										If objPosLinkOrder.WebOrderCollectionTimeFrom.Year > 1900 Then
											objKioskOrders.SetFields("CollectionTime", objPosLinkOrder.WebOrderCollectionTimeFrom)
										Else
											objKioskOrders.SetFields("CollectionTime", objKioskOrders.DateValue("OrderTime"))
										End If

										Dim dtCollectionDate As DateTime = objKioskOrders.DateValue("CollectionTime")

										' The kitchen print time is the collection time minus the
										' cooking minutes. For example, collection 18:30 with 20
										' cooking minutes prints at 18:10.
										Dim dMinutesAdjustment As Double = objKioskOrders.DoubleValue("CookingTimeMins") * -1
										Dim dtPrintDateTime As DateTime = dtCollectionDate.AddMinutes(dMinutesAdjustment)
										objKioskOrders.SetFields("KPPrintTime", dtPrintDateTime)

										' A seating area in the order replaces the transaction's
										' own when the two differ.
										If objPosLinkOrder.SeatingArea > 0 AndAlso _
											objPosLinkOrder.SeatingArea <> objTrans.SeatingArea Then
											ChangeSeatingArea(Nothing, _
												objPosLinkOrder.SeatingArea, _
												objTrans, _
												objKioskClerk, _
												objEcr)
										End If

										objTrans.TrainingTrack = objPosLinkOrder.IsTraining

										If objPosLinkOrder.IsRefund = True Then
											objTrans.RefundFlags.SetRefundType(cTransItem.eRefundType.IsRefund)
										Else
											objTrans.RefundFlags.SetRefundType(cTransItem.eRefundType.NotSet)
										End If

										' Subtotal adjustments are calculated unless the order
										' explicitly says otherwise.
										If objPosLinkOrder.CalcSubTotalAdjustmentsFieldSpecified = False Then
											objPosLinkOrder.CalcSubTotalAdjustments = True
										End If

										Dim objAddJSonResult As cAddJSONItemsToTransactionResult = Nothing

										' Any exception while adding items becomes an error
										' result, so the kiosk still gets order JSON carrying the
										' error list.
										Try

											objAddJSonResult = AddJSONItemsToTransaction(objPosLinkOrder, _
																						szAppPath, _
																						objTrans, _
																						objKioskClerk, _
																						objEcr, _
																						objKeyEventargs, _
																						Nothing, _
																						Nothing, _
																						Nothing, _
																						Nothing, _
																						Nothing, eLogID, False, False, True)
										Catch ex As Exception
											cUtilities.DoAssert(ex, eLogID, szAppPath, "Crash In AddJSONItemsToTransaction")

											objAddJSonResult = New cAddJSONItemsToTransactionResult()
											objAddJSonResult.AddError(szAppPath, eLogID, "", "Exception", "AddJSONItemsToTransaction Ex: " & ex.Message)

										End Try

										If objAddJSonResult.HasError = False Then

											' The root items are captured after the items are
											' added and before payment; they are passed to
											' OnCompleteOrderProc when the order completes.
											Dim arrLineItems As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.RootItem)

											Log(szAppPath, eLogID, "JSON Items Added")

											' A closed order is committed with subtotal and
											' payment. An open order only reports its totals.
											If objPosLinkOrder.IsOpen = False Then

												Log(szAppPath, eLogID, "Processing Commit")

												' When no uncorrected tax lines exist and the
												' subtotal is not done, PrepareSubTotal runs before
												' payment.
												Dim bAdd As Boolean = True
												Dim objList As ArrayList = objTrans.GetLineItemsNotCorrected(eLineTypes.Tax)
												If objList IsNot Nothing Then
													If objList.Count = 0 Then
														bAdd = False
													End If
												Else
													bAdd = False
												End If
												If bAdd = False Then
													Log(szAppPath, eLogID, "No Tax Sub Lines Found")
													If objTrans.DoneSubTotal = False Then
														Log(szAppPath, eLogID, "PrepareSubTotal In FinalStockNetConnectionProc")
														PrepareSubTotal(Nothing, _
																		  szAppPath, _
																		  False, _
																		  objTrans, _
																		  objKioskClerk, _
																		  Nothing, _
																		  Nothing, _
																		  Nothing, _
																		  Nothing, _
																		  objEcr, objKeyEventargs, _
																		  True, _
																		   False, _
																		   False, _
																		   False)

													End If
												End If

												' True only when the kitchen print time is still in
												' the future. For example, collection 19:00 with 15
												' cooking minutes at 18:00 gives print 18:45, which
												' is later than now, so the row is marked
												' WaitToSend.
												Dim bSendToKPNow As Boolean = False

												If dtCollectionDate.Year > 1900 Then
													If dtPrintDateTime > DateTime.Now() Then
														bSendToKPNow = True
													End If
												Else
													bSendToKPNow = False
												End If

												If bCalcOnly = False Then

													Log(szAppPath, eLogID, "ProcessMediaFinal Start DontSendToKPNow: " & bSendToKPNow)

													' Takes payment with the media record and payment
													' item found while adding the JSON items. It passes
													' the deferred-print flag and marks the source as
													' the web server and the order type as kiosk.
													Dim objProcessMediaFinalResult As cProcessMediaFinalResult = _
														ProcessMediaFinal(objEcr, szAppPath, Nothing, objTrans, _
																						 objAddJSonResult.m_objMediaRec, _
																						 False, _
																						 -1, _
																						 objAddJSonResult.m_objPaymentItem, True, _
																						 objKioskClerk, 0, 0, Nothing, False, False, _
																						 objKeyEventargs, Nothing, True, True, Nothing, _
																						 objPosLinkOrder.PosLocation, _
																						 cTransItem.eAddSource.FromWebServer, Nothing, Nothing, Nothing, False, bSendToKPNow, False, m_objTabNotifications, True, _
																						 cStockNetConnection.enumOrderType.eKiosk, , objPosLinkOrder.PrintOption)

													bPaid = objProcessMediaFinalResult.m_bComplete

													If bPaid = True Then

														Log(szAppPath, eLogID, "ProcessMediaFinal End Complete")

														' Only a paid order updates KPStatus. A deferred
														' print waits; otherwise it is Sent when something
														' was sent or no kitchen result came back, and
														' NoneRequired when nothing was sent.
														If bSendToKPNow = True Then
															objKioskOrders.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.WaitToSend)
														ElseIf objProcessMediaFinalResult.m_objKPResult IsNot Nothing Then
															If objProcessMediaFinalResult.m_objKPResult.AnyThingSent = True Then
																objKioskOrders.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.Sent)
															Else
																objKioskOrders.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.NoneRequired)
															End If
														Else
															objKioskOrders.SetFields("KPStatus", cKioskOrders.cKioskOrdersRec.eKPSendStatus.Sent)
														End If
													Else
														Log(szAppPath, eLogID, "ProcessMediaFinal End Not Complete")
													End If

													objKioskOrders.SetFields("BusinessDate", dtBusinessDate)

													' Error text from ProcessMediaFinal stops both the
													' file write and the row update at the end.
													If objProcessMediaFinalResult.m_iRetCode = eNumRetCode.ResultError Then
														objResult.m_szError = objProcessMediaFinalResult.m_szText
													Else

														szKioskOrderReceiptText = objProcessMediaFinalResult.m_szReceiptText

														If objProcessMediaFinalResult.m_bComplete = True Then
															Log(szAppPath, eLogID, "Order Complete")
														Else
															Log(szAppPath, eLogID, "Order Not Yet Complete")
														End If

													End If

													' Totals use the rounded figures. For example, sale
													' 12.50 and paid 10.00 leave 2.50 remaining.
													dTotalTakings = objProcessMediaFinalResult.m_dRoundedPayTotal
													dRemainingBalance = objProcessMediaFinalResult.m_dRoundedSaleTotal - objProcessMediaFinalResult.m_dRoundedPayTotal

													' A paid order becomes Complete, and the completion
													' step runs with the interface's auto-close flag for
													' this terminal.
													If bPaid = True Then
														eStatus = cKioskOrders.cKioskOrdersRec.eStatusCode.Complete
														OnCompleteOrderProc(objIFace2.Flag1(cInterfaces.cTabPaymentsInterface.eNumFlags.AutoCloseOnTabComplete), arrLineItems, objTrans, "ProcessKioskOrderProc", gblOptions.cThisECR, "Kiosk")
													End If

												Else

													' A calc-only run takes no payment and reports the
													' transaction's own totals.
													Dim objGetTotalsResult As cGetTotalsResult = objTrans.GetTotals(False)
													dTotalTakings = objGetTotalsResult.m_dTotalTakings
													dRemainingBalance = objGetTotalsResult.m_dSaleTotal - dTotalTakings

												End If

											ElseIf objTrans IsNot Nothing Then

												Dim objGetTotalsResult As cGetTotalsResult = objTrans.GetTotals(False)
												dTotalTakings = objGetTotalsResult.m_dTotalTakings
												dRemainingBalance = objGetTotalsResult.m_dSaleTotal - dTotalTakings
											End If

											Log(szAppPath, eLogID, "Setting Status")

											If objTrans IsNot Nothing Then

												Log(szAppPath, eLogID, "CreateOrderJSON Start")

												' A None print option sends no receipt text.
												' Otherwise the payment's receipt text is used, and
												' when that is empty, the bill code print output is
												' used instead.
												If objPosLinkOrder.PrintOption <> cPepperRequests.ePrintOption.eNone Then

													If szKioskOrderReceiptText.Length = 0 Then
														szKioskOrderReceiptText = DoPrintBillCode(objPosLinkOrder, objTrans, objKioskClerk, objEcr)
													End If
												Else
													szKioskOrderReceiptText = ""
												End If

												objResult.m_szJSON = objTrans.CreateOrderJSON(objPosLinkOrder.OrderID, _
																									objPosLinkOrder.UserID, _
																									objTrans.TransactionPos, _
																									objTrans.TransactionGUID, _
																									objPosLinkOrder.LocationID, _
																									String.Empty, _
																										Nothing, _
																										Not bPaid, _
																										False, _
																										Nothing, _
																										objPosLinkOrder.OrderType, _
																										objTrans.TrackType, _
																										objTrans.Offset, _
																										objPosLinkOrder.DeviceID, _
																										eStatus, _
																										gblOptions.szVersionString, _
																										szKioskOrderReceiptText, _
																										Nothing) ' Can be overwritten later
											End If

											' eStatus holds Complete after payment, the stored
											' status for an existing row, and otherwise its
											' initial value. It replaces the Placed status set
											' when the row was created.
											objKioskOrders.SetFields("StatusCode", eStatus)
										Else
											objResult.m_bError = True
											objResult.m_szError = objAddJSonResult.m_szError
											' On an item error, the order JSON also carries the
											' add result's error list.
											objResult.m_szJSON = objTrans.CreateOrderJSON(objPosLinkOrder.OrderID, _
																									objPosLinkOrder.UserID, _
																									objTrans.TransactionPos, _
																									objTrans.TransactionGUID, _
																									objPosLinkOrder.LocationID, _
																									String.Empty, _
																										Nothing, _
																										Not bPaid, _
																										False, _
																										Nothing, _
																										objPosLinkOrder.OrderType, _
																										objTrans.TrackType, _
																										objTrans.Offset, _
																										objPosLinkOrder.DeviceID, _
																										eStatus, _
																										gblOptions.szVersionString, _
																										szKioskOrderReceiptText, _
																										objAddJSonResult.m_arrErrors) ' Can be overwritten later
										End If
									Else
										objResult.m_bError = True
										objResult.m_szError = "Failed To Get Transaction"
									End If
								Else
									objResult.m_bError = True
									objResult.m_szError = "Track File Not Found"
								End If
							Else
								objResult.m_bError = True
								objResult.m_szError = "No Track File"
							End If
						End If

						' Without error text, the transaction file is written first and the row is
						' committed after it. A calc-only run does neither.
						If objResult.m_szError.Length = 0 Then

							Log(szAppPath, eLogID, "At End No Error")

							If objTrans IsNot Nothing Then
								If bCalcOnly = False Then
									objTrans.Serialize(szTrackFileName, objResult.m_szError)
								End If
							End If

							If objResult.m_szError.Length = 0 AndAlso bCalcOnly = False Then
								' Update commits whichever of AddNew or Edit was started above.
								If objKioskOrders.Update() = False Then
									objResult.m_bError = True
									objResult.m_szError = "Failed To Update Kiosk Order Table: " & objKioskOrders.GetLastError().Description
								End If
							End If
						Else
							Log(szAppPath, eLogID, "At End Error")
						End If
					Else
						objResult.m_bError = True
						objResult.m_szError = "Failed To Open Kiosk Order Table: " & objKioskOrders.GetLastError().Description
					End If

					' The table is closed on every path after a successful or failed Open.
					objKioskOrders.Close()
				Else
					objResult.m_bError = True
					objResult.m_szError = "No Order ID"
				End If
			End If
		End If

		If objResult.m_szError.Length > 0 Then
			objResult.m_bError = True
		End If

		Log(szAppPath, eLogID, "At End CreateResponseJSON Start")

		' The response is written on every path, with the error text, paid flag, receipt text and
		' totals gathered above.
		e.ResponseJson = cGenericKiosk.CreateResponseJSON(objResult.m_szJSON, objResult.m_szError, bPaid, szKioskOrderReceiptText, dTotalTakings, dRemainingBalance, eStatus)

		If objResult.m_bError = True Then
			Log(szAppPath, eLogID, "Out ProcessKioskOrderProc Error: " & objResult.m_szError)
		Else
			Log(szAppPath, eLogID, "Out ProcessKioskOrderProc No Error")
		End If

		' The kiosk orders screen is nudged only after a real, successful order. A failed cast to
		' frmKioskOrders is ignored, and any other failure is logged.
		If objResult.m_bError = False AndAlso bCalcOnly = False Then
			Try
				' REFRESH THE KIOSK DISPLAY
				If m_objCurrentSplitBill.m_eMode = eContainterForm.eShowKioskOrders AndAlso m_objCurrentSplitBillForm IsNot Nothing Then
					Try
						CType(m_objCurrentSplitBillForm, frmKioskOrders).BreakWait = True
					Catch ex As Exception

					End Try
				End If
			Catch ex As Exception
				cUtilities.DoAssert(ex, eLogID, szAppPath, "Ex ProcessOrdersProc SplitBillForm")
			End Try
		End If

		Return objResult

	End Function

#End Region


#Region "Generic Kiosk"

    ''' <summary>
    ''' An order sent by a self-service kiosk (POST /ORDER) is taken into the till.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnOrderSend(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnOrderSend
        GenericKioskOrder(e, Nothing, False)
    End Sub

    ''' <summary>
    ''' An order to be priced only (POST /ORDER/CALC): its totals come back and nothing is kept.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnOrderCalc(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnOrderCalc
        GenericKioskOrder(e, Nothing, True)
    End Sub

    ''' <summary>
    ''' A kiosk asks for an order it sent (GET /ORDER?orderid=..&amp;deviceid=..); the stored order
    ''' comes back with its totals.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnOrderGet(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnOrderGet
        GenericKioskStoredOrder(e, False)
    End Sub

    ''' <summary>
    ''' A kiosk cancels an order it sent (GET /CANCELORDER?orderid=..&amp;deviceid=..); its items
    ''' are voided.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnOrderCancel(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnOrderCancel
        ' The order comes from the query values. Setting Cancelled sends ProcessKioskOrderProc
        ' into its cancel branch.
        Dim objOrder As cPepperRequests.cPosLinkOrder = GenericKioskQueryOrder(e)
        objOrder.OrderStatus = cKioskOrders.cKioskOrdersRec.eStatusCode.Cancelled
        GenericKioskOrder(e, objOrder, False)
    End Sub

    ''' <summary>
    ''' Vouchers posted by a kiosk (POST /VOUCHERS) are applied to the order they name, and the
    ''' order comes back with the vouchers' result.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnAddVouchers(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnAddVouchers
        ' The vouchers answer replaces whatever ProcessKioskOrderProc wrote. When the order was
        ' not found, GenericKioskOrder returns before writing any response, so the error here is
        ' the only answer.
        GenericKioskOrder(e, Nothing, False, True)
        Dim szError As String = String.Empty
        If m_objLastKioskOrderResult IsNot Nothing Then szError = m_objLastKioskOrderResult.m_szError
        e.ResponseJson = cGenericKiosk.CreateVoucherResponseJSON(If(m_objLastKioskOrderResult Is Nothing, String.Empty, m_objLastKioskOrderResult.m_szJSON), szError)
    End Sub

    ''' <summary>
    ''' A kiosk asks for the vouchers of an order it sent (GET /VOUCHERS?orderid=..&amp;deviceid=..):
    ''' the stored order comes back in the vouchers' answer.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnGetVouchers(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnGetVouchers
        GenericKioskStoredOrder(e, True)
    End Sub

    ''' <summary>
    ''' A kiosk checks that the till is up (GET /STATUS): the business date and this terminal.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnStatus(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnStatus
        ' The status answer is built field by field: the terminal number, the business date as
        ' yyyy-MM-dd, and the running flag.
        Dim szJSON As String = "{"
        szJSON &= cUtilities.AddJSONField("Result", cGenericKiosk.FormatErrorResponse(False, String.Empty), False, True)
        szJSON &= cUtilities.AddJSONField("terminal", gblOptions.cThisECR.EcrNo, False, True)
        szJSON &= cUtilities.AddJSONField("businessdate", gblOptions.cThisECR.BusinessDate.ToString("yyyy-MM-dd"), True, True)
        szJSON &= cUtilities.AddJSONField("running", m_bRunning, False, False)
        szJSON &= "}"
        e.StatusCode = 200
        e.ResponseJson = szJSON
    End Sub

    ''' <summary>
    ''' A kiosk checks a clerk's sign-on code (GET /CLERK?code=..) before letting a member of staff
    ''' use it.
    ''' </summary>
    Private Sub m_objGenericKiosk_OnValidateClerk(ByVal sender As Object, ByRef e As cGenericKiosk.KioskEventArgs) Handles m_objGenericKiosk.OnValidateClerk
        Dim objCode As cQueryData = e.GetQueryData("code")
        Dim objClerk As cClerkRec = Nothing
        ' Only a positive code is looked up. A missing, zero or unknown code, or a disabled clerk,
        ' answers "Invalid Clerk".
        If objCode IsNot Nothing AndAlso objCode.LongValue > 0 Then objClerk = New cClerk().FindClerkBySignOnCode(objCode.LongValue)

        Dim szJSON As String = "{"
        If objClerk Is Nothing OrElse objClerk.ClerkDisabled Then
            szJSON &= cUtilities.AddJSONField("Result", cGenericKiosk.FormatErrorResponse(True, "Invalid Clerk"), False, False)
        Else
            szJSON &= cUtilities.AddJSONField("Result", cGenericKiosk.FormatErrorResponse(False, String.Empty), False, True)
            szJSON &= cUtilities.AddJSONField("clerkid", objClerk.ClerkID, False, True)
            szJSON &= cUtilities.AddJSONField("name", objClerk.Description, True, False)
        End If
        szJSON &= "}"
        e.StatusCode = 200
        e.ResponseJson = szJSON
    End Sub

    ''' <summary>
    ''' The order a GET call names by its orderid and deviceid query values.
    ''' </summary>
    Private Function GenericKioskQueryOrder(ByVal e As cGenericKiosk.KioskEventArgs) As cPepperRequests.cPosLinkOrder
        Dim objOrder As New cPepperRequests.cPosLinkOrder
        Dim objOrderID As cQueryData = e.GetQueryData("orderid")
        Dim objDeviceID As cQueryData = e.GetQueryData("deviceid")
        objOrder.OrderID = If(objOrderID Is Nothing, String.Empty, objOrderID.StringValue)
        ' A missing orderid gives an empty id and a missing deviceid gives "0", so the lookup and
        ' cancel paths always receive strings.
        objOrder.DeviceID = If(objDeviceID Is Nothing, "0", objDeviceID.StringValue)
        Return objOrder
    End Function

    ''' <summary>
    ''' Answers a GET call with the stored order it names, read as the order detail job reads it:
    ''' its KioskOrders row and its transaction file under KioskOrders. The vouchers' answer
    ''' (bVouchers) holds the order alone; the order's answer adds its totals.
    ''' </summary>
    Private Sub GenericKioskStoredOrder(ByRef e As cGenericKiosk.KioskEventArgs, ByVal bVouchers As Boolean)
        Dim objOrder As cPepperRequests.cPosLinkOrder = GenericKioskQueryOrder(e)
        Dim objKioskOrderRec As New cKioskOrders.cKioskOrdersRec
        Dim objTrans As cTransaction = Nothing
        Dim objTotals As New cGetTotalsResult
        Dim szJSON As String = String.Empty
        Dim szError As String = "Order Not Found"
        Dim objKiosk As New cKioskOrders
        ' The row is matched on ref and device with query parameters. A found row gives the GUID
        ' of its transaction file. A missing row or file leaves "Order Not Found" and no
        ' transaction.
        If objKiosk.Open("Select * From " & objKiosk.TableName & " Where KioskOrderRef = @p0 AND KioskID = @p1", False, objOrder.OrderID, objOrder.DeviceID) AndAlso Not objKiosk.EOF Then
            objKioskOrderRec.InitFromDataBase(objKiosk)
            Dim fPath As String = gblOptions.szAppPath & "KioskOrders\" & objKioskOrderRec.m_szTrackGUID & ".bin"
            If cUtilities.FileExists(fPath) Then objTrans = cTransaction.Deserialize(fPath, False)
        End If
        objKiosk.Close()

        If objTrans IsNot Nothing Then
            szError = String.Empty
            ' The order JSON uses the row's open flag, device id and status, with the order type
            ' fixed to kiosk.
            szJSON = objTrans.CreateOrderJSON(objOrder.OrderID, "", objTrans.TransactionPos, objTrans.TransactionGUID, "", String.Empty, Nothing, objKioskOrderRec.IsOpen, False, Nothing, cStockNetConnection.enumOrderType.eKiosk, objTrans.TrackType, objTrans.Offset, objKioskOrderRec.KioskID, objKioskOrderRec.m_eStatusCode, gblOptions.szVersionString, "", Nothing)
            objTotals = objTrans.GetTotals(False)
        End If
        e.StatusCode = 200
        If bVouchers Then
            e.ResponseJson = cGenericKiosk.CreateVoucherResponseJSON(szJSON, szError)
        Else
            ' Paid means the stored status is Complete. Remaining is sale minus takings, and both
            ' are zero when no transaction was found.
            e.ResponseJson = cGenericKiosk.CreateResponseJSON(szJSON, szError, objKioskOrderRec.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.Complete, String.Empty, objTotals.m_dTotalTakings, objTotals.m_dSaleTotal - objTotals.m_dTotalTakings, objKioskOrderRec.m_eStatusCode)
        End If
    End Sub

    ''' <summary>
    ''' Runs a kiosk order through ProcessKioskOrderProc for the kiosk clerk, which writes the
    ''' response. With no order given, the posted JSON is decoded into one. Vouchers (bVouchers)
    ''' go on the order they name, which the kiosk has sent before: no order is made for them.
    ''' </summary>
    Private Sub GenericKioskOrder(ByRef e As cGenericKiosk.KioskEventArgs, ByVal objOrder As cPepperRequests.cPosLinkOrder, ByVal bCalcOnly As Boolean, Optional ByVal bVouchers As Boolean = False)
        ' Every kiosk order runs under the clerk cached under this fixed id.
        Dim objKioskClerk As cClerkRec = New cClerk().FindCache(999999998)
        ' A copy of this terminal's record for the kiosk app (terminal 95, "App"), as the other order
        ' callers make it: a terminal id in the order changes the copy, never this till's number.
        Dim objEcr As cECRRec = gblOptions.cThisECR.CreateCopy()
        objEcr.EcrNo = 95
        objEcr.Description = "App"
        ' The kiosk app configuration, when present, may adjust the copied terminal record.
        Dim objAppConfig As cExternalAppConfiguration.cExterNalAppConfigRec = New cExternalAppConfiguration().FindCache(cExternalAppConfiguration.cExterNalAppConfigRec.eAppType.eAppKiosk)
        If objAppConfig IsNot Nothing Then objAppConfig.UpdateEcrRec(objEcr)
        ' Cleared first, so the voucher handler never reads the result of an earlier call.
        m_objLastKioskOrderResult = Nothing
        ' The HTTP status is 200 even for failures; the error is reported in the JSON.
        e.StatusCode = 200

        If objOrder Is Nothing Then
            objOrder = New cPepperRequests.cPosLinkOrder
            ' The posted JSON is decoded with the copied terminal and kiosk clerk. A decode error
            ' answers at once with the eNew status.
            Dim objDecode As cPepperRequests.cPosLinkOrder.cDecodePosLinkJSONResult = objOrder.DecodeOrderJSON(e.PostJson, objEcr, objKioskClerk)
            If objDecode.m_bError Then
                e.ResponseJson = cGenericKiosk.CreateResponseJSON(String.Empty, objDecode.m_szError, False, String.Empty, 0, 0, cKioskOrders.cKioskOrdersRec.eStatusCode.eNew)
                Exit Sub
            End If
        End If

        ' A calc-only run prices the order and a normal run adds it. Vouchers override both with
        ' their own job.
        Dim eJob As cStockNetConnection.eJobCode = If(bCalcOnly, cStockNetConnection.eJobCode.eCalculateOrder, cStockNetConnection.eJobCode.eAddOrder)
        If bVouchers Then
            eJob = cStockNetConnection.eJobCode.eAddVoucher
            Dim objKioskOrders As New cKioskOrders
            ' Vouchers need an order this device has already sent. Only the row's presence is
            ' checked, and nothing is changed.
            Dim bFound As Boolean = objKioskOrders.Open("SELECT ID FROM " & objKioskOrders.TableName & " WHERE KioskOrderRef = @p0 AND KioskID = @p1", True, objOrder.OrderID, objOrder.DeviceID) AndAlso Not objKioskOrders.EOF
            objKioskOrders.Close()
            If Not bFound Then
                m_objLastKioskOrderResult = New ProcessKioskOrderProcResult With {.m_bError = True, .m_szError = "Order Not Found"}
                Exit Sub
            End If
        End If
        ' Kiosk orders always run with the V2 tab payments interface, and the API flag is off.
        m_objLastKioskOrderResult = ProcessKioskOrderProc(e, objOrder, False, objEcr, objKioskClerk, cLog.eLogType.CustomerKiosk, gblOptions.szAppPath, eJob, bCalcOnly, cStockNetConnection.eVersion.eV2)
    End Sub

#End Region
End Class
