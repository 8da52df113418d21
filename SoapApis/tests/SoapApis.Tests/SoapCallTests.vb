''' <summary>
''' One SOAP call of a SoapApis client against a server on 127.0.0.1: the sales posting of a
''' transaction file, as the till sends it to head office.
''' </summary>
Public Class SoapCallTests

    <Fact>
    Public Sub ReceivePosLinkTransaction_PostsTheFileAndReadsTheStatusAnswered()
        ' Port 0 has the system pick a free port; the TCP listener is stopped at once so that
        ' HttpListener can take that port for the base URL.
        Dim objTcp As New Sockets.TcpListener(IPAddress.Loopback, 0)
        objTcp.Start()
        Dim szBaseUrl As String = "http://127.0.0.1:" & CType(objTcp.LocalEndpoint, IPEndPoint).Port & "/"
        objTcp.Stop()
        Dim szAction As String = String.Empty, szAuth As String = String.Empty, szPath As String = String.Empty
        Dim objSent As New XmlDocument
        Using objListener As New HttpListener
            objListener.Prefixes.Add(szBaseUrl)
            objListener.Start()
            ' A background thread serves just one request: it keeps the SOAPAction, Authorization
            ' and path, loads the posted envelope, then answers with a fixed response whose error
            ' code is HandledError and message Duplicate file.
            Dim objServer As New Threading.Thread(
                Sub()
                    Dim c As HttpListenerContext = objListener.GetContext()
                    szAction = c.Request.Headers("SOAPAction")
                    szAuth = c.Request.Headers("Authorization")
                    szPath = c.Request.Url.AbsolutePath
                    objSent.Load(c.Request.InputStream)
                    Dim arrAnswer As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                        "<ReceivePosLinkTransactionResponse xmlns=""http://eposdataimport.example/""><ReceivePosLinkTransactionResult><m_eErrorCode>HandledError</m_eErrorCode>" &
                        "<m_szMessage>Duplicate file</m_szMessage></ReceivePosLinkTransactionResult></ReceivePosLinkTransactionResponse></soap:Body></soap:Envelope>")
                    c.Response.ContentType = "text/xml; charset=utf-8"
                    c.Response.OutputStream.Write(arrAnswer, 0, arrAnswer.Length)
                    c.Response.Close()
                End Sub) With {.IsBackground = True}
            objServer.Start()

            ' The test expects AuthHeader to go out as a Basic Authorization header, and Timeout
            ' limits the call to 10 seconds.
            Dim objClient As New SoapApis.cEposDataImportSoapRequests With {.Url = szBaseUrl & "EposDataImport.asmx", .AuthHeader = "dGlsbDpwdw==", .Timeout = 10000}
            Dim arrFile As Byte() = Encoding.ASCII.GetBytes("T1,101,2.50")
            ' The call returns only after the server thread has closed its response, and that
            ' thread sets the captured values before closing, so the asserts below read them
            ' filled in.
            Dim objStatus As EposDataImport.eNumReturnStatus = objClient.ReceivePosLinkTransaction("C23", "L1", 1, "guid-1", 14, 12, 2026, "T0001.TRN", arrFile, arrFile.Length, "PC-1", 1, 0)

            Assert.Equal("/EposDataImport.asmx", szPath)
            ' The SOAPAction is the service namespace followed by the method name, in double
            ' quotes.
            Assert.Equal("""http://eposdataimport.example/ReceivePosLinkTransaction""", szAction)
            Assert.Equal("Basic dGlsbDpwdw==", szAuth)
            Dim objNS As New XmlNamespaceManager(objSent.NameTable)
            objNS.AddNamespace("d", "http://eposdataimport.example/")
            Assert.Equal("C23", objSent.SelectSingleNode("//d:ReceivePosLinkTransaction/d:szCompanyCode", objNS).InnerText)
            Assert.Equal("T0001.TRN", objSent.SelectSingleNode("//d:szFileName", objNS).InnerText)
            ' The byte array travels in the body as base64 text.
            Assert.Equal(Convert.ToBase64String(arrFile), objSent.SelectSingleNode("//d:arrBuff", objNS).InnerText)
            Assert.Equal(EposDataImport.eNumErrorStatus.HandledError, objStatus.m_eErrorCode)
            Assert.Equal("Duplicate file", objStatus.m_szMessage)
            ' After the call, the client still shows the raw request and response XML, so the file
            ' name sent and the message answered both appear in them.
            Assert.Contains("T0001.TRN", objClient.GetRequestXml)
            Assert.Contains("Duplicate file", objClient.GetResponseXml)
        End Using
    End Sub

End Class
