' Sends a menu export as JSON to a remote ordering web service by POST, or writes it to a file
' when the configured base does not contain "http". The constructor sets up one cWebRequest
' carrying location, terminal, company code and timeout. ExportMenu builds the endpoint with
' MakeURL and the headers with MakeRequestHeaders, and on a transport failure turns the reply into
' a short message through DecodeError.
Imports Newtonsoft.Json
Public Class cOrderGenieRequests
    Implements IDisposable
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    Private m_szVersion As String
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szAPIKey As String
    Private m_szCompanyCode As String
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
    Private m_eLogType As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.OrderGenie
    
    ''' <summary>
    ''' Set by the first Dispose call; no other state is released.
    ''' </summary>
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then

        End If
        Me.disposedValue = True
    End Sub
    ''' <summary>
    ''' Tries each source in order, and the first non-empty one wins: errors.message, then top-level
    ''' error, then the first entry of the vouchers.error array, then an HTML h1 with the
    ''' exception-message class, then any h1, then title. If all are empty, the raw text is returned
    ''' unchanged. For example, the voucher sample yields "Sorry voucher number 24 was not found".
    ''' </summary>
    Private Function DecodeError(ByVal szJSON As String) As String
        ' Normally is like this (if it is actually JSON)
        '{"errors":{"message":["The value s\u0027pricing\u0027 is required."]}}
        'Can be something else (if 404 maybe)
        'if vouchers {"vouchers":{"error":["Sorry voucher number 24 was not found"]}}

        Dim fldResponse As New EposDatabase.cSimpleJSONRead(szJSON)
        Dim fld As EposDatabase.cSimpleJSONRead.cFieldRec
        Dim szStr As String = String.Empty
        Dim szFullStr As String = String.Empty

        fld = fldResponse.GetValue("errors.message")
        If Not (fld Is Nothing) Then
            szStr = fld.StringValue
        End If
        If szStr.Length = 0 Then
            fld = fldResponse.GetValue("error")
            If Not (fld Is Nothing) Then
                szStr = fld.StringValue
            End If
        End If
        If szStr.Length = 0 Then
            fld = fldResponse.GetValue("vouchers.error")
            If ((Not fld Is Nothing)) AndAlso ((Not fld.m_arrArrayVals Is Nothing)) AndAlso ((fld.m_arrArrayVals.Count >= 1)) Then
                szStr = CStr(fld.m_arrArrayVals(0))
            End If

        End If
        If szStr.Length = 0 Then
            Dim szVal As String = EposDatabase.cUtilities.GetXMLValue(szJSON, "h1 class=""break-long-words exception-message""")
            If szVal.Length > 0 Then
                szStr = szVal
            Else

                Dim szVal2 As String = EposDatabase.cUtilities.GetXMLValue(szJSON, "h1")
                If szVal2.Length > 0 Then
                    szStr = szVal2
                End If

            End If
        End If
        If szStr.Length = 0 Then
            'If theres a Title use that
            Dim szVal As String = EposDatabase.cUtilities.GetXMLValue(szJSON, "title")
            If szVal.Length > 0 Then
                szStr = szVal
            End If
        End If


        If szStr.Length = 0 Then szStr = szJSON

        Return szStr


    End Function
    Public Class cExportMenuResult
        Public m_bError As Boolean
        Public m_szError As String = ""
    End Class
    ''' <summary>
    ''' A base containing "http" anywhere, in any case, is posted to "&lt;base&gt;/ExportMenus". Any
    ''' other non-empty base is treated as a file path and the data is written there. An empty base
    ''' is reported as "No URL Configured".
    ''' </summary>
    Public Function ExportMenu(ByVal szData As String) As cExportMenuResult

        Dim ret As New cExportMenuResult


        EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "In ExportMenu For: " & m_szBaseURL)
        If Not String.IsNullOrEmpty(m_szBaseURL) Then
            If m_szBaseURL.ToLower.IndexOf("http") > -1 Then


                Dim requestHeaders As EposWebComms.cWebRequest.cHeaderInfo = MakeRequestHeaders()
                Dim objReq As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(MakeURL("ExportMenus"), requestHeaders, szData, "application/json; charset=utf-8", "application/json; charset=utf-8")

                ' Transport failures are decoded through DecodeError. On a successful transport, a
                ' JSON reply whose error field is true is still a failure, and its message field
                ' becomes the error text.
                If objReq.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    ret.m_bError = True
                    ret.m_szError = DecodeError(objReq.m_szError)
                Else
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogType, "In ExportMenu Got: " & objReq.m_szData)
                    Dim fldresponse As EposDatabase.cSimpleJSONRead = New EposDatabase.cSimpleJSONRead(objReq.m_szData)

                    If fldresponse.GetBool("error") Then
                        ret.m_bError = True
                        ret.m_szError = fldresponse.GetString("message")
                    End If
                End If

            Else
                ret.m_bError = Not EposDatabase.cUtilities.WriteToFile(m_szBaseURL, szData, False)
                If ret.m_bError Then
                    ret.m_szError = "Failed To Save " & m_szBaseURL
                End If

            End If
        Else
            ret.m_bError = True
            ret.m_szError = "No URL Configured"
        End If
        Return ret
    End Function

    ''' <summary>
    ''' The ApiKey header is added only when a key is set. The location header is always sent with
    ''' the trimmed location, even if that is empty.
    ''' </summary>
    Private Function MakeRequestHeaders() As EposWebComms.cWebRequest.cHeaderInfo
        Dim objRet As New EposWebComms.cWebRequest.cHeaderInfo
        If Not String.IsNullOrEmpty(m_szAPIKey) Then
            objRet.AddHeader("ApiKey", m_szAPIKey)
        End If
        objRet.AddHeader("X-Poslink-Location", m_szLocation)
        Return objRet
    End Function

    ''' <summary>
    ''' Adds a slash only when one is missing, so "base" and "base/" both give "base/ExportMenus".
    ''' </summary>
    Private Function MakeURL(ByVal szEndPoint As String) As String
        Dim szMyUrl As String = Me.m_szBaseURL
        If Not szMyUrl.EndsWith("/") Then szMyUrl &= "/"
        szMyUrl &= szEndPoint
        Return szMyUrl

    End Function

    ''' <summary>
    ''' The URL and location are trimmed here. objThisEcr must not be Nothing, because its EcrNo is
    ''' read to set the terminal.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeout As Integer, ByVal szAPIKey As String, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersion As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = Trim(szURL)
        m_iTimeOut = iTimeout
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        m_szAPIKey = szAPIKey
        m_szVersion = szVersion
        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersion)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode

    End Sub

    ''' <summary>
    ''' Runs the Dispose(True) path and then stops finalization for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
