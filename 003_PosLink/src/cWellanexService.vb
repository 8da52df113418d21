' Wraps a SOAP client for a hotel room-charging web service used by the point of sale: it
' authenticates to get a token, verifies a room number, and posts a ticket charge against a
' reservation. Each request method first calls SetupService, which creates the client once and
' reapplies the URL, timeout, proxy, keep-alive and chunking settings that the constructor stores
' in the base class. The token returned by GetWellanexToken is passed into GetRoomDetails and
' PostToRoom. Exceptions from service calls are caught and passed to HandleException, so those
' methods return Nothing instead. Dispose releases the client.
Imports EposDatabase

Public Class cWellanexService
	Inherits cSoapServiceBase
	Implements IDisposable

	''' <summary>
	''' Created lazily by SetupService and reused across calls until CloseService clears it.
	''' </summary>
	Private m_objService As SoapApis.SoapApis.cWellanexSoapRequests = Nothing
	Private m_objThisEcr As EposDatabase.cECRRec = Nothing

	''' <summary>
	''' Returns a success flag and user-facing error text. ClearExceptions runs first, so the
	''' LastException text used in the error comes only from this setup attempt.
	''' </summary>
	Private Function SetupService() As cSetupServiceResult
		Dim objResult As New cSetupServiceResult

		objResult.m_bResult = True
		objResult.m_szError = String.Empty

		ClearExceptions()

		' ----------------
		' Setup Web Server
		' ----------------

		If (m_objService Is Nothing) Then
			Try
				m_objService = New SoapApis.SoapApis.cWellanexSoapRequests
			Catch ex As Exception
				LastException = ex.Message
				objResult.m_bResult = False
			End Try
		End If

		If (m_objService IsNot Nothing) Then

			' A URL of five characters or fewer is treated as not configured, and setup fails.
			If (URL.Length > 5) Then

				' Rooms Web Service URL
				Try
					m_objService.Url = URL
				Catch ex As Exception
					LastException = ex.Message
					objResult.m_bResult = False
				End Try

				' Timeout, proxy, keep-alive and chunking are applied only after the URL was set
				' without error. They are reapplied on every call, so settings changed in the base
				' class take effect on the reused client.
				If (objResult.m_bResult) Then

					' v1.3.35
					m_objService.Timeout = (WebServiceTimeout * 1000)

					' Set proxy
					Dim objGetProxyResult As cProxy.cGetProxyResult = cProxy.GetProxy(m_objThisEcr)
					' If no proxy is available, the client keeps whatever proxy it already had.
					If (objGetProxyResult.m_bOK) Then
						m_objService.Proxy = objGetProxyResult.m_objProxy
					End If

					m_objService.KeepAliveService = Me.KeepAliveService

					' Inform the web server that the request should be chunked into smaller packets rather than
					' being sent as one large packet
					m_objService.SendChunked = Me.SendChunked

				End If

			Else

				LastException = "Invalid WebService URL Setup"
				objResult.m_bResult = False

			End If

		End If

		' --------
		' Complete
		' --------

		If (Not objResult.m_bResult) Then
			objResult.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") & vbNewLine & LastException
		End If

		Return objResult

	End Function

	''' <summary>
	''' The credentials request is always built, but it is sent only when setup succeeds. The method
	''' returns Nothing when setup fails or the call throws.
	''' </summary>
	Function GetWellanexToken() As SoapApis.WellanexWebServices.AuthenticateResult

		Dim objWellanexToken As SoapApis.WellanexWebServices.AuthenticateRequest
		Dim objWellanexResult As SoapApis.WellanexWebServices.AuthenticateResult = Nothing


		' Setup service
		Dim objSetup As cSetupServiceResult = SetupService()

		objWellanexToken = New SoapApis.WellanexWebServices.AuthenticateRequest()
		objWellanexToken.UserName = UserName
		objWellanexToken.PassWord = Password

		' Send Request
		If (objSetup.m_bResult) Then

			Try
				objWellanexResult = m_objService.Authenticate(objWellanexToken)
			Catch ex As Exception
				HandleException(ex, cLog.eLogCodes.LicenseServerException)
			End Try


		End If

		Return objWellanexResult

	End Function

	Function PostToRoom(ByVal szToken As String, ByVal szReservationNumber As String, ByVal szSiteCode As String, ByVal dtBusDate As Date, ByRef objClerk As EposDatabase.cClerkRec, lNextNo As Long, arrItems() As SoapApis.WellanexWebServices.TicketDetail, iCovers As Integer, lTableNo As Long) As SoapApis.WellanexWebServices.ChargeRoomResult
        Dim objRequest As New SoapApis.WellanexWebServices.ChargeRoomRequest
        Dim objResult As SoapApis.WellanexWebServices.ChargeRoomResult = Nothing
        Dim szTicketNumber As String = String.Empty
        ' The ticket number is built from the terminal's business date, not from dtBusDate,
        ' followed by the zero-padded ECR number and then lNextNo unpadded. For example, month 3
        ' and day 5 give "0305", ECR 7 gives "007", and next number 42 adds "42", all after the
        ' four-digit year.
        szTicketNumber = m_objThisEcr.BusinessDate.Year & m_objThisEcr.BusinessDate.Month.ToString.PadLeft(2, "0"c) & m_objThisEcr.BusinessDate.Day.ToString.PadLeft(2, "0"c)
        szTicketNumber += m_objThisEcr.EcrNo.ToString.PadLeft(3, "0"c)
        szTicketNumber &= lNextNo
        Dim objAuth As New SoapApis.WellanexWebServices.Authentication
        objAuth.Token = szToken
        objRequest.ReservationNumber = szReservationNumber
        objRequest.TicketNumber = szTicketNumber
        objRequest.IsVoid = False
        ' The Specified flags make the XML serializer emit the value-type fields. Without them,
        ' IsVoid and PosDate would be left out of the request.
        objRequest.IsVoidSpecified = True
        objRequest.RevenueCenter = LocationCode
        ' Covers and table number are sent only when positive. Otherwise they are left unset in
        ' the request.
        If iCovers > 0 Then
            objRequest.Covers = CStr(iCovers)
        End If
        If lTableNo > 0 Then
            objRequest.TableNumber = CStr(lTableNo)
        End If

        objRequest.PosDate = dtBusDate
        objRequest.PosDateSpecified = True
        objRequest.Waiter = objClerk.Description
        objRequest.TicketDetails = arrItems
        ' Setup runs after the request is built. If setup fails, nothing is sent, and the request
        ' is still logged below whenever a client exists.
        Dim objSetup As cSetupServiceResult = SetupService()

        If objSetup.m_bResult Then
            Try
                objResult = m_objService.ChargeRoom(objAuth, objRequest)
            Catch ex As Exception
                HandleException(ex, cLog.eLogCodes.LicenseServerException)
            End Try
        End If

        ' When no result comes back from a created service, the request XML is written to the room log.
        If objResult Is Nothing AndAlso m_objService IsNot Nothing Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ROOM_LOG, m_objService.GetRequestXml)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Verifies a room by its room number using the given token. Returns Nothing when setup fails
    ''' or the call throws.
    ''' </summary>
    Function GetRoomDetails(ByVal szToken As String, ByVal szRoomNo As String) As SoapApis.WellanexWebServices.VerifyRoomResult
		Dim objRoomVerification As New SoapApis.WellanexWebServices.VerifyRoomRequest
		Dim objResult As SoapApis.WellanexWebServices.VerifyRoomResult = Nothing

		' Setup service
		Dim objSetup As cSetupServiceResult = SetupService()

		If (objSetup.m_bResult) Then

			Dim objAuth As New SoapApis.WellanexWebServices.Authentication
			objAuth.Token = szToken

			objRoomVerification = New SoapApis.WellanexWebServices.VerifyRoomRequest
			objRoomVerification.VerifyType = SoapApis.WellanexWebServices.VerifyType.RoomNumber
			objRoomVerification.VerifyTypeSpecified = True
			objRoomVerification.VerifyValue = szRoomNo

			Try
				objResult = m_objService.VerifyRoom(objAuth, objRoomVerification)
			Catch ex As Exception
				HandleException(ex, CType(6154, cLog.eLogCodes))
			End Try

		End If

		Return objResult

	End Function

	''' <summary>
	''' Clearing the field after disposing means a later SetupService would build a fresh client.
	''' </summary>
	Private Sub CloseService()
		If (m_objService IsNot Nothing) Then
			m_objService.Dispose()
			m_objService = Nothing
		End If

	End Sub


	Private m_bdisposedValue As Boolean = False        ' To detect redundant calls
	' IDisposable
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' The flag makes repeated Dispose calls close the service only once. The disposing
		' argument is not consulted.
		If Not Me.m_bdisposedValue Then
			CloseService()

		End If
		Me.m_bdisposedValue = True
	End Sub

