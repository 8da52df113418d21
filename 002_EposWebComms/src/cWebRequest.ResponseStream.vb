' Reads the body of a successful response into cWebRequestResult. Bytes accumulate in m_arrBytes
' in 6 KB reads, and the optional ProgressBar follows the share of ContentLength received. The
' bytes are decoded into m_szData as UTF-8 when the Content-Type names that charset, otherwise as
' ASCII. It returns at once after an earlier error or without a response, so callers can run it
' unconditionally after HandleResponse.
Imports System.Net
Imports System.IO
Imports EposDatabase
Imports System.Windows.Forms

Partial Public Class cWebRequest

    Private Sub HandleResponseStream(ByRef resp As HttpWebResponse, ByRef objRet As cWebRequestResult)

        If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
            Return
        End If

        If resp Is Nothing Then
            Return
        End If

        objRet.m_iStatusCode = resp.StatusCode

        Dim dataStream As System.IO.Stream = Nothing

        ' Resets and shows the bar before the first read; with no ProgressBar set, this does
        ' nothing.
        Me.UpdateProgressBar(Me.ProgressBar, 0)

        Try
            dataStream = resp.GetResponseStream()
        Catch ex As Exception
            cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "HandleResponseStream ex: " + ex.Message)
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = ex.Message
            dataStream = Nothing
            Return
        End Try

        If dataStream Is Nothing Then
            Return
        End If

        Dim iContentLen As Long = resp.ContentLength
        Dim arrBuffer(6 * 1024 - 1) As Byte

        Dim bAmount As Integer = 0
        Dim lProcessed As Long

        Dim bIsUTF8 As Boolean = False

        If resp.ContentType Is Nothing = False Then
            If resp.ContentType.ToLower.IndexOf("charset=utf-8") > -1 Then
                bIsUTF8 = True
            End If
        End If

        Try
            bAmount = dataStream.Read(arrBuffer, 0, arrBuffer.Length)
        Catch ex As Exception
            cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "HandleResponseStream Read Ex: " + ex.Message)
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = ex.Message
            bAmount = 0
        End Try

        While bAmount > 0
            lProcessed += bAmount

            If iContentLen > 0 Then
                ' For a 12288-byte body, the first 6144-byte read reports 50 and the second
                ' reports 100. Without a length, the bar stays at 0.
                Me.UpdateProgressBar(Me.ProgressBar, (lProcessed / iContentLen) * 100)
            End If

            ' bAmount is always positive here, which matters because AddToArray treats a count of
            ' 0 as the whole 6 KB buffer. Short reads append only the bytes actually received.
            Me.AddToArray(arrBuffer, objRet.m_arrBytes, bAmount)

            Try
                bAmount = dataStream.Read(arrBuffer, 0, arrBuffer.Length)
            Catch ex As Exception
                bAmount = 0
                ' A read failure part-way through discards every byte received, so m_szData ends
                ' up empty. The error code is set to eError.
                objRet.m_arrBytes = Nothing
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = ex.Message
            End Try

        End While

        If bIsUTF8 Then
            objRet.m_szData = Me.ConvertByteArrayToString_UTF8(objRet.m_arrBytes)
        Else
            objRet.m_szData = Me.ConvertByteArrayToString(objRet.m_arrBytes)
        End If

        CloseDataStream(dataStream)

    End Sub

End Class
