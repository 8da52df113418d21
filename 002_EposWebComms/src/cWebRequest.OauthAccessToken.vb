' Requests an OAuth access token with the password grant. The user name and password go in a
' form-encoded POST body. The app key and secret, when both are present, go in a Basic
' Authorization header. The JSON reply yields the token and an expiry time; every failure path
' sets m_bError with a message, and the raw reply is copied to m_szData whenever a request is
' made.
Imports System.Net
Imports System.Text
Imports EposDatabase

Partial Public Class cWebRequest

    Public Function GetOauthAccessToken(ByVal szURL As String, ByVal szUserName As String, ByVal szPassword As String, ByVal szAppKey As String, ByVal szAppSecret As String) As cGetOauthAccessTokenResult

        Dim objRet As New cGetOauthAccessTokenResult

        objRet.m_szError = String.Empty
        objRet.m_szToken = String.Empty
        objRet.m_szData = String.Empty

        If szURL.Length > 0 Then

            Dim objResp As cWebRequestResult
            Dim objHeader As cHeaderInfo = Nothing

            ' With either the key or the secret empty, no Authorization header is sent at all.
            If szAppKey.Length > 0 AndAlso szAppSecret.Length > 0 Then
                objHeader = New cHeaderInfo
                objHeader.AddHeader("Authorization", "Basic " + cUtilities.BaseEncode(szAppKey + ":" + szAppSecret))
            End If

            Dim szPostData As String = "grant_type=password&username=" + cUtilities.UrlEncode2(szUserName) + "&password=" + cUtilities.UrlEncode2(szPassword)

            ' The start time is taken before the POST, so the computed expiry errs early by the
            ' time the request took. For example, expires_in 3600 gives an expiry 3600 seconds
            ' after the request began.
            Dim dtmStart As DateTime = DateTime.Now

            objResp = Me.DoPostRequest(szURL, objHeader, szPostData, "application/x-www-form-urlencoded", String.Empty)

            objRet.m_szData = objResp.m_szData

            If objResp.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then

                If objResp.m_szData.Length > 0 Then

                    Dim objJSON As New cSimpleJSONRead(objResp.m_szData)
                    Dim objField As cSimpleJSONRead.cFieldRec = objJSON.GetValue("access_token")

                    If objField Is Nothing = False Then
                        objRet.m_szToken = objField.StringValue
                    End If

                    objField = objJSON.GetValue("expires_in")

                    If objField Is Nothing = False Then
                        Dim lSeconds As Long = objField.LongValue
                        ' A missing or non-positive expires_in leaves m_dtExpireDate at the
                        ' default Date value.
                        If lSeconds > 0 Then
                            objRet.m_dtExpireDate = dtmStart.AddSeconds(lSeconds)
                        End If
                    End If

                    ' A reply that parses but has no access_token still counts as a failure.
                    If objRet.m_szToken.Length = 0 Then
                        objRet.m_bError = True
                        objRet.m_szError = cUsrTxt.Txt("No Token")
                    End If

                Else
                    objRet.m_bError = True
                    objRet.m_szError = cUsrTxt.Txt("No Response")
                End If

            Else
                objRet.m_bError = True
                objRet.m_szError = objResp.m_szError

                ' Error bodies are tried as JSON for an "error" field; when that yields nothing,
                ' the raw error text is restored.
                Dim objErrorJSON As New cSimpleJSONRead(objResp.m_szError)
                objRet.m_szError = objErrorJSON.GetString("error")

                If objRet.m_szError.Length = 0 Then
                    objRet.m_szError = objResp.m_szError
                End If
            End If

        Else
            objRet.m_bError = True
            objRet.m_szError = cUsrTxt.Txt("No URL Configured")
        End If

        Return objRet
    End Function

End Class
