' Writes a request body to the current m_objWebRequest and records any failure in the result, so
' the following HandleResponse skips GetResponse. A failure to open the request stream is
' classified at once through SetErrorVars. A failed write only sets the error and m_bWebException.
Imports System.IO
Imports EposDatabase
Imports System.Windows.Forms

Partial Public Class cWebRequest

    Private Sub SendDataStream(ByVal byteArray As Byte(), ByRef objRet As cWebRequestResult)

        Dim dataStream As System.IO.Stream = Nothing

        Try
            dataStream = Me.m_objWebRequest.GetRequestStream()
        Catch ex As Exception
            cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "SendDataStream EX: " + ex.Message)
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_bWebException = True
            objRet.m_szError = ex.Message
            SetErrorVars(objRet)
            dataStream = Nothing
        End Try

        If dataStream Is Nothing = False Then

            Try
                ' A Nothing array opens and closes the stream without writing anything.
                If byteArray Is Nothing = False Then
                    dataStream.Write(byteArray, 0, byteArray.Length)
                End If
            Catch ex As Exception
                cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eServerExLog, "SendDataStream EX2: " + ex.Message)
                objRet.m_bWebException = True
                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                objRet.m_szError = ex.Message
            End Try

            CloseDataStream(dataStream)

        End If

    End Sub

End Class
