' Downloads one file from a web folder into a local folder and reports the outcome in a
' cWebRequestResult. It also holds a helper that moves progress-bar updates onto the bar's UI
' thread. GetFile removes any existing local copy and builds the request through InitWebRequest.
' It then obtains the response through HandleResponse and streams the body straight to disk.
' Finally it closes everything and passes any error text through DecodeXMLError. Any error
' recorded along the way makes GetFile delete the local file again before returning.
Imports System.Net
Imports System.IO
Imports EposDatabase
Imports System.Windows.Forms

Partial Public Class cWebRequest

    Public Function GetFile(ByVal szURL As String, ByVal szFileOnServer As String, ByVal szLocalPath As String, ByVal lblText As Label, ByVal szToLocalFile As String) As cWebRequestResult

        Dim objRet As New cWebRequestResult

        objRet.m_szError = String.Empty
        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError

        ' An empty szToLocalFile saves the file under its server name.
        If szToLocalFile = String.Empty Then
            szToLocalFile = szFileOnServer
        End If

        ' Mid is 1-based, so this reads the last character; "C:\dl" becomes "C:\dl\" before file
        ' names are appended to it.
        If Mid(szLocalPath, szLocalPath.Length, 1) <> "\" Then
            szLocalPath = szLocalPath + "\"
        End If

        ' If the old copy cannot be removed, the call stops before any network traffic and returns
        ' the full local path in the error text.
        If cUtilities.DeleteFile(szLocalPath + szToLocalFile) = False Then
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = "Cannot Delete File: " + szLocalPath + szToLocalFile
            Return objRet
        End If

        Dim objResp As System.Net.HttpWebResponse = Nothing

        Dim dataStream As System.IO.Stream = Nothing
        Dim iCount As Integer
        Dim iBytesRead As Long = 0
        Dim iContentLen As Long = 0

        If szURL.EndsWith("/") = False Then
            szURL = szURL + "/"
        End If

        ' Makes up to five passes. The first pass that gets a response from HandleResponse ends
        ' the loop and clears any error left by earlier passes. Otherwise it waits 500 ms, on top
        ' of the 500 ms pause inside HandleResponse.
        For iCount = 1 To 5
            InitWebRequest(szURL + szFileOnServer, String.Empty, String.Empty, Nothing, Nothing, "GET", objRet)
            If Me.m_objWebRequest Is Nothing = False Then
                Me.HandleResponse(objResp, objRet)
            End If
            If objResp Is Nothing = False Then
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError
                objRet.m_szError = String.Empty
                Exit For
            Else
                System.Threading.Thread.Sleep(500)
            End If
        Next

        If objResp Is Nothing = False Then

            Try
                dataStream = objResp.GetResponseStream()
            Catch ex As Exception
                dataStream = Nothing
            End Try

            If dataStream Is Nothing = False Then

                ' ContentLength is -1 when the server sends no length. Any value of zero or less
                ' turns off the length checks below, and the copy then runs until Read returns 0.
                Try
                    iContentLen = objResp.ContentLength
                Catch ex As Exception
                    iContentLen = 0
                End Try

                Dim objStream As System.IO.FileStream

                Try
                    objStream = New FileStream(szLocalPath + szToLocalFile, FileMode.Create)
                Catch ex As Exception
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = ex.Message
                    objStream = Nothing
                End Try

                If objStream Is Nothing = False Then
                    Dim bRead As Integer
                    Dim arrBuffer(4 * 1024 - 1) As Byte
                    ' Seeded with 1 so the loop body runs at least once; a failed Read sets -1 to
                    ' leave the loop.
                    bRead = 1

                    While bRead > 0
                        Try
                            bRead = dataStream.Read(arrBuffer, 0, arrBuffer.Length)
                        Catch ex As Exception
                            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                            objRet.m_szError = ex.Message
                            bRead = -1
                        End Try
                        If bRead > 0 Then
                            Try
                                objStream.Write(arrBuffer, 0, bRead)
                                iBytesRead += bRead
                            Catch ex As Exception
                                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                                objRet.m_szError = ex.Message
                                Exit While
                            End Try
                        End If
                        ' With a known length, the loop stops once that many bytes are written.
                        ' For example, 10000 bytes arrive as reads of 4096, 4096 and 1808, and the
                        ' third read ends it.
                        If iContentLen > 0 Then
                            If iBytesRead >= iContentLen Then
                                Exit While
                            End If
                        End If
                    End While

                    objStream.Close()

                End If

                ' A byte count that differs from the declared length is reported as an error. A
                ' more specific message already set by a failed read or write is kept.
                If iContentLen > 0 Then
                    If iBytesRead <> iContentLen Then
                        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                        If objRet.m_szError.Length = 0 Then
                            objRet.m_szError = "Failed To Download File"
                        End If
                    End If
                End If

                If objStream Is Nothing = False Then
                    objStream.Dispose()
                    objStream = Nothing
                End If

                Me.CloseDataStream(dataStream)

            End If

            Me.CloseChannels(objResp)


            ' DecodeXMLError reduces an HTML error page held in m_szError to the text of its body.
            Me.DecodeXMLError(objRet)

        End If

        ' This runs after the streams are closed, so it removes the partial file for every
        ' recorded failure, including a byte-count mismatch.
        If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
            cUtilities.DeleteFile(szLocalPath + szToLocalFile)
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' The first call with 0 resets the bar to a 0 to 100 range and shows it; later values must
    ''' stay inside that range. From a worker thread, the method re-invokes itself on the control's
    ''' thread, and any failure of that Invoke is ignored. Nothing happens when the control is
    ''' Nothing.
    ''' </summary>
    Private Sub UpdateProgressBar(ByVal objControl As System.Windows.Forms.ProgressBar, ByVal iVal As Integer)
        If objControl Is Nothing = False Then
            If objControl.InvokeRequired Then
                Dim d As New DelegateUpdateProgressBar(AddressOf UpdateProgressBar)
                Try
                    objControl.Invoke(d, New Object() {objControl, iVal})
                Catch ex As Exception

                End Try
            Else
                If iVal = 0 Then
                    objControl.Maximum = 100
                    objControl.Minimum = 0
                    objControl.Visible = True
                End If
                objControl.Value = iVal
                objControl.Update()
            End If
        End If
    End Sub

End Class
