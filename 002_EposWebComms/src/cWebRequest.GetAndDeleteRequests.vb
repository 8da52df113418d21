' Sends GET and DELETE requests and downloads an image, all through the class's shared request
' pipeline. InitWebRequest prepares m_objWebRequest; HandleResponse fetches the response,
' HandleResponseStream reads the body and status code, and HandleResponseHeaders copies the
' headers; CloseChannels and DecodeXMLError finish. Each call returns a new cWebRequestResult that
' records the method, URL, content type and accept values it used. A 301 makes the method call
' itself with iRedirects raised by one. GetImage runs a GET and turns the returned bytes into a
' Bitmap.
Imports System.Net
Imports System.IO
Imports EposDatabase
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class cWebRequest

    ''' <summary>
    ''' Runs InitWebRequest, HandleResponse, HandleResponseStream and HandleResponseHeaders in that
    ''' order, then closes the response and reshapes any error text. Only status 301 is followed
    ''' here.
    ''' </summary>
    Public Function DoGETRequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, ByVal szContent As String, ByVal szAccept As String, Optional ByVal iRedirects As Integer = 0) As cWebRequestResult

        Dim objRet As New cWebRequestResult
        Dim objResp As System.Net.HttpWebResponse = Nothing
        ' Timing starts on entry, so filling the result and running InitWebRequest both count
        ' towards m_dSeconds.
        Dim dtm As DateTime = DateTime.Now

        objRet.m_szError = String.Empty
        objRet.m_szData = String.Empty
        objRet.m_objHeaders = objHeaderInfo
        objRet.m_szMethodUsed = "GET"
        objRet.m_szURLUsed = sURL
        objRet.m_szDataToPostUsed = String.Empty
        objRet.m_szContentTypeUsed = szContent
        objRet.m_szAccecptUsed = szAccept

        ' The body argument is Nothing, so no data is sent, and the steps below run only if
        ' m_objWebRequest is set after this call.
        Me.InitWebRequest(sURL, szAccept, szContent, objHeaderInfo, Nothing, "GET", objRet)

        If Me.m_objWebRequest Is Nothing = False Then
            ' objResp is passed ByRef and stays Nothing when HandleResponse records an error.
            ' HandleResponseStream then returns without reading, and HandleResponseHeaders adds no
            ' headers.
            Me.HandleResponse(objResp, objRet)
            Me.HandleResponseStream(objResp, objRet)
            Me.HandleResponseHeaders(objResp, objRet)
        End If

        ' Runs even when no request was made, so objResp may still be Nothing here.
        Me.CloseChannels(objResp)

        Me.DecodeXMLError(objRet)

        objRet.m_dSeconds = Me.GetDuration(dtm)

        ' A 301 reaches this point when DisableRedirect stops HttpWebRequest from following it.
        ' The request is then repeated with the same headers, and the result of that repeat
        ' replaces this one, including its timing.
        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently Then
            ' Response headers exist only when a response object was received. A 301 without them
            ' is returned as it is, and this block sets no error.
            If objRet.m_objResponseHeaders Is Nothing = False Then
                Dim objVal As cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")

                If objVal Is Nothing = False Then
                    ' Example with a limit of 2: the calls with iRedirects 0 and 1 follow the
                    ' Location, and a 301 on the call with iRedirects 2 ends with the error below.
                    If iRedirects < m_objWebRequest.MaximumAutomaticRedirections Then
                        ' The Location value is passed on exactly as the server sent it, and the
                        ' recursive call records it as m_szURLUsed.
                        objRet = Me.DoGETRequest(objVal.HeaderValue, objHeaderInfo, szContent, szAccept, iRedirects + 1)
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
    ''' Same sequence as DoGETRequest, using the DELETE method. A 301 repeats the DELETE at the new
    ''' Location.
    ''' </summary>
    Public Function DoDELETERequest(ByVal sURL As String, ByVal objHeaderInfo As cHeaderInfo, ByVal szContent As String, ByVal szAccept As String, Optional ByVal iRedirects As Integer = 0) As cWebRequestResult

        Dim objRet As New cWebRequestResult
        Dim objResp As System.Net.HttpWebResponse = Nothing
        Dim dtm As DateTime = DateTime.Now

        objRet.m_szError = String.Empty
        objRet.m_szData = String.Empty
        objRet.m_objHeaders = objHeaderInfo
        objRet.m_szMethodUsed = "DELETE"
        objRet.m_szURLUsed = sURL
        objRet.m_szDataToPostUsed = String.Empty
        objRet.m_szContentTypeUsed = szContent
        objRet.m_szAccecptUsed = szAccept

        Me.InitWebRequest(sURL, szAccept, szContent, objHeaderInfo, Nothing, "DELETE", objRet)

        If Me.m_objWebRequest Is Nothing = False Then
            Me.HandleResponse(objResp, objRet)
            Me.HandleResponseStream(objResp, objRet)
            Me.HandleResponseHeaders(objResp, objRet)
        End If

        Me.CloseChannels(objResp)

        Me.DecodeXMLError(objRet)

        objRet.m_dSeconds = Me.GetDuration(dtm)

        ' As in DoGETRequest, the redirect count is compared with the MaximumAutomaticRedirections
        ' of the request this call made.
        If objRet.m_iStatusCode = HttpStatusCode.MovedPermanently Then
            If objRet.m_objResponseHeaders Is Nothing = False Then
                Dim objVal As cHeaderInfo.cHeaderInfoRec = objRet.m_objResponseHeaders.GetHeader("Location")

                If objVal Is Nothing = False Then
                    If iRedirects < m_objWebRequest.MaximumAutomaticRedirections Then
                        objRet = Me.DoDELETERequest(objVal.HeaderValue, objHeaderInfo, szContent, szAccept, iRedirects + 1)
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
    ''' An empty body gives m_bError with "No Data". A body that is not a readable image gives
    ''' m_objImage Nothing with m_bError left False.
    ''' </summary>
    Public Function GetImage(ByVal sURL As String) As cGetImageResult

        Dim objRet As New cGetImageResult

        ' No headers, and empty content type and accept values. Only eError is checked below, so
        ' any other result that carries a body goes on to the Bitmap step.
        Dim objResp As cWebRequestResult = DoGETRequest(sURL, Nothing, String.Empty, String.Empty)

        If objResp.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
            objRet.m_bError = True
            objRet.m_bTimeOut = objResp.m_bTimeOut
            objRet.m_szError = objResp.m_szError
            Return objRet
        End If

        ' m_arrBytes is Nothing when the body was empty.
        If objResp.m_arrBytes Is Nothing = False Then
            Dim objImageSteam As System.IO.MemoryStream = Nothing
            Try
                objImageSteam = New System.IO.MemoryStream
                objImageSteam.Write(objResp.m_arrBytes, 0, objResp.m_arrBytes.Length)
                ' Rewinds after writing. Without this, the Bitmap would start reading at the end
                ' of the data and fail.
                objImageSteam.Position = 0
            Catch ex As Exception
                objImageSteam = Nothing
            End Try

            If objImageSteam Is Nothing = False Then

                Try
                    ' New Bitmap throws when the bytes are not an image format it can decode, and
                    ' the catch turns that into Nothing.
                    objRet.m_objImage = New Bitmap(objImageSteam)
                Catch ex As Exception
                    objRet.m_objImage = Nothing
                End Try

            Else
                objRet.m_objImage = Nothing
            End If

            ' The bitmap reads from the stream for its whole lifetime, so it stays open while an image exists.
            If objRet.m_objImage Is Nothing Then
                cUtilities.CloseMemoryStream(objImageSteam)
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Data"
        End If

        Return objRet
    End Function


End Class
