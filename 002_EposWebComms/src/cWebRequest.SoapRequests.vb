' Sends SOAP and other XML posts and reads XML replies. SendSOAPAction writes the body itself and
' loads the reply stream straight into an XmlDocument. GetSoapData runs the full chain of
' InitWebRequest, SendDataStream, HandleResponse, HandleResponseStream and HandleResponseHeaders,
' and returns the reply text in m_szData. cSoapRequest collects envelope lines, posts them through
' its own cWebRequest via GetSoapData and parses the reply. GetXMLValue reads one element's text
' from a loaded document.
Imports System.Net
Imports System.Xml
Imports System.Text
Imports System.IO
Imports EposDatabase

Partial Public Class cWebRequest

    ''' <summary>
    ''' Posts the UTF-8 bytes of postData with a form-encoded content type. When the reply loads as
    ''' XML, the result carries it in m_objXML and it is also written to the console. Error texts
    ''' carry numbered prefixes: (#2) for the upload or response stage, (#4) for opening the reply
    ''' stream, and (#5) for XML parsing.
    ''' </summary>
    Public Function SendSOAPAction(ByVal szURL As String, ByVal postData As String) As cWebRequestResult

        Dim objRet As New cWebRequestResult
        Dim stream As System.IO.Stream = Nothing
        Dim objResponse As System.Net.WebResponse = Nothing

        objRet.m_szError = String.Empty
        objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError

        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)

        ' A failed build leaves m_objWebRequest Nothing, so everything below is skipped and the
        ' build error is returned.
        Me.InitWebRequest(szURL, String.Empty, "application/x-www-form-urlencoded", Nothing, byteArray, "POST", objRet)

        Try

            If Me.m_objWebRequest Is Nothing = False Then

                Try

                    Using dataStream As Stream = Me.m_objWebRequest.GetRequestStream()
                        dataStream.Write(byteArray, 0, byteArray.Length)
                    End Using

                    Me.HandleResponse(objResponse, objRet)

                    If objResponse Is Nothing = False Then
                        Try
                            stream = objResponse.GetResponseStream()
                        Catch ex As Exception
                            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                            objRet.m_szError = "(#4) " + ex.Message
                            stream = Nothing
                        End Try
                        If stream Is Nothing = False Then
                            objRet.m_objXML = New Xml.XmlDocument
                            ' With XmlResolver set to Nothing, the document resolves no external
                            ' DTDs or entities while loading.
                            objRet.m_objXML.XmlResolver = Nothing
                            Try
                                objRet.m_objXML.Load(stream)
                            Catch ex As Exception
                                objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                                objRet.m_szError = "(#5) XML Load Error - " + ex.Message
                            End Try
                            Me.CloseDataStream(stream)
                        End If
                        objResponse.Close()
                        objResponse = Nothing
                    End If

                Catch ex As Exception
                    objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
                    objRet.m_szError = "(#2) " + ex.Message
                End Try

            End If

        Catch ex As Exception
            objRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError
            objRet.m_szError = ex.Message
        End Try

        If objRet.m_objXML Is Nothing = False Then
            Console.WriteLine(objRet.m_objXML.InnerXml)
        End If


        Return objRet
    End Function

    ''' <summary>
    ''' Returns the inner text of the last element named szNode, because each match overwrites
    ''' szRet. For example, two Status elements give the second one's text, and no match gives an
    ''' empty string. The name match is case-sensitive.
    ''' </summary>
    Public Function GetXMLValue(ByVal objDoc As XmlDocument, ByVal szNode As String) As String

        Dim szRet As String = String.Empty

        Dim objNodes As XmlNodeList = objDoc.GetElementsByTagName(szNode)

        If objNodes Is Nothing = False Then
            For i As Integer = 0 To objNodes.Count - 1
                Dim objElement As XmlElement = objNodes.Item(i)
                szRet = objElement.InnerText
            Next
        End If

        Return szRet
    End Function

    ''' <summary>
    ''' The stages must run in this order. The body is written before GetResponse, the response body
    ''' is read before the headers are copied, and CloseChannels closes the response last. Each
    ''' stage checks the error code or the response, so the first failure skips the rest. m_dSeconds
    ''' covers the whole call, for example 1.23 for 1234 ms.
    ''' </summary>
    Public Function GetSoapData(ByVal sURL As String, ByVal SOAPAction As String, ByVal szDataToPost As String) As cWebRequestResult

        Dim objRet As New cWebRequestResult
        Dim objResp As System.Net.HttpWebResponse = Nothing
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(szDataToPost)
        Dim dtm As DateTime = DateTime.Now

        objRet.m_szData = String.Empty
        objRet.m_szError = String.Empty

        Dim objHeader As cHeaderInfo = Nothing

        ' An empty SOAPAction sends no SOAPAction header.
        If SOAPAction.Length > 0 Then
            objHeader = New cHeaderInfo
            objHeader.AddHeader("SOAPAction", SOAPAction)
        End If

        Me.InitWebRequest(sURL, String.Empty, "text/xml; charset=utf-8", objHeader, byteArray, "POST", objRet)

        If Me.m_objWebRequest Is Nothing = False Then
            Me.SendDataStream(byteArray, objRet)
            Me.HandleResponse(objResp, objRet)
            Me.HandleResponseStream(objResp, objRet)
            Me.HandleResponseHeaders(objResp, objRet)
        End If

        Me.CloseChannels(objResp)

        objRet.m_dSeconds = Me.GetDuration(dtm)

        If objRet.m_szError Is Nothing = False Then
            If objRet.m_szError.Length > 0 Then
                Dim iPos As Integer = objRet.m_szError.IndexOf("<BODY>")
                If iPos > -1 Then
                    objRet.m_szError = objRet.m_szError.Replace(vbLf, "")
                    objRet.m_szError = objRet.m_szError.Replace(vbCr, "")
                    ' The search is repeated after the line breaks are removed, because the
                    ' removal shifts positions.
                    iPos = objRet.m_szError.IndexOf("<BODY>")
                    ' Only an uppercase BODY tag is matched. For "x<BODY>Err</BODY>" the tag is at
                    ' 0-based 1, Mid from 8 gives "Err</BODY>", and keeping the 3 characters
                    ' before "</BODY>" leaves "Err".
                    Dim szBody As String = Mid(objRet.m_szError, iPos + 7)
                    iPos = szBody.IndexOf("</BODY>")
                    objRet.m_szError = Mid(szBody, 1, iPos)
                End If
            End If
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Builds one SOAP request from lines added with AddSoapXMLLine and sends it on a cWebRequest
    ''' created in the constructor and kept for the object's lifetime. The line list is never
    ''' cleared, so each DoSoapRequest posts every line added since construction.
    ''' </summary>
    Public Class cSoapRequest
        Private m_arrSoapXMLLines As New ArrayList
        Private m_iTimeoutSeconds As Integer
        Private m_szURL As String
        Private m_eLogID As EposDatabase.cLog.eLogType
        Private m_szAppPath As String
        Private m_szVersionString As String = String.Empty
        Private m_szSOAPAction As String
        Private m_objRequest As cWebRequest

        Public Class cSoapResult
            Public m_bError As Boolean
            Public m_szError As String
            Public m_XMLDoc As XmlDocument
        End Class

        ''' <summary>
        ''' Lines are joined with no separator, so each must carry its own spacing or line breaks. A
        ''' transport error passes through GetSoapData's text. A reply that is empty gives "No Data"
        ''' and one that is not well-formed XML gives "Failed To Load XML". The reply text is logged
        ''' before parsing.
        ''' </summary>
        Public Function DoSoapRequest() As cSoapResult
            Dim ret As New cSoapResult

            ' Applied before each call. The request's getter raises any value under its minimum
            ' (10 seconds by default) to that minimum.
            m_objRequest.TimeOutSeconds = m_iTimeoutSeconds

            Dim objResp As cWebRequestResult
            Dim szPost As String = String.Empty

            For Each szLine As String In m_arrSoapXMLLines
                szPost += szLine
            Next

            objResp = m_objRequest.GetSoapData(m_szURL, m_szSOAPAction, szPost)

            If objResp.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError Then
                ret.m_bError = True
                ret.m_szError = objResp.m_szError
            Else
                If objResp.m_szData Is Nothing = False Then
                    If objResp.m_szData.Length > 0 Then
                        cLog.Log(m_szAppPath, m_eLogID, "DoSOAPRequest Got Data: " + objResp.m_szData)

                        Try
                            ret.m_XMLDoc = New Xml.XmlDocument
                            ret.m_XMLDoc.XmlResolver = Nothing
                            ret.m_XMLDoc.LoadXml(objResp.m_szData)
                        Catch ex As Exception
                            ret.m_bError = True
                            ret.m_szError = "Failed To Load XML"
                        End Try
                    Else
                        ret.m_bError = True
                        ret.m_szError = "No Data"
                    End If
                Else
                    ret.m_bError = True
                    ret.m_szError = "No Data"
                End If
            End If

            Return ret
        End Function

        Public Sub AddSoapXMLLine(ByVal szLine As String)
            m_arrSoapXMLLines.Add(szLine)
        End Sub

        Public Sub New(ByVal szAppPath As String, ByVal iTimeOutSeconds As Integer, ByVal szURL As String, ByVal szSOAPAction As String, ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szVersionString As String)
            m_iTimeoutSeconds = iTimeOutSeconds
            m_szURL = szURL
            m_eLogID = eLogID
            m_szAppPath = szAppPath
            m_szSOAPAction = szSOAPAction
            m_szVersionString = szVersionString
            m_objRequest = New cWebRequest(m_szAppPath, m_szVersionString)
        End Sub

    End Class

End Class
