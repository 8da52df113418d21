' Sends item availability updates for one company and location to a web endpoint as a signed JWT
' posted as plain text. The constructor stores the endpoint, secret and identifiers and configures
' one shared cWebRequest. ItemAvailability builds the token from the stored codes and the caller's
' item lists, then either hands it to a caller-supplied request object or posts it at once.
' MakeURL builds the endpoint address, and DecodeError shortens a failed response into the
' result's message.
Imports EposWebComms.cWebRequest
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog

Public Class cMenuManagerRequests
    Implements IDisposable

    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    Private m_szSecret As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szCompanyCode As String
    Private m_szVersionString As String = String.Empty
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing


    ''' <summary>
    ''' Outcome of ItemAvailability; m_bError False with an empty m_szError means the post succeeded
    ''' or was only prepared, not sent.
    ''' </summary>
    Public Class cItemAvailabilityResult
        Public m_bError As Boolean
        Public m_szError As String = ""
    End Class

    ''' <summary>
    ''' Reads the error text as JSON and returns its "title" value when that is non-empty, otherwise
    ''' the text unchanged, so plain non-JSON errors pass through as they are.
    ''' </summary>
    Private Function DecodeError(ByRef szErr As String) As String
        Dim szReturn As String = szErr

        Dim srEPSReturn As New EposDatabase.cSimpleJSONRead(szErr)
        If (srEPSReturn.GetString("title").Length > 0) Then
            szReturn = srEPSReturn.GetString("title")
        End If
        Return szReturn
    End Function

    ''' <summary>
    ''' The claims object holds companyCode, locationCode, both item arrays and exp; a null list
    ''' still produces an empty JSON array because the brackets are written either way.
    ''' </summary>
    Public Function ItemAvailability(ByVal arrAvailable As ArrayList, ByVal arrUnavailable As ArrayList, ByVal objReq As cURLSender.cSendRequest) As cItemAvailabilityResult
        Dim szURL As String = MakeURL("ItemAvailability")

        Dim objResults As EposWebComms.cWebRequest.cWebRequestResult
        Dim objFinalResults As New cItemAvailabilityResult()

        Dim arrHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        Dim szJWT = String.Empty
        Dim l_d As Long
        ' exp is Unix seconds 4.5 minutes ahead, so a token built at 1,700,000,000 carries exp
        ' 1,700,000,270 and can be refused by the receiver after that.
        Dim Begin As Date = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        Dim diff As TimeSpan = Date.UtcNow.AddMinutes(4.5) - Begin
        l_d = CLng(diff.TotalSeconds)


        Dim xx As String = ""
        xx += "{"
        xx += AddJSONField("alg", "HS256", True, True)
        xx += AddJSONField("typ", "JWT", True, False)
        xx += "}"

        szJWT += "{"
        szJWT += AddJSONField("companyCode", m_szCompanyCode, True, True)
        szJWT += AddJSONField("locationCode", m_szLocation, True, True)
        szJWT += AddJSONField("available", "[", False, False)
        Dim sig As String
        Dim res As String
        If arrAvailable IsNot Nothing Then
            For iCount As Integer = 0 To arrAvailable.Count - 1
                ' Each entry is written with ToString and no quoting or escaping, so items must
                ' already be valid JSON values such as numbers or quoted strings.
                szJWT += arrAvailable(iCount).ToString()
                If iCount <> (arrAvailable.Count - 1) Then
                    szJWT += ","
                End If
            Next
        End If
        szJWT += "],"
        szJWT += AddJSONField("unavailable", "[", False, False)
        If arrUnavailable IsNot Nothing Then
            For iCount As Integer = 0 To arrUnavailable.Count - 1
                szJWT += arrUnavailable(iCount).ToString()
                If iCount <> (arrUnavailable.Count - 1) Then
                    szJWT += ","
                End If
            Next
        End If

        szJWT += "],"
        szJWT += AddJSONField("exp", CStr(l_d), False, False)
        szJWT += "}"
        ' The signature covers the base64url header and payload joined by a dot, and the compact
        ' token adds it as the third dot-separated part.
        sig = HMACSHA256(Base64UrlEncode(xx) + "." + Base64UrlEncode(szJWT), m_szSecret)
        res = Base64UrlEncode(xx) + "." + Base64UrlEncode(szJWT) + "." + sig
        ' With objReq supplied, nothing is sent or logged here and the returned result always
        ' reports no error.
        If objReq IsNot Nothing Then
            objReq.m_arrHeaders = arrHeaders
            objReq.m_eMethod = cURLSender.cSendRequest.enumMethod.ePost
            objReq.m_szContentType = "text/plain"
            objReq.m_szData = res
            objReq.m_szURL = szURL
        Else
            Log(m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "POST Call: " + szURL)
            Log(m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "PayLoad: " + res)
            objResults = m_objWebRequests.DoPostRequest(szURL, arrHeaders, res, "text/plain", "")
            If (objResults.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError) Then
                Log(m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "Response OK: " + objResults.m_szData + " Time: " + CStr(objResults.m_dSeconds) + " Status: " + CStr(CInt(objResults.m_iStatusCode)))
                objFinalResults.m_bError = False
                objFinalResults.m_szError = ""
            Else
                Log(m_szAppPath, EposDatabase.cLog.eLogType.PosLink, "Response Error: " + objResults.m_szError + " Time: " + CStr(objResults.m_dSeconds) + " Status: " + CStr(CInt(objResults.m_iStatusCode)))
                objFinalResults.m_bError = True
                ' The error text from the web layer is reduced to its JSON title when it has one.
                objFinalResults.m_szError = DecodeError(objResults.m_szError)
            End If
        End If

        Return objFinalResults

    End Function

    ''' <summary>
    ''' Adds szPart to the base URL, inserting a slash only when missing; a base of "abc" gives
    ''' "abc/ItemAvailability". An empty base URL is returned empty, with no path added.
    ''' </summary>
    Private Function MakeURL(ByVal szPart As String) As String
        Dim szURL As String = m_szBaseURL
        If (szURL.Length > 0) Then
            If Not szURL.EndsWith("/") Then
                szURL += "/"
            End If
            szURL += szPart
        End If

        Return szURL

    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        ' No resources are released; the flag only records that Dispose has run.
        Me.disposedValue = True
    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal szSecret As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersionString As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = szURL
        m_szSecret = szSecret
        m_iTimeOut = iTimeout
        m_szLocation = szLocation
        m_szCompanyCode = szCompanyCode
        m_szVersionString = szVersionString

        ' This single helper is configured once and reused by every post; objThisEcr must be
        ' non-null because its EcrNo becomes the terminal.
        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.MinTimeout = 30
    End Sub

End Class
