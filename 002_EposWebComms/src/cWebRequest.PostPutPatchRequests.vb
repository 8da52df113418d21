' Sends POST, PUT and PATCH requests whose string body is encoded as UTF-8 and passed to
' InitWebRequest as a byte array. While m_objWebRequest is set, SendDataStream, HandleResponse,
' HandleResponseStream and HandleResponseHeaders run in that order, and CloseChannels,
' DecodeXMLError and GetDuration follow. The status code and the Location header then decide
' whether to resend on a 301, with the redirect count carried in iRedirects. Only DoPostRequest
' accepts a Nothing body.
Imports System.Net
Imports System.Text
Imports EposDatabase

Partial Public Class cWebRequest

    ''' <summary>
    ''' The body is UTF-8 encoded. Nothing means no body and no ContentLength. Timing starts after
    ''' encoding, whereas DoGETRequest starts timing on entry. A 301 resends the same body to the
    ''' new Location, for as many redirects in a row as the request's MaximumAutomaticRedirections.
    ''' </summary>
    Public Function DoPostRequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, ByVal szDataToPost As String, ByVal szContentType As String, Optional ByVal szAccept As String = "", Optional ByVal iRedirects As Integer = 0) As cWebRequestResult

        Dim objRet As New cWebRequestResult
        Dim objResp As System.Net.HttpWebResponse = Nothing
        ' Stays Nothing when szDataToPost is Nothing, and that Nothing is what InitWebRequest and
        ' SendDataStream receive.
        Dim byteArray As Byte() = Nothing

        objRet.m_szError = String.Empty
        objRet.m_szData = String.Empty
        objRet.m_objHeaders = objHeaderInfo
        objRet.m_szMethodUsed = "POST"
        objRet.m_szURLUsed = sURL
        ' Records the string exactly as given, Nothing included, rather than the encoded bytes.
        objRet.m_szDataToPostUsed = szDataToPost
        objRet.m_szContentTypeUsed = szContentType
        objRet.m_szAccecptUsed = szAccept

        If szDataToPost Is Nothing = False Then
            ' ContentLength uses the byte count, not the character count: "é" is one character but
            ' two bytes.
            byteArray = System.Text.Encoding.UTF8.GetBytes(szDataToPost)
        End If

        Dim dtm As DateTime = DateTime.Now

        Me.InitWebRequest(sURL, szAccept, szContentType, objHeaderInfo, byteArray, "POST", objRet)

        If Me.m_objWebRequest Is Nothing = False Then
            ' The body must be written before HandleResponse asks for the response.
            Me.SendDataStream(byteArray, objRet)
            Me.HandleResponse(objResp, objRet)
            ' HandleResponseStream sets m_iStatusCode for a successful response, and
            ' HandleResponseHeaders fills m_objResponseHeaders. The 301 check below reads both. On
            ' an HTTP error response, HandleResponse sets the status code instead.
            Me.HandleResponseStream(objResp, objRet)
            Me.HandleResponseHeaders(objResp, objRet)
        End If

        Me.CloseChannels(objResp)

        Me.DecodeXMLError(objRet)

        objRet.m_dSeconds = Me.GetDuration(dtm)

        ' A 301 that came through the error path of HandleResponse has no response headers, so it
        ' is returned with that error unchanged.
        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently Then
            If objRet.m_objResponseHeaders Is Nothing = False Then
                Dim objVal As cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")

                If objVal Is Nothing = False Then
                    ' Example: with a limit of 3 and a server that keeps answering 301, the calls
                    ' with iRedirects 0, 1 and 2 resend, and the fourth call ends here with the
                    ' error.
                    If iRedirects < m_objWebRequest.MaximumAutomaticRedirections Then
                        ' The original string is passed on and encoded again by the recursive
                        ' call, whose result replaces this one.
                        objRet = Me.DoPostRequest(objVal.HeaderValue, objHeaderInfo, szDataToPost, szContentType, szAccept, iRedirects + 1)
                    Else
                        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                        objRet.m_szError = "Too many automatic redirections were attempted."
                    End If
                Else
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "URL Moved But No Location"
                End If
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' szDataToPost must not be Nothing, because Encoding.GetBytes throws on Nothing. Otherwise
    ''' follows the DoPostRequest sequence with PUT.
    ''' </summary>
    Public Function DoPUTRequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, ByVal szDataToPost As String, ByVal szContentType As String, ByVal szAccept As String, Optional ByVal iRedirects As Integer = 0) As cWebRequestResult

        Dim objRet As New cWebRequestResult
        Dim objResp As System.Net.HttpWebResponse = Nothing
        ' This exception is not caught here. It reaches the caller before any result exists,
        ' instead of becoming an eError result.
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(szDataToPost)
        ' As in DoPostRequest, timing starts after encoding, but here it also starts before the
        ' result fields are filled.
        Dim dtm As DateTime = DateTime.Now

        objRet.m_szData = String.Empty
        objRet.m_szError = String.Empty
        objRet.m_objHeaders = objHeaderInfo
        objRet.m_szMethodUsed = "PUT"
        objRet.m_szURLUsed = sURL
        objRet.m_szDataToPostUsed = szDataToPost
        objRet.m_szContentTypeUsed = szContentType
        objRet.m_szAccecptUsed = szAccept

        Me.InitWebRequest(sURL, szAccept, szContentType, objHeaderInfo, byteArray, "PUT", objRet)

        If Me.m_objWebRequest Is Nothing = False Then
            ' Same order as DoPostRequest: the body is sent first, then the response, its body
            ' text and its headers are read.
            Me.SendDataStream(byteArray, objRet)
            Me.HandleResponse(objResp, objRet)
            Me.HandleResponseStream(objResp, objRet)
            Me.HandleResponseHeaders(objResp, objRet)
        End If

        Me.CloseChannels(objResp)

        Me.DecodeXMLError(objRet)

        objRet.m_dSeconds = Me.GetDuration(dtm)

        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently Then
            If objRet.m_objResponseHeaders Is Nothing = False Then
                Dim objVal As cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")

                If objVal Is Nothing = False Then
                    If iRedirects < m_objWebRequest.MaximumAutomaticRedirections Then
                        ' Resends the PUT with the same body, content type and accept values to
                        ' the new Location.
                        objRet = Me.DoPUTRequest(objVal.HeaderValue, objHeaderInfo, szDataToPost, szContentType, szAccept, iRedirects + 1)
                    Else
                        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                        objRet.m_szError = "Too many automatic redirections were attempted."
                    End If
                Else
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "URL Moved But No Location"
                End If
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' szDataToPost must not be Nothing, because Encoding.GetBytes throws on Nothing. Otherwise
    ''' follows the DoPostRequest sequence with PATCH.
    ''' </summary>
    Public Function DoPATCHRequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, ByVal szDataToPost As String, ByVal szContentType As String, ByVal szAccept As String, Optional ByVal iRedirects As Integer = 0) As cWebRequestResult

        Dim objRet As New cWebRequestResult
        Dim objResp As System.Net.HttpWebResponse = Nothing
        ' As in DoPUTRequest, a Nothing body throws out of this method before any result exists.
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(szDataToPost)
        Dim dtm As DateTime = DateTime.Now

        objRet.m_szData = String.Empty
        objRet.m_szError = String.Empty
        objRet.m_objHeaders = objHeaderInfo
        objRet.m_szMethodUsed = "PATCH"
        objRet.m_szURLUsed = sURL
        objRet.m_szDataToPostUsed = szDataToPost
        objRet.m_szContentTypeUsed = szContentType
        objRet.m_szAccecptUsed = szAccept

        Me.InitWebRequest(sURL, szAccept, szContentType, objHeaderInfo, byteArray, "PATCH", objRet)

        If Me.m_objWebRequest Is Nothing = False Then
            ' An empty string gives a zero-length byte array here, not Nothing.
            Me.SendDataStream(byteArray, objRet)
            Me.HandleResponse(objResp, objRet)
            Me.HandleResponseStream(objResp, objRet)
            Me.HandleResponseHeaders(objResp, objRet)
        End If

        Me.CloseChannels(objResp)

        Me.DecodeXMLError(objRet)

        objRet.m_dSeconds = Me.GetDuration(dtm)

        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently Then
            If objRet.m_objResponseHeaders Is Nothing = False Then
                Dim objVal As cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")

                If objVal Is Nothing = False Then
                    If iRedirects < m_objWebRequest.MaximumAutomaticRedirections Then
                        ' Resends the PATCH with the same body, content type and accept values to
                        ' the new Location.
                        objRet = Me.DoPATCHRequest(objVal.HeaderValue, objHeaderInfo, szDataToPost, szContentType, szAccept, iRedirects + 1)
                    Else
                        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                        objRet.m_szError = "Too many automatic redirections were attempted."
                    End If
                Else
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "URL Moved But No Location"
                End If
            End If
        End If

        Return objRet
    End Function

End Class
