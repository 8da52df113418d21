Imports System.Net
Imports System.Xml
Imports EposDatabase

Partial Public Class cWebRequest

    ''' <summary>
    ''' Keeps a request that failed so that it can be sent again later: the method, URL, content
    ''' type, accept type, headers and body recorded in objResult are written to a new .txt file
    ''' (XML inside) under the FailedHttp folder of the application path, which the engine's
    ''' resend thread hands to ResendFailedRequest oldest first.
    ''' </summary>
    Public Function SaveFailedRequest(ByVal objResult As cWebRequestResult, ByVal szDescription As String, ByVal eLogID As cLog.eLogType) As Boolean
        If objResult Is Nothing OrElse String.IsNullOrEmpty(objResult.m_szURLUsed) Then Return False

        Try
            Dim szFolder As String = m_szAppPath & "FailedHttp"
            IO.Directory.CreateDirectory(szFolder)

            Dim objDoc As New XmlDocument
            Dim objRoot As XmlElement = objDoc.CreateElement("FailedRequest")
            objDoc.AppendChild(objRoot)
            objRoot.SetAttribute("Method", objResult.m_szMethodUsed)
            objRoot.SetAttribute("URL", objResult.m_szURLUsed)
            objRoot.SetAttribute("ContentType", If(objResult.m_szContentTypeUsed, String.Empty))
            objRoot.SetAttribute("Accept", If(objResult.m_szAccecptUsed, String.Empty))
            objRoot.SetAttribute("Description", If(szDescription, String.Empty))
            objRoot.SetAttribute("LogID", CStr(CInt(eLogID)))

            If objResult.m_objHeaders Is Nothing = False Then
                For Each objRec As cHeaderInfo.cHeaderInfoRec In objResult.m_objHeaders.m_arrHeaders
                    Dim objHeader As XmlElement = objDoc.CreateElement("Header")
                    objHeader.SetAttribute("Name", objRec.HeaderName)
                    objHeader.SetAttribute("Value", objRec.HeaderValue)
                    objRoot.AppendChild(objHeader)
                Next
            End If

            Dim objBody As XmlElement = objDoc.CreateElement("Body")
            objBody.InnerText = If(objResult.m_szDataToPostUsed, String.Empty)
            objRoot.AppendChild(objBody)

            Dim szFile As String = IO.Path.Combine(szFolder, Date.Now.ToString("yyyyMMddHHmmssfff") & "_" & Guid.NewGuid().ToString("N") & ".txt")
            objDoc.Save(szFile)
            cLog.Log(m_szAppPath, eLogID, "Saved Failed Request " & objResult.m_szMethodUsed & " " & objResult.m_szURLUsed & " To " & szFile)
            Return True
        Catch ex As Exception
            cLog.Log(m_szAppPath, eLogID, "SaveFailedRequest EX: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a request kept by SaveFailedRequest again with the same method, headers and body. The
    ''' file is deleted once the request goes through; otherwise it stays for the next pass. A
    ''' file that can't be read gives Nothing and stays where it is.
    ''' </summary>
    Public Function ResendFailedRequest(ByVal szFile As String) As cWebRequestResult
        Dim objRoot As XmlElement

        Try
            Dim objDoc As New XmlDocument
            objDoc.Load(szFile)
            objRoot = objDoc.DocumentElement
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.eServerExLog, "ResendFailedRequest " & szFile & " EX: " & ex.Message)
            Return Nothing
        End Try

        Dim eLogID As cLog.eLogType = CType(CInt(Val(objRoot.GetAttribute("LogID"))), cLog.eLogType)
        Dim szURL As String = objRoot.GetAttribute("URL")
        Dim szContentType As String = objRoot.GetAttribute("ContentType")
        Dim szAccept As String = objRoot.GetAttribute("Accept")
        Dim objHeaders As cHeaderInfo = Nothing

        For Each objHeader As XmlElement In objRoot.GetElementsByTagName("Header")
            If objHeaders Is Nothing Then objHeaders = New cHeaderInfo
            objHeaders.AddHeader(objHeader.GetAttribute("Name"), objHeader.GetAttribute("Value"))
        Next

        Dim objBody As XmlNode = objRoot.SelectSingleNode("Body")
        Dim szBody As String = If(objBody Is Nothing, String.Empty, objBody.InnerText)
        Dim objRet As cWebRequestResult

        Select Case objRoot.GetAttribute("Method").ToUpper
            Case "PUT"
                objRet = DoPUTRequest(szURL, objHeaders, szBody, szContentType, szAccept)
            Case "PATCH"
                objRet = DoPATCHRequest(szURL, objHeaders, szBody, szContentType, szAccept)
            Case "GET"
                objRet = DoGETRequest(szURL, objHeaders, szContentType, szAccept)
            Case "DELETE"
                objRet = DoDELETERequest(szURL, objHeaders, szContentType, szAccept)
            Case Else
                objRet = DoPostRequest(szURL, objHeaders, szBody, szContentType, szAccept)
        End Select

        If objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
            cLog.Log(m_szAppPath, eLogID, "Resent Failed Request " & szURL & " (" & objRoot.GetAttribute("Description") & ")")
            cUtilities.DeleteFile(szFile)
        Else
            cLog.Log(m_szAppPath, eLogID, "Resend Failed Request " & szURL & " Error: " & objRet.m_szError)
        End If

        Return objRet
    End Function

End Class