#Region " IDisposable Support "
	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

	''' <summary>
	''' Stores configuration in base-class properties for SetupService to read. The keep-alive
	''' setting is the inverse of the disable flag.
	''' </summary>
	Sub New(objThisEcr As EposDatabase.cECRRec, szAppPath As String, _
	 szWebServiceURL As String, _
	 iRoomsWebServiceTimeout As Integer, _
	 bDisableKeepAliveOnWebServices As Boolean, _
	 bSendDataInChunksOnWebServices As Boolean, szUserName As String, szPassword As String, szRoomsSiteID As String, szLocationCode As String)

		' The ECR record is used for the proxy lookup and for building ticket numbers in
		' PostToRoom.
		m_objThisEcr = objThisEcr
		' Setup log Id for logging
		m_eLogId = cLog.eLogType.ROOM_LOG

		Me.AppPath = szAppPath

		' Setup Url
		Me.URL = szWebServiceURL

		Me.WebServiceTimeout = iRoomsWebServiceTimeout
		Me.SendChunked = bSendDataInChunksOnWebServices
		Me.UserName = szUserName
		Me.Password = szPassword
		Me.LocationCode = szLocationCode


		' Keep alive service
		Me.KeepAliveService = Not bDisableKeepAliveOnWebServices

	End Sub
End Class
