' Pages customer pagers over a serial port, a raw TCP socket or an HTTP order API, and manages
' active orders on that HTTP API. The outer class is the entry point: each request builds a
' cPageDeviceProc, which looks up the pager type record from the pager's device type, prepares the
' matching transport with OpenPort, does the exchange and releases it with ClosePort. Pages may
' run on a background thread, so the outer class keeps running pages in a table keyed by a session
' GUID for CancelPage to reach, and drops each entry when PageComplete fires. Every page across
' all instances runs under one shared lock, and repeat pages to the same pager ID are spaced at
' least 8 seconds after the last successful one.
Imports EposDatabase
Imports EposComms
Imports EposWebComms

Public Class cPagerDeviceComms

	''' <summary>
	''' Running pages keyed by session GUID; filled by PageDevice and emptied by OnPageComplete,
	''' which may run on a page thread, so adds and removes take a SyncLock on the table itself.
	''' </summary>
	Private m_arrPagerSessions As Hashtable = New Hashtable
	Private m_szAppPath As String
	Private m_szVersionString As String

	''' <summary>
	''' Stores the application path and version string, which every cPageDeviceProc receives for
	''' logging and for building its web request object.
	''' </summary>
	Public Sub New(ByVal szAppPath As String, ByVal szVersionString As String)
		MyBase.New()

		m_szAppPath = szAppPath
		m_szVersionString = szVersionString

	End Sub

	''' <summary>
	''' Starts a page and returns its result object. With bOnThread False the page finishes before
	''' the return, so the result is final; with True the caller gets the same object at once,
	''' holding only the session GUID, and the page thread fills the error fields later.
	''' iDelaySeconds postpones the send and gives CancelPage a window to stop it.
	''' </summary>
	Public Function PageDevice(ByVal objPagerRec As cPagers.cPagersRec, ByVal bOnThread As Boolean, ByVal objThisEcr As cECRRec, ByVal iDelaySeconds As Integer) As cPagerDeviceComms.cPagerResult

		Dim objProc As cPageDeviceProc

		objProc = New cPageDeviceProc(objPagerRec, objThisEcr, iDelaySeconds, m_szAppPath, m_szVersionString)
		' The handler is attached and the session registered before Page starts, so even a page
		' that finishes at once finds its entry to remove.
		AddHandler objProc.PageComplete, AddressOf OnPageComplete

		SyncLock m_arrPagerSessions
			' Each proc gets a fresh GUID in its constructor, so the key check only stops a repeat
			' Add from throwing.
			If Not m_arrPagerSessions.ContainsKey(objProc.SessionGUID) Then
				m_arrPagerSessions.Add(objProc.SessionGUID, objProc)
			End If
		End SyncLock

		objProc.Page(bOnThread)

		Return objProc.PagerResult

	End Function

	''' <summary>
	''' ClearOrder, CreateOrder, GetActiveOrders and GetToken each build a one-off proc with no
	''' delay, run on the caller's thread and are never registered, so CancelPage cannot reach them.
	''' </summary>
	Public Function ClearOrder(ByVal objPagerRec As cPagers.cPagersRec, ByVal objThisEcr As cECRRec) As cPagerDeviceComms.cClearOrderResult

		Dim objProc As cPageDeviceProc

		objProc = New cPageDeviceProc(objPagerRec, objThisEcr, 0, m_szAppPath, m_szVersionString)

		Return objProc.ClearOrder()

	End Function

	Public Function CreateOrder(ByVal objPagerRec As cPagers.cPagersRec, ByVal objThisEcr As cECRRec) As cPagerDeviceComms.cCreateOrderResult

		Dim objProc As cPageDeviceProc

		objProc = New cPageDeviceProc(objPagerRec, objThisEcr, 0, m_szAppPath, m_szVersionString)

		Return objProc.CreateOrder()

	End Function

	''' <summary>
	''' No pager record is passed; the proc only needs the pager type record handed to
	''' GetActiveOrders or GetToken.
	''' </summary>
	Public Function GetActiveOrders(ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec, ByVal objThisEcr As cECRRec) As cPagerDeviceComms.cGetActiveOrdersResult

		Dim objProc As cPageDeviceProc

		objProc = New cPageDeviceProc(Nothing, objThisEcr, 0, m_szAppPath, m_szVersionString)

		Return objProc.GetActiveOrders(objPagerTypesRec)

	End Function

	Public Function GetToken(ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec, ByVal objThisEcr As cECRRec) As cPagerDeviceComms.cPagerResult

		Dim objProc As cPageDeviceProc

		objProc = New cPageDeviceProc(Nothing, objThisEcr, 0, m_szAppPath, m_szVersionString)

		Return objProc.GetToken(objPagerTypesRec)

	End Function

	''' <summary>
	''' Only sets the proc's cancel flag: a page still in its delay stops at the next one-second
	''' check, while one already sending runs on. Null, empty or unknown GUIDs are ignored.
	''' </summary>
	Public Sub CancelPage(ByVal szSessionGUID As String)

		If szSessionGUID IsNot Nothing AndAlso szSessionGUID.Length > 0 AndAlso m_arrPagerSessions.ContainsKey(szSessionGUID) Then
			CType(m_arrPagerSessions.Item(szSessionGUID), cPageDeviceProc).CancelPage()
		End If

	End Sub

	''' <summary>
	''' Handler for PageComplete, raised at the end of PageDeviceProc on whichever thread ran the
	''' page; it drops the session and detaches itself so the table does not keep finished procs
	''' alive.
	''' </summary>
	Public Sub OnPageComplete(ByVal sender As Object)

		Dim objProc As cPageDeviceProc

		objProc = CType(sender, cPageDeviceProc)

		SyncLock m_arrPagerSessions
			If m_arrPagerSessions.ContainsKey(objProc.SessionGUID) Then
				m_arrPagerSessions.Remove(objProc.SessionGUID)
			End If
		End SyncLock

		RemoveHandler objProc.PageComplete, AddressOf OnPageComplete

	End Sub

	''' <summary>
	''' Result of a page or token request. For pages m_szSessionGUID holds the session key; GetToken
	''' puts the access token in the same field.
	''' </summary>
	Public Class cPagerResult

		Public m_bError As Boolean
		Public m_szError As String = String.Empty
		Public m_szSessionGUID As String = String.Empty

	End Class

	''' <summary>
	''' One active order from the HTTP order API. m_szName carries the pager number as text, and
	''' callers match it to a pager by parsing it as a number.
	''' </summary>
	Public Class cOrderRec

		Public m_szName As String
		Public m_szuuID As String
		Public m_szOrderType As String
		Public m_szLocationName As String
		Public m_szState As String
		Public m_dtCreated As Date
		Public m_dtStateChanged As Date
		Public m_bPaged As Boolean
		Public m_iElapsedTime As Integer

		''' <summary>
		''' An order counts as valid only when it has a non-empty uuid; a freshly built record has
		''' none.
		''' </summary>
		Public ReadOnly Property ValidOrder As Boolean
			Get
				If m_szuuID IsNot Nothing AndAlso m_szuuID.Length > 0 Then
					Return True
				End If
				Return False

			End Get
		End Property

		''' <summary>
		''' Only state, name and location name take part, so a change to times, type or paged flag
		''' alone reports False. VB string comparison treats Nothing and an empty string as equal.
		''' </summary>
		Public Function Changed(ByVal objOrder As cOrderRec) As Boolean

			If Me.m_szState <> objOrder.m_szState Then Return True
			If Me.m_szName <> objOrder.m_szName Then Return True
			If Me.m_szLocationName <> objOrder.m_szLocationName Then Return True

			Return False

		End Function

		''' <summary>
		''' With x = -1 the fields are read from a single object at szRoot by dotted paths, such as
		''' "activeorder.uuid"; otherwise from element x of the array named szRoot, where a field
		''' the lookup does not return leaves the member's current value unchanged.
		''' </summary>
		Public Sub DecodeJSON(ByVal objDecoder As cSimpleJSONRead, ByVal x As Integer, ByVal szRoot As String)

			Dim objF As cSimpleJSONRead.cFieldRec

			If x = -1 Then

				m_szLocationName = objDecoder.GetString(szRoot & ".locationName")
				m_iElapsedTime = objDecoder.GetInteger(szRoot & ".elapsedTime")
				m_szState = objDecoder.GetString(szRoot & ".state")
				m_dtStateChanged = objDecoder.GetDate(szRoot & ".stateChanged")
				m_szuuID = objDecoder.GetString(szRoot & ".uuid")
				m_dtCreated = objDecoder.GetDate(szRoot & ".created")
				m_szOrderType = objDecoder.GetString(szRoot & ".orderType")
				m_bPaged = objDecoder.GetBool(szRoot & ".paged")
				m_szName = objDecoder.GetString(szRoot & ".name")

			Else

				objF = objDecoder.GetValue(szRoot, x, "locationName")
				If objF IsNot Nothing Then m_szLocationName = objF.StringValue
				objF = objDecoder.GetValue(szRoot, x, "elapsedTime")
				If objF IsNot Nothing Then m_iElapsedTime = objF.IntValue
				objF = objDecoder.GetValue(szRoot, x, "state")
				If objF IsNot Nothing Then m_szState = objF.StringValue
				objF = objDecoder.GetValue(szRoot, x, "stateChanged")
				If objF IsNot Nothing Then m_dtStateChanged = objF.DateValue
				objF = objDecoder.GetValue(szRoot, x, "uuid")
				If objF IsNot Nothing Then m_szuuID = objF.StringValue
				objF = objDecoder.GetValue(szRoot, x, "created")
				If objF IsNot Nothing Then m_dtCreated = objF.DateValue
				objF = objDecoder.GetValue(szRoot, x, "orderType")
				If objF IsNot Nothing Then m_szOrderType = objF.StringValue
				objF = objDecoder.GetValue(szRoot, x, "paged")
				If objF IsNot Nothing Then m_bPaged = objF.BoolValue
				objF = objDecoder.GetValue(szRoot, x, "name")
				If objF IsNot Nothing Then m_szName = objF.StringValue

			End If


		End Sub

	End Class

	''' <summary>
	''' m_arrRecs stays Nothing when the request failed or the API returned no items.
	''' </summary>
	Public Class cGetActiveOrdersResult
		Public m_bError As Boolean
		Public m_szError As String = String.Empty
		Public m_arrRecs() As cOrderRec
	End Class

	Public Class cCreateOrderResult
		Public m_bError As Boolean
		Public m_szError As String = String.Empty
		Public m_bCreated As Boolean
		''' <summary>
		''' Starts as an empty record rather than Nothing, so ValidOrder is False until an order is
		''' decoded or assigned into it.
		''' </summary>
		Public m_objOrder As cOrderRec = New cOrderRec
		''' <summary>
		''' Set by CreateOrder to the uuid of the order already carrying this pager number when it
		''' refuses to create a new one.
		''' </summary>
		Public m_bAlreadyActiveUUID As String = ""

		Public ReadOnly Property ValidOrder As Boolean
			Get
				If m_objOrder IsNot Nothing Then
					If m_objOrder.m_szuuID IsNot Nothing AndAlso m_objOrder.m_szuuID.Length > 0 Then
						Return True
					End If
				End If
				Return False
			End Get
		End Property

	End Class

	Public Class cClearOrderResult
		Public m_bError As Boolean
		Public m_szError As String = String.Empty
	End Class

	Public Class cPageDeviceProc


		''' <summary>
		''' Time of the last successful page to one pager ID; a new entry holds the default Date, so
		''' the first page to an ID never waits.
		''' </summary>
		Private Class cLastPagerComms
			Public m_dtLastTime As Date
			Public Sub New()

			End Sub
		End Class

		Private Class cSendDataResult
			Public m_bError As Boolean
			Public m_szError As String = String.Empty
		End Class

		''' <summary>
		''' Accumulates one reply that GetReply reads byte by byte.
		''' </summary>
		Private Class cDataReply

			Public m_bError As Boolean
			Public m_szError As String = String.Empty
			Private m_arrData() As Byte
			Private m_szData As String = String.Empty
			Private m_bPacketCompleted As Boolean

			''' <summary>
			''' Text form of the reply with CR and LF removed; the bytes of "PPG,12" followed by CR
			''' LF give "PPG,12".
			''' </summary>
			Public ReadOnly Property DataString As String
				Get
					If m_szData Is Nothing Then
						Return String.Empty
					End If
					Return m_szData
				End Get
			End Property

			Public Property PacketCompleted As Boolean
				Get
					Return m_bPacketCompleted
				End Get
				Set(ByVal value As Boolean)
					m_bPacketCompleted = value
				End Set
			End Property

			''' <summary>
			''' Grows the raw array by one per call and appends the byte to the text unless it is LF
			''' (10) or CR (13), which are kept in the raw bytes only.
			''' </summary>
			Public Sub AddData(ByVal nByte As Byte)

				Dim iCount As Integer

				If m_arrData Is Nothing Then
					iCount = 0
					ReDim m_arrData(iCount)
				Else
					iCount = m_arrData.Length
					ReDim Preserve m_arrData(iCount)
				End If
				m_arrData(iCount) = nByte

				Select Case nByte
					Case 10
					Case 13
					Case Else
						m_szData &= Chr(nByte)
				End Select

			End Sub

		End Class

		''' <summary>
		''' Shared by all procs: last-page times keyed by pager ID. It is only touched in
		''' DoPageDeviceComms, which runs under m_objPageLock.
		''' </summary>
		Private Shared m_arrPagerComms As Hashtable = New Hashtable
		''' <summary>
		''' Single process-wide lock that PageDeviceProc holds around open, send and close, so only
		''' one page talks to a pager device at a time.
		''' </summary>
		Private Shared m_objPageLock As Object = New Object

		Private m_szPagerMessage As String
		Private m_objSerialPort As IO.Ports.SerialPort = Nothing
		Private m_objThisEcr As cECRRec = Nothing
		Private m_iDelaySeconds As Integer
		Private m_szAppPath As String = String.Empty
		Private m_szVersionString As String = String.Empty

		Private m_objPageDevice As cPagers.cPagersRec
		Private m_bCancel As Boolean
		''' <summary>
		''' Created with the proc so its session GUID exists before Page runs; the outer class hands
		''' this same object back to callers.
		''' </summary>
		Private m_objPagerResult As cPagerDeviceComms.cPagerResult = New cPagerDeviceComms.cPagerResult

		Private m_objSocket As cSocket

		Private m_objWebRequest As cWebRequest = Nothing

		Public Event PageComplete(ByVal sender As Object)

		''' <summary>
		''' Reads the GUID set in the constructor, used as the key in the outer session table.
		''' </summary>
		Public ReadOnly Property SessionGUID As String
			Get
				If m_objPagerResult.m_szSessionGUID Is Nothing Then
					Return String.Empty
				End If
				Return m_objPagerResult.m_szSessionGUID
			End Get
		End Property

		Public ReadOnly Property PagerResult As cPagerDeviceComms.cPagerResult
			Get
				Return m_objPagerResult
			End Get
		End Property

		''' <summary>
		''' Sends a DELETE for the order named by this proc's pager ID. It needs the web request
		''' object created by OpenPort, otherwise it reports "Web Port Not Open". On failure the
		''' error body is parsed as JSON and its "message" used, falling back to the raw error text
		''' when that is empty.
		''' </summary>
		Private Sub ClearOrderProc(ByRef objResult As cPagerDeviceComms.cClearOrderResult, ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec)

			Dim objOptions As cWebRequest.cHeaderInfo = New cWebRequest.cHeaderInfo()
			Dim szURL As String
			Dim objWebReturn As cWebRequest.cWebRequestResult
			Dim objJSON As cSimpleJSONRead

			If m_objWebRequest IsNot Nothing Then


				If objPagerTypesRec.Token.Length > 0 Then
					objOptions.AddHeader("Authorization", "Bearer " & objPagerTypesRec.Token)
					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Auth Header -> Bearer ****")
				End If

				' Orders are addressed by pager ID in the path, so pager 12 gives a path ending in
				' /activeorders/12.
				szURL = "http://" & objPagerTypesRec.ipAddress & ":8000/api/v2/activeorders/" & m_objPageDevice.PagerID

				cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Making DELETE Request -> " & szURL)

				objWebReturn = m_objWebRequest.DoDELETERequest(szURL, objOptions, "application/json", "application/json")

				If objWebReturn.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
					objJSON = New cSimpleJSONRead(objWebReturn.m_szData)
					' Request Completed order cleared
				Else
					objJSON = New cSimpleJSONRead(objWebReturn.m_szError)
					objResult.m_szError = objJSON.GetString("message")
					objResult.m_bError = True
					If objResult.m_szError.Length = 0 Then
						objResult.m_szError = objWebReturn.m_szError
					End If
				End If

			Else
				objResult.m_szError = "Web Port Not Open"
				objResult.m_bError = True
			End If


		End Sub

		''' <summary>
		''' Deletes this pager's active order. A pager whose device type is 0 or less makes no
		''' request and returns no error.
		''' </summary>
		Public Function ClearOrder() As cPagerDeviceComms.cClearOrderResult

			' Update Order As DELETED
			Dim objRet As cPagerDeviceComms.cClearOrderResult
			Dim objPagerTypes As cPagerTypes
			Dim objPagerTypesRec As cPagerTypes.cPagerTypesRec

			objRet = New cPagerDeviceComms.cClearOrderResult

			objPagerTypes = New cPagerTypes()

			If m_objPageDevice.PagerDeviceType > 0 Then

				objPagerTypesRec = objPagerTypes.FindCache(m_objPageDevice.PagerDeviceType)

				If objPagerTypesRec IsNot Nothing Then

					' ClearOrderProc is called whatever OpenPort reported; it checks for the web
					' request object itself.
					OpenPort(objRet.m_bError, objRet.m_szError, objPagerTypesRec)

					ClearOrderProc(objRet, objPagerTypesRec)

					' ClosePort runs after every operation, so each call opens its own connection.
					ClosePort()

				Else
					objRet.m_bError = True
					objRet.m_szError = "Invalid Pager Device Type"
				End If

			End If

			Return objRet

		End Function

		''' <summary>
		''' Creates an HTTP order named after the pager ID, but first lists active orders and
		''' refuses when one already carries this pager number. As in ClearOrder, a device type of 0
		''' or less returns an empty result.
		''' </summary>
		Public Function CreateOrder() As cPagerDeviceComms.cCreateOrderResult

			Dim objRet As cPagerDeviceComms.cCreateOrderResult
			Dim objPagerTypes As cPagerTypes
			Dim objPagerTypesRec As cPagerTypes.cPagerTypesRec

			objRet = New cPagerDeviceComms.cCreateOrderResult

			objPagerTypes = New cPagerTypes()

			If m_objPageDevice.PagerDeviceType > 0 Then

				objPagerTypesRec = objPagerTypes.FindCache(m_objPageDevice.PagerDeviceType)

				If objPagerTypesRec IsNot Nothing Then

					OpenPort(objRet.m_bError, objRet.m_szError, objPagerTypesRec)

					If Not objRet.m_bError Then

						' Check if an order already exists for this pager
						Dim objActiveOrders As cPagerDeviceComms.cGetActiveOrdersResult = New cPagerDeviceComms.cGetActiveOrdersResult
						GetActiveOrdersProc(objActiveOrders, objPagerTypesRec)
						If Not objActiveOrders.m_bError AndAlso objActiveOrders.m_arrRecs IsNot Nothing Then
							For Each o As cPagerDeviceComms.cOrderRec In objActiveOrders.m_arrRecs
								Dim dName As Double
								' Names are compared as numbers, so "012" or "12.0" both match
								' pager 12 and names that do not parse never match. If several
								' match, the last one's uuid is kept.
								If Double.TryParse(o.m_szName, dName) AndAlso dName = m_objPageDevice.PagerID Then
									objRet.m_bError = True
									objRet.m_szError = "Order already active for pager"
									objRet.m_bAlreadyActiveUUID = o.m_szuuID
								End If
							Next
						End If


						' CreateOrderProc is only reached when OpenPort and the duplicate check
						' both left m_bError False.
						If Not objRet.m_bError Then CreateOrderProc(objRet, objPagerTypesRec)

					End If

					ClosePort()

				Else
					objRet.m_bError = True
					objRet.m_szError = "Invalid Pager Device Type"
				End If

			End If

			Return objRet


		End Function

		Private Function GetExistingPagerOrder(ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec) As cPagerDeviceComms.cOrderRec

			Dim objOptions As cWebRequest.cHeaderInfo = New cWebRequest.cHeaderInfo()

			If m_objWebRequest IsNot Nothing Then


			End If

			Return Nothing

		End Function

		''' <summary>
		''' Posts a new ON_PREMISE order named after the pager ID. Success needs both a
		''' transport-level success and a "status" of 200 or 201 in the JSON body; the created order
		''' is then decoded from the "activeorder" object into objResult.m_objOrder.
		''' </summary>
		Private Sub CreateOrderProc(ByRef objResult As cPagerDeviceComms.cCreateOrderResult, ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec)


			Dim objOptions As cWebRequest.cHeaderInfo = New cWebRequest.cHeaderInfo()
			Dim szURL As String
			Dim objWebReturn As cWebRequest.cWebRequestResult
			Dim objJSON As cSimpleJSONRead
			Dim szData As String

			If m_objWebRequest IsNot Nothing Then


				If objPagerTypesRec.Token.Length > 0 Then
					objOptions.AddHeader("Authorization", "Bearer " & objPagerTypesRec.Token)
					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Auth Header -> Bearer ****")
				End If

				' A result already marked as failed skips the request but still goes through the
				' web request check above.
				If Not objResult.m_bError Then

					szData = String.Empty
					szData &= "{"
					szData &= cUtilities.AddJSONField("name", CStr(m_objPageDevice.PagerID), True, True)
					szData &= cUtilities.AddJSONField("orderType", "ON_PREMISE", True, False)
					szData &= "}"

					szURL = "http://" & objPagerTypesRec.ipAddress & ":8000/api/v2/activeorders"

					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Making POST Request -> " & szURL)
					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Data -> " & szData)

					objWebReturn = m_objWebRequest.DoPostRequest(szURL, objOptions, szData, "application/json", "application/json")
					If objWebReturn.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
						cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT Data -> " & objWebReturn.m_szData & " Status: " & objWebReturn.m_iStatusCode)
						' The status tested next is the "status" field inside the JSON body, not
						' the HTTP status code, which is only logged.
						objJSON = New cSimpleJSONRead(objWebReturn.m_szData)
						' Request Completed ordercreated
						If objJSON.GetInteger("status") = 201 Or objJSON.GetInteger("status") = 200 Then
							objResult.m_bCreated = True
							objResult.m_objOrder.DecodeJSON(objJSON, -1, "activeorder")
						Else
							objResult.m_szError = objJSON.GetString("message")
							objResult.m_bError = True
							If objResult.m_szError.Length = 0 Then
								objResult.m_szError = "Invalid Status"
							End If
						End If
					Else
						cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT ERROR -> " & objWebReturn.m_szError & " Status: " & objWebReturn.m_iStatusCode)
						objJSON = New cSimpleJSONRead(objWebReturn.m_szError)
						objResult.m_szError = objJSON.GetString("message")
						objResult.m_bError = True
						If objResult.m_szError.Length = 0 Then
							objResult.m_szError = objWebReturn.m_szError
						End If
					End If

				End If

			Else
				objResult.m_szError = "Web Port Not Open"
				objResult.m_bError = True
			End If


		End Sub

		''' <summary>
		''' Lists active orders and appends each element of the "items" array to
		''' objResult.m_arrRecs, keeping anything already there. m_iMaxArray is the highest index,
		''' so -1 means an empty array; three items give 2 and three appended records.
		''' </summary>
		Public Sub GetActiveOrdersProc(ByRef objResult As cPagerDeviceComms.cGetActiveOrdersResult, ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec)

			Dim objOptions As cWebRequest.cHeaderInfo
			Dim szURL As String
			Dim objWebReturn As cWebRequest.cWebRequestResult
			Dim iCount As Integer
			Dim iIndex As Integer
			Dim objF As cSimpleJSONRead.cFieldRec
			Dim objJSON As cSimpleJSONRead
			Dim objNewRec As cOrderRec

			If m_objWebRequest IsNot Nothing Then

				objOptions = New cWebRequest.cHeaderInfo()

				If objPagerTypesRec.Token.Length > 0 Then
					objOptions.AddHeader("Authorization", "Bearer " & objPagerTypesRec.Token)
					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Auth Header -> Bearer ****")
				End If

				szURL = "http://" & objPagerTypesRec.ipAddress & ":8000/api/v2/activeorders"

				cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Making GET Request -> " & szURL)

				objWebReturn = m_objWebRequest.DoGETRequest(szURL, objOptions, "application/json", "application/json")
				If objWebReturn.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT Data -> " & objWebReturn.m_szData & " Status: " & objWebReturn.m_iStatusCode)
					objJSON = New cSimpleJSONRead(objWebReturn.m_szData)
					objF = objJSON.GetValue("items")
					If objF IsNot Nothing AndAlso objF.m_iMaxArray > -1 Then
						For iCount = 0 To objF.m_iMaxArray
							objNewRec = New cOrderRec
							objNewRec.DecodeJSON(objJSON, iCount, "items")
							If objResult.m_arrRecs Is Nothing Then
								iIndex = 0
							Else
								iIndex = objResult.m_arrRecs.Length
							End If
							ReDim Preserve objResult.m_arrRecs(iIndex)
							objResult.m_arrRecs(iIndex) = objNewRec
						Next
					End If
				Else
					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT ERROR -> " & objWebReturn.m_szError & " Status: " & objWebReturn.m_iStatusCode)
					objJSON = New cSimpleJSONRead(objWebReturn.m_szError)
					objResult.m_szError = objJSON.GetString("message")
					objResult.m_bError = True
					If objResult.m_szError.Length = 0 Then
						objResult.m_szError = objWebReturn.m_szError
					End If
				End If


			Else
				objResult.m_szError = "Web Port Not Open"
				objResult.m_bError = True
			End If

		End Sub


		''' <summary>
		''' Returns an empty result with no error when objPagerTypesRec is Nothing.
		''' </summary>
		Public Function GetActiveOrders(ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec) As cPagerDeviceComms.cGetActiveOrdersResult

			Dim objRet As cPagerDeviceComms.cGetActiveOrdersResult

			objRet = New cPagerDeviceComms.cGetActiveOrdersResult

			If objPagerTypesRec IsNot Nothing Then
				OpenPort(objRet.m_bError, objRet.m_szError, objPagerTypesRec)
				GetActiveOrdersProc(objRet, objPagerTypesRec)
				ClosePort()
			End If

			Return objRet

		End Function

		''' <summary>
		''' Requests a new access token with no headers or content types and returns the
		''' "token.token" value of the JSON reply in m_szSessionGUID. When objPagerTypesRec is
		''' Nothing no request is made and no error is set.
		''' </summary>
		Public Function GetToken(ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec) As cPagerDeviceComms.cPagerResult

			Dim objData As cSimpleJSONRead
			Dim objWebReturn As cWebRequest.cWebRequestResult
			Dim szURL As String
			Dim objRet As cPagerDeviceComms.cPagerResult

			objRet = New cPagerDeviceComms.cPagerResult

			If objPagerTypesRec IsNot Nothing Then

				OpenPort(objRet.m_bError, objRet.m_szError, objPagerTypesRec)

				If m_objWebRequest IsNot Nothing Then

					szURL = "http://" & objPagerTypesRec.ipAddress & ":8000/api/v2/accesstoken/generate"

					cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Making GET Request -> " & szURL)

					objWebReturn = m_objWebRequest.DoGETRequest(szURL, Nothing, String.Empty, String.Empty)

					objRet.m_szError = String.Empty
					objRet.m_szSessionGUID = String.Empty
					If objWebReturn.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
						cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT Token Response Status: " & objWebReturn.m_iStatusCode)
						objData = New cSimpleJSONRead(objWebReturn.m_szData)
						objRet.m_szSessionGUID = objData.GetString("token.token")
					Else
						cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT ERROR -> " & objWebReturn.m_szError & " Status: " & objWebReturn.m_iStatusCode)
						objData = New cSimpleJSONRead(objWebReturn.m_szError)
						objRet.m_szError = objData.GetString("message")
						objRet.m_bError = True
						If objRet.m_szError.Length = 0 Then
							objRet.m_szError = objWebReturn.m_szError
						End If
					End If

				Else
					objRet.m_szError = "Web Port Not Open"
					objRet.m_bError = True
				End If

				ClosePort()

			End If

			Return objRet

		End Function

		''' <summary>
		''' Runs PageDeviceProc on a new thread or inline; either way PageComplete is raised when it
		''' ends.
		''' </summary>
		Public Sub Page(bOnThread As Boolean)

			Dim objThread As Threading.Thread

			If bOnThread Then

				objThread = New Threading.Thread(AddressOf PageDeviceProc)
				objThread.Start()

			Else

				PageDeviceProc()

			End If

		End Sub

		''' <summary>
		''' Performs one page over the transport OpenPort prepared, writing any error into objRet.
		''' It must run under m_objPageLock, which guards the shared last-page table. Whatever the
		''' transport, the last-page time is stamped only when objRet has no error, so failed pages
		''' do not delay the next try.
		''' </summary>
		Private Sub DoPageDeviceComms(ByRef objRet As cPagerDeviceComms.cPagerResult, ByVal objPagerRec As cPagers.cPagersRec, ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec)

			Dim szDevice As String
			Dim szData As String
			Dim objDataReturn As cDataReply
			Dim objSend As cSendDataResult
			Dim objLastComms As cLastPagerComms
			Dim objTimeDiff As TimeSpan
			Dim iSendDelay As Integer

			szData = String.Empty


			If objPagerTypesRec IsNot Nothing Then

				If Portopen(objPagerTypesRec) Then

					If m_arrPagerComms.ContainsKey(objPagerRec.PagerID) Then
						objLastComms = CType(m_arrPagerComms.Item(objPagerRec.PagerID), cLastPagerComms)
					Else
						objLastComms = New cLastPagerComms
						m_arrPagerComms.Add(objPagerRec.PagerID, objLastComms)
					End If

					' Waits until 8 seconds have passed since the last successful page to this
					' pager ID, polling every 500 ms. A page that finished at t = 0 and a new one
					' for the same ID at t = 3 s means about 5 s of sleep, while other pages queue
					' behind the held page lock.
					objTimeDiff = Date.Now - objLastComms.m_dtLastTime
					iSendDelay = 8
					Do While objTimeDiff.TotalSeconds < iSendDelay
						objTimeDiff = Date.Now - objLastComms.m_dtLastTime
						If objTimeDiff.TotalSeconds < iSendDelay Then
							Threading.Thread.Sleep(500)
						End If

					Loop

					Select Case objPagerTypesRec.m_eCommsType

						Case cPagerTypes.ePagerCommsType.ComPort

							' The serial command is "device,pagerID,..." ended by CR LF;
							' PlusPaging and standardCPG both send "PPG", classicPager sends
							' "CPG". Pager 12 on PlusPaging sends "PPG,12,2,5!1" then CR LF.
							szDevice = String.Empty
							Select Case objPagerTypesRec.m_eDeviceType
								Case cPagerTypes.ePagerDeviceType.PlusPaging
									szDevice = "PPG"
									szData = szDevice & "," & objPagerRec.PagerID & ",2,5!1" & vbCrLf

								Case cPagerTypes.ePagerDeviceType.standardCPG
									szDevice = "PPG"
									szData = szDevice & "," & objPagerRec.PagerID & ",2,5!1" & vbCrLf

								Case cPagerTypes.ePagerDeviceType.classicPager
									szDevice = "CPG"
									szData = szDevice & "," & objPagerRec.PagerID & ",1,5" & vbCrLf
								Case Else
									objRet.m_bError = True
									objRet.m_szError = "Pager Type Not Supported"
							End Select

							If Not objRet.m_bError AndAlso szData.Length > 0 Then
								objSend = SendData(szData, objPagerTypesRec)
								If Not objSend.m_bError Then
									' Expects three reply lines, each ended by LF within 2 s of
									' the previous byte. The first must echo "device,pagerID",
									' such as "PPG,12"; a mismatch records an error but the
									' remaining lines are still read, and any failed read copies
									' its error into objRet.
									objDataReturn = GetReply(Chr(10), 2, objPagerTypesRec)
									If Not objDataReturn.m_bError Then
										If objDataReturn.DataString <> szDevice & "," & objPagerRec.PagerID Then
											objRet.m_bError = True
											objRet.m_szError = "Invalid Response " & objDataReturn.DataString
										End If
										objDataReturn = GetReply(Chr(10), 2, objPagerTypesRec)
										If objDataReturn.m_bError Then
											objRet.m_bError = True
											objRet.m_szError = objDataReturn.m_szError
										End If
									End If
									If Not objDataReturn.m_bError Then
										objDataReturn = GetReply(Chr(10), 2, objPagerTypesRec)
									Else
										objRet.m_bError = True
										objRet.m_szError = objDataReturn.m_szError
									End If
									If objDataReturn.m_bError Then
										objRet.m_bError = True
										objRet.m_szError = objDataReturn.m_szError
									End If
									' Drains whatever is still buffered: with Chr(0) as end
									' character GetReply reads until 2 s pass without a byte.
									If BytesToRead(objPagerTypesRec) > 0 Then
										objDataReturn = GetReply(Chr(0), 2, objPagerTypesRec)
									End If

								Else
									objRet.m_bError = True
									objRet.m_szError = objSend.m_szError
								End If
							End If

						Case cPagerTypes.ePagerCommsType.Network

							Select Case objPagerTypesRec.m_eDeviceType

								Case cPagerTypes.ePagerDeviceType.CloudGuest

									' CloudGuest pages through the HTTP order API: reuse the
									' pager's active order or create one, post a page to it, and
									' delete the order again only if this call created it.
									If m_objWebRequest IsNot Nothing Then

										Dim objCreateResult As cCreateOrderResult
										Dim bCreatorder As Boolean

										objCreateResult = New cCreateOrderResult
										bCreatorder = False

										' Check if an order already exists for this pager
										Dim objActiveOrders As cPagerDeviceComms.cGetActiveOrdersResult = New cPagerDeviceComms.cGetActiveOrdersResult

										GetActiveOrdersProc(objActiveOrders, objPagerTypesRec)

										If Not objActiveOrders.m_bError AndAlso objActiveOrders.m_arrRecs IsNot Nothing Then
											For Each o As cPagerDeviceComms.cOrderRec In objActiveOrders.m_arrRecs
												Dim dName As Double
												' Matches by numeric name as CreateOrder does; a
												' matching order is kept with m_bCreated False, so
												' it is not deleted after the page.
												If Double.TryParse(o.m_szName, dName) AndAlso dName = m_objPageDevice.PagerID Then
													objCreateResult.m_objOrder = o
													objCreateResult.m_bCreated = False 'Set Order already created
												End If
											Next
										End If

										' m_objOrder starts as an empty record, so when nothing
										' matched it has no uuid and the ValidOrder branch creates
										' the order.
										If objCreateResult.m_objOrder Is Nothing Then
											CreateOrderProc(objCreateResult, objPagerTypesRec)
										Else
											If Not objCreateResult.m_objOrder.ValidOrder Then
												' Invalid Order
												CreateOrderProc(objCreateResult, objPagerTypesRec)
											End If
										End If

										' Only an order created here is cleared after the page. If
										' creation failed, the page is still posted.
										If objCreateResult.m_bCreated Then
											bCreatorder = True
										End If

										Dim objOptions As cWebRequest.cHeaderInfo = New cWebRequest.cHeaderInfo()
										Dim szURL As String
										Dim objWebReturn As cWebRequest.cWebRequestResult
										Dim objJSON As cSimpleJSONRead
										Dim szPageData As String

										If objPagerTypesRec.Token.Length > 0 Then
											objOptions.AddHeader("Authorization", "Bearer " & objPagerTypesRec.Token)
											cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Auth Header -> Bearer ****")
										End If

										szPageData = String.Empty
										szPageData &= "{"
										' This will make sure all previous pages are removed in pager
										szPageData &= cUtilities.AddJSONField("tracking", "false", False, False)
										szPageData &= "}"

										szURL = "http://" & objPagerTypesRec.ipAddress & ":8000/api/v2/activeorders/" & objPagerRec.PagerID & "/page"

										cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Making POST Request -> " & szURL)
										cLog.Log(m_szAppPath, cLog.eLogType.Pager, "Data -> " & szPageData)

										objWebReturn = m_objWebRequest.DoPostRequest(szURL, objOptions, szPageData, "application/json", "application/json")
										If objWebReturn.m_eErrorCode = cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
											cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT Data -> " & objWebReturn.m_szData & " Status: " & objWebReturn.m_iStatusCode)
											objJSON = New cSimpleJSONRead(objWebReturn.m_szData)
										Else
											cLog.Log(m_szAppPath, cLog.eLogType.Pager, "GOT ERROR -> " & objWebReturn.m_szError & " Status: " & objWebReturn.m_iStatusCode)
											objJSON = New cSimpleJSONRead(objWebReturn.m_szError)
											objRet.m_bError = True
											objRet.m_szError = objJSON.GetString("message")
											If objRet.m_szError.Length = 0 Then
												objRet.m_szError = objWebReturn.m_szError
											End If
										End If

										' The clear result is not copied into objRet, so a failed
										' DELETE does not make the page fail.
										If bCreatorder Then
											'Clear Order
											Dim objClearResult As cPagerDeviceComms.cClearOrderResult = New cPagerDeviceComms.cClearOrderResult
											ClearOrderProc(objClearResult, objPagerTypesRec)
										End If

									Else
										objRet.m_szError = "Web Port Not Open"
										objRet.m_bError = True
									End If

								' Socket protocol on port 3700: the device sends a greeting line
								' whose services= value is echoed back in a Login command, and
								' only a login reply with ret of "0" leads to the PageRequest.
								' Each read allows 10 s between bytes.
								Case Else
									' New Network Pager Work
									If (m_objSocket IsNot Nothing AndAlso m_objSocket.Connected) Then
										objDataReturn = GetReply(Chr(10), 10, objPagerTypesRec)
										If Not objDataReturn.m_bError Then
											Dim szService As String = cUtilities.GetXMLValue(objDataReturn.DataString, "services=")
											Dim szCmd As String = "<Login services=" & Chr(34) & szService & Chr(34) & " />" & vbLf & vbCr
											objSend = SendData(szCmd, objPagerTypesRec)
											objDataReturn = GetReply(Chr(10), 10, objPagerTypesRec)
											If Not objDataReturn.m_bError Then
												Dim szRet As String = cUtilities.GetXMLValue(objDataReturn.DataString, "ret=")
												If szRet = "0" Then
													Dim objControl As cControl = New cControl
													' The request id is the ECR number followed by the
													' next control number, so ECR 3 and number 45 give
													' "345", and the page reply is matched against it.
													Dim lNum As Long = objControl.NextNumber(cControl.ControlTypes.NetworkCommsID)
													Dim szID As String = gblOptions.cThisECR.EcrNo & CStr(lNum)
													Select Case objPagerTypesRec.m_eDeviceType
														Case cPagerTypes.ePagerDeviceType.PlusPaging
															szData = String.Empty
															szData &= "<PageRequest id=" & Chr(34) & szID & Chr(34) & ">"
															szData &= "<Pager Type=" & Chr(34) & "Star" & Chr(34) & " SystemID=" & Chr(34) & objPagerTypesRec.SystemID & Chr(34) & " ID=" & Chr(34) & objPagerRec.PagerID & Chr(34) & "/>"
															' For Star and Guest pagers a PagerModeNo above 0 is
															' sent as the message body, and 0 or less sends no
															' Message element; Text pagers send PagerMessage, or
															' a default naming this ECR when it is empty.
															If objPagerTypesRec.PagerModeNo > 0 Then
																szData &= "<Message>" & objPagerTypesRec.PagerModeNo & "</Message>"
															End If
															szData &= "</PageRequest>" & vbCrLf
														Case cPagerTypes.ePagerDeviceType.standardCPG
															szData = String.Empty
															szData &= "<PageRequest id=" & Chr(34) & szID & Chr(34) & ">"
															szData &= "<Pager Type=" & Chr(34) & "Text" & Chr(34) & " SystemID=" & Chr(34) & objPagerTypesRec.SystemID & Chr(34) & " ID=" & Chr(34) & objPagerRec.PagerID & Chr(34) & "/>"
															If PagerMessage.Length > 0 Then
																szData &= "<Message>" & PagerMessage & "</Message>"
															Else
																szData &= "<Message>" & "Message From ECR " & gblOptions.cThisECR.EcrNo & "</Message>"
															End If
															szData &= "</PageRequest>" & vbCrLf
														Case cPagerTypes.ePagerDeviceType.classicPager
															szData = String.Empty
															szData &= "<PageRequest id=" & Chr(34) & szID & Chr(34) & ">"
															szData &= "<Pager Type=" & Chr(34) & "Guest" & Chr(34) & " SystemID=" & Chr(34) & objPagerTypesRec.SystemID & Chr(34) & " ID=" & Chr(34) & objPagerRec.PagerID & Chr(34) & "/>"
															If objPagerTypesRec.PagerModeNo > 0 Then
																szData &= "<Message>" & objPagerTypesRec.PagerModeNo & "</Message>"
															End If
															szData &= "</PageRequest>" & vbCrLf
														Case Else
															objRet.m_bError = True
															objRet.m_szError = "Pager Type Not Supported"
													End Select
													If Not objRet.m_bError AndAlso szData.Length > 0 Then
														objSend = SendData(szData, objPagerTypesRec)
														If Not objSend.m_bError Then
															Dim bGotReply As Boolean = False
															' Replies with a different id are skipped. The wait
															' ends on the reply with this id, when no reply
															' arrives in time, or when the socket drops.
															Do While m_objSocket.Connected
																objDataReturn = GetReply(Chr(10), 10, objPagerTypesRec)
																If Not objDataReturn.m_bError Then
																	If cUtilities.GetXMLValue(objDataReturn.DataString, "id=") = szID Then
																		szRet = cUtilities.GetXMLValue(objDataReturn.DataString, "ret=")
																		If szRet = "0" Then
																			bGotReply = True
																			Exit Do
																		End If
																		Exit Do
																	End If
																Else
																	Exit Do
																End If
															Loop
															' bGotReply is True only for the matching id with
															' ret "0"; a matching id with any other ret, a read
															' timeout or a dropped socket all end as "Failed To
															' Get Result".
															If Not bGotReply Then
																objRet.m_bError = True
																objRet.m_szError = "Failed To Get Result"
															End If
														Else
															objRet.m_bError = True
															objRet.m_szError = "Failed To Send Data"
														End If
													End If
												Else
													objRet.m_bError = True
													objRet.m_szError = "Invalid Ret " & szRet
												End If
											Else
												objRet.m_bError = True
												objRet.m_szError = "Invalid Logon Response " & objDataReturn.m_szError
											End If
										Else
											objRet.m_bError = True
											objRet.m_szError = objDataReturn.m_szError
										End If
									End If

							End Select


					End Select

					' Stamps the time used by the 8 second spacing above.
					If Not objRet.m_bError Then
						objLastComms.m_dtLastTime = Date.Now
					End If

				Else
					objRet.m_bError = True
					objRet.m_szError = "Port Not Open"
				End If

			Else
				objRet.m_bError = True
				objRet.m_szError = "No Pager Device Type"
			End If

		End Sub

		''' <summary>
		''' Reports whether the transport for this pager type is usable: an open serial port, or for
		''' network types either a connected socket or an existing web request object. Any other
		''' comms type, or a Nothing record, gives False.
		''' </summary>
		Private Function Portopen(ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec) As Boolean

			If objPagerTypesRec IsNot Nothing Then
				Select Case objPagerTypesRec.m_eCommsType
					Case cPagerTypes.ePagerCommsType.ComPort
						If m_objSerialPort IsNot Nothing AndAlso m_objSerialPort.IsOpen Then
							Return True
						End If

					Case cPagerTypes.ePagerCommsType.Network

						If (m_objSocket IsNot Nothing AndAlso m_objSocket.Connected) Then
							Return True
						End If
						If m_objWebRequest IsNot Nothing Then
							Return True
						End If

				End Select
			End If

			Return False

		End Function

		''' <summary>
		''' Serial writes go through SerialPort.Write, which encodes the string with the port's
		''' Encoding; socket writes use cUtilities.StringToByteArray. When Portopen is False nothing
		''' is sent and "Port Not Open" is returned.
		''' </summary>
		Private Function SendData(ByVal szData As String, ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec) As cSendDataResult

			Dim objRet As cSendDataResult
			Dim iBytes As Integer
			Dim byData() As Byte

			objRet = New cSendDataResult
			If Portopen(objPagerTypesRec) Then

				Select Case objPagerTypesRec.m_eCommsType

					Case cPagerTypes.ePagerCommsType.ComPort

						Try
							m_objSerialPort.Write(szData)
						Catch ex As Exception
							objRet.m_bError = True
							objRet.m_szError = "Failed To Write Data: " & ex.Message
						End Try


					Case cPagerTypes.ePagerCommsType.Network

						iBytes = szData.Length
						byData = cUtilities.StringToByteArray(szData)
						iBytes = byData.Length
						If m_objSocket.WriteBytes(byData) Then
							' OK
						Else
							objRet.m_bError = True
							objRet.m_szError = "Failed To Write Data"
						End If

					Case Else
						objRet.m_bError = True
						objRet.m_szError = "Comms Not Supported"

				End Select

			Else
				objRet.m_bError = True
				objRet.m_szError = "Port Not Open"
			End If


			Return objRet

		End Function

		''' <summary>
		''' Only serial ports report pending bytes; network transports always give 0, as does a read
		''' error.
		''' </summary>
		Public Function BytesToRead(ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec) As Integer

			If Portopen(objPagerTypesRec) Then
				Select Case objPagerTypesRec.m_eCommsType
					Case cPagerTypes.ePagerCommsType.ComPort
						If m_objSerialPort IsNot Nothing Then
							Try
								Return m_objSerialPort.BytesToRead
							Catch ex As Exception
								Return 0
							End Try

						End If
				End Select
			End If

			Return 0

		End Function

		''' <summary>
		''' Reads one character per pass until cEndChar arrives. iTimeOutSeconds is an idle limit:
		''' the deadline moves forward after every byte that is not the end character, so a steady
		''' trickle never times out. Passing Chr(0) turns off the end check and reads until the line
		''' goes quiet.
		''' </summary>
		Private Function GetReply(ByVal cEndChar As Char, ByVal iTimeOutSeconds As Integer, ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec) As cDataReply

			Dim objRet As cDataReply
			Dim iRead As Integer
			Dim cBuff() As Char
			Dim byBuff() As Byte
			Dim dtTimeOutTime As Date

			objRet = New cDataReply

			ReDim cBuff(0)
			ReDim byBuff(0)

			dtTimeOutTime = Date.Now.AddSeconds(iTimeOutSeconds)
			' Give It Time To respond
			Threading.Thread.Sleep(40)
			Do While Date.Now < dtTimeOutTime
				If Portopen(objPagerTypesRec) Then

					Select Case objPagerTypesRec.m_eCommsType

						Case cPagerTypes.ePagerCommsType.ComPort
							Try
								' A serial read that hits the 2000 ms ReadTimeout throws; it is
								' treated as no byte and the loop retries until its own deadline.
								iRead = m_objSerialPort.Read(cBuff, 0, 1)

							Catch ex As Exception
								iRead = -1
							End Try

						Case cPagerTypes.ePagerCommsType.Network
							' byBuff holds one byte, so at most one byte is taken per call; any
							' return other than 1 leaves the buffer unused.
							iRead = m_objSocket.ReadBytes(byBuff)
							If iRead = 1 Then
								cBuff(0) = Chr(byBuff(0))
							End If

						Case Else
							objRet.m_bError = True
							objRet.m_szError = "Comms Type Not Supported"

					End Select

					' Add Data To Output Buffer
					If iRead > 0 Then
						objRet.AddData(CByte(Asc(cBuff(0))))
						If cEndChar <> Chr(0) Then
							' cBuff has length 1, so this compares the single character just read
							' with the end character.
							If New String(cBuff) = CStr(cEndChar) Then
								objRet.PacketCompleted = True
								Exit Do
							Else
								dtTimeOutTime = Date.Now.AddSeconds(iTimeOutSeconds)
							End If
						Else
							dtTimeOutTime = Date.Now.AddSeconds(iTimeOutSeconds)
						End If
					End If

				Else
					objRet.m_bError = True
					objRet.m_szError = "Port Not Open"
					Return objRet
				End If
				If objRet.m_bError Then
					Exit Do
				End If
			Loop

			' An empty text reply is an error even when bytes arrived, so a line holding only CR
			' LF gives "No Data".
			If objRet.DataString.Length = 0 Then
				objRet.m_bError = True
				objRet.m_szError = "No Data"
			End If

			Return objRet

		End Function

		''' <summary>
		''' Worked values: station 5 gives 100000 × 5 + 700000 = 1200000; station 23 gives (9 Mod 9)
		''' × 10000 + 9 / 9 × 100000 + 10000 = 110000. The "/" is floating-point division, so other
		''' stations' results are converted back to Long.
		''' </summary>
		Private Function GenBaseAddress(ByVal lStationID As Long) As Long

			If lStationID <= 13 Then
				Return (100000 * lStationID) + 700000
			Else
				Return ((lStationID - 14) Mod 9) * 10000 + ((lStationID - 14) / 9 * 100000) + 10000
			End If

		End Function

		''' <summary>
		''' Text sent to standardCPG pagers on the socket transport; Nothing reads as empty, which
		''' selects the default message.
		''' </summary>
		Public Property PagerMessage As String
			Get
				If m_szPagerMessage Is Nothing Then
					Return String.Empty
				End If
				Return m_szPagerMessage
			End Get
			Set(ByVal value As String)
				m_szPagerMessage = value
			End Set
		End Property


		''' <summary>
		''' Releases every transport this proc may hold: closes and disposes the serial port, closes
		''' the socket and drops the web request object. Each part is skipped when it is Nothing, so
		''' it can run after a failed or partial open.
		''' </summary>
		Private Sub ClosePort()


			If m_objSerialPort IsNot Nothing Then
				m_objSerialPort.Close()
				m_objSerialPort.Dispose()
				m_objSerialPort = Nothing
			End If

			If m_objSocket IsNot Nothing Then
				m_objSocket.Close()
				m_objSocket = Nothing
			End If

			If m_objWebRequest IsNot Nothing Then
				m_objWebRequest = Nothing
			End If

		End Sub

		''' <summary>
		''' Prepares the transport named by the pager type and reports failure through bError and
		''' szError. Each serial setting is applied only while no error is recorded, so the first
		''' failure's message is kept; an error already passed in also stops the serial setup.
		''' </summary>
		Private Sub OpenPort(ByRef bError As Boolean, ByRef szError As String, ByVal objPagerTypesRec As cPagerTypes.cPagerTypesRec)

			Dim objRemote As cIRCFile.cTerminalRec

			If objPagerTypesRec IsNot Nothing Then

				Select Case objPagerTypesRec.m_eCommsType

					Case cPagerTypes.ePagerCommsType.ComPort

						If objPagerTypesRec.m_iAttachedToDevice > 0 Then

							' Only a port attached to this ECR is opened here. For a remote
							' terminal nothing is opened and no error is set, so a later Portopen
							' returns False and a page reports "Port Not Open".
							If objPagerTypesRec.m_iAttachedToDevice = m_objThisEcr.EcrNo Then
								' Comm Port attached to this machine
								If objPagerTypesRec.m_iComPort > 0 Then

									If m_objSerialPort Is Nothing Then
										m_objSerialPort = New IO.Ports.SerialPort
									End If

									If Not bError Then
										Try
											m_objSerialPort.PortName = "COM" & objPagerTypesRec.m_iComPort
										Catch ex As Exception
											bError = True
											szError = "Com Setup Error: " & ex.Message
										End Try
									End If

									If Not bError Then
										Try
											m_objSerialPort.BaudRate = objPagerTypesRec.m_iBaudRate
										Catch ex As Exception
											bError = True
											szError = "Com Setup Error: " & ex.Message
										End Try

									End If

									If Not bError Then
										Try
											m_objSerialPort.Parity = objPagerTypesRec.m_eParity
										Catch ex As Exception
											bError = True
											szError = "Com Setup Error: " & ex.Message
										End Try
									End If

									If Not bError Then
										Try
											m_objSerialPort.StopBits = objPagerTypesRec.m_eStopBits
										Catch ex As Exception
											bError = True
											szError = "Com Setup Error: " & ex.Message
										End Try
									End If

									If Not bError Then
										Try
											m_objSerialPort.DataBits = objPagerTypesRec.m_iDataBits
										Catch ex As Exception
											bError = True
											szError = "Com Setup Error: " & ex.Message
										End Try
									End If

									If Not bError Then
										Try

											m_objSerialPort.Handshake = m_objSerialPort.Handshake
										Catch ex As Exception
											bError = True
											szError = "Com Setup Error: " & ex.Message
										End Try
									End If

									' Reads and writes give up after 2000 ms, which lets GetReply
									' keep looping towards its own deadline instead of blocking.
									If Not bError Then
										m_objSerialPort.WriteTimeout = 2000
										m_objSerialPort.ReadTimeout = 2000
									End If

									If Not bError Then
										Try
											m_objSerialPort.Open()
											If m_objSerialPort.IsOpen Then
												bError = False
											Else
												bError = True
												szError = "Failed To Open Com Port " & objPagerTypesRec.m_iComPort
											End If
										Catch ex As Exception
											bError = True
											szError = "Failed To Open Com Port " & objPagerTypesRec.m_iComPort & ": " & ex.Message
										End Try
									End If
								Else
									bError = True
									szError = "No Com Port Configured"
								End If
							Else
								objRemote = cIRCFile.FindTerminal(objPagerTypesRec.m_iAttachedToDevice, m_objThisEcr)
								If objRemote IsNot Nothing Then
									' Pager Attached To remote Terminal
								Else
									bError = True
									szError = "Remote KV " & objPagerTypesRec.m_iAttachedToDevice & " Not Found"
								End If
							End If
						Else
							bError = True
							szError = "Not Attached To Any KV"
						End If

					Case cPagerTypes.ePagerCommsType.Network

						If objPagerTypesRec.ipAddress.Length > 0 Then
							Select Case objPagerTypesRec.m_eDeviceType
								' CloudGuest makes no connection yet: it only creates the web
								' request object with a 5 second timeout, so Portopen is True even
								' when the server cannot be reached.
								Case cPagerTypes.ePagerDeviceType.CloudGuest
									If m_objWebRequest Is Nothing Then
										m_objWebRequest = New cWebRequest(m_szAppPath, m_szVersionString)
									End If
									m_objWebRequest.TimeOutSeconds = 5

								Case Else
									If m_objSocket Is Nothing Then
										m_objSocket = New cSocket
									End If
									If Not bError Then
										m_objSocket.TimeOutSeconds = 5
										' Other network types connect a socket to port 3700 with a
										' 5 second timeout.
										If m_objSocket.Connect(objPagerTypesRec.ipAddress, 3700) Then
											bError = False
										Else
											bError = True
											szError = "Failed To Connect To " & objPagerTypesRec.ipAddress
										End If
									End If

							End Select

						Else
							bError = True
							szError = "No IP Address Configured"
						End If

					Case Else
						bError = True
						szError = "Comms Type Not Supported"

				End Select

			Else
				bError = True
				szError = "No Pager Device Type"
			End If

		End Sub

		''' <summary>
		''' Thread body of a page: looks up the pager type, waits out the delay, then opens, pages
		''' and closes under the shared page lock. PageComplete is raised on every path, including a
		''' cancel, a missing pager type and a device type of 0 or less, which returns no error.
		''' </summary>
		Private Sub PageDeviceProc()

			Dim objTypes As cPagerTypes
			Dim objPagerTypesRec As cPagerTypes.cPagerTypesRec

			Dim dtSendTime As Date
			Dim dtTimeOutTime As Date
			Dim objLock As Object

			objTypes = New cPagerTypes()

			If m_objPageDevice.PagerDeviceType > 0 Then

				objPagerTypesRec = objTypes.FindCache(m_objPageDevice.PagerDeviceType)
				If objPagerTypesRec IsNot Nothing Then

					If m_iDelaySeconds > 0 Then

						dtSendTime = Date.Now
						dtTimeOutTime = dtSendTime.AddSeconds(m_iDelaySeconds)
						' The delay is counted in one-second sleeps with a cancel check after
						' each, so a 5 second delay takes about five passes and a cancel takes
						' effect within about a second.
						Do While Date.Now < dtTimeOutTime
							Threading.Thread.Sleep(1000)
							If m_bCancel Then
								Exit Do
							End If
						Loop

					End If

					' A cancel only counts before the lock is taken; once inside, the page runs to
					' the end.
					If Not m_bCancel Then

						objLock = m_objPageLock
						SyncLock objLock

							' Get Page Lock Here
							OpenPort(m_objPagerResult.m_bError, m_objPagerResult.m_szError, objPagerTypesRec)

							' DoPageDeviceComms is skipped when OpenPort failed, but ClosePort
							' still releases anything part-opened.
							If Not m_objPagerResult.m_bError Then
								DoPageDeviceComms(m_objPagerResult, m_objPageDevice, objPagerTypesRec)
							End If
							' Free Up Page Lock

							ClosePort()

						End SyncLock

					End If

				Else
					m_objPagerResult.m_bError = True
					m_objPagerResult.m_szError = "Pager Type " & m_objPageDevice.PagerDeviceType & " Not Found"
				End If

			End If

			RaiseEvent PageComplete(Me)

		End Sub

		''' <summary>
		''' Read only by the delay loop and by the check before the page lock.
		''' </summary>
		Public Sub CancelPage()
			m_bCancel = True
		End Sub

		''' <summary>
		''' Gives each proc a fresh GUID, used as the session key and returned to the caller.
		''' objPageDevice is Nothing for the calls that only use a pager type record.
		''' </summary>
		Public Sub New(ByVal objPageDevice As cPagers.cPagersRec, ByVal objThisKV As cECRRec, ByVal iDelaySeconds As Integer, ByVal szAppPath As String, ByVal szVersionString As String)
			MyBase.New()

			m_objPageDevice = objPageDevice
			m_objThisEcr = objThisKV
			m_iDelaySeconds = iDelaySeconds
			m_szAppPath = szAppPath
			m_szVersionString = szVersionString
			m_objPagerResult.m_szSessionGUID = Guid.NewGuid.ToString()

		End Sub


	End Class

End Class
