''' <summary>
''' SendSOAPAction, cSoapRequest.DoSoapRequest and what each does with an answer that is not XML.
''' </summary>
Public Class SoapTests

    <Fact>
    Public Sub SendSOAPAction_PostsTheFormAndLoadsTheXmlAnswer()
        ' The handler echoes the request's content type and adds the two form fields, so the reply
        ' shows both how SendSOAPAction encoded the body and that the values arrived intact.
        Using objServer As New LocalServer(
            Sub(c, szBody)
                Dim objForm = Web.HttpUtility.ParseQueryString(szBody)
                ' The trailing <sum>last</sum> makes two elements share one name, so the test can
                ' tell a first-match lookup from a last-match one.
                LocalServer.Reply(c, 200, "text/xml", "<r><type>" & c.Request.ContentType & "</type><sum>" & (CInt(objForm("a")) + CInt(objForm("b"))) & "</sum><sum>last</sum></r>")
            End Sub)
            Dim objReq As New cWebRequest(RequestTests.NewAppPath(), "1.0")

            ' a=2&b=3 is posted as the raw form body and the handler parses it, so the first sum
            ' element must read 2 + 3 = 5.
            Dim objRes As cWebRequest.cWebRequestResult = objReq.SendSOAPAction(objServer.BaseUrl & "soap", "a=2&b=3")

            Assert.Equal(cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError, objRes.m_eErrorCode)
            Assert.Equal("application/x-www-form-urlencoded", objReq.GetXMLValue(objRes.m_objXML, "type"))
            Assert.Equal("5", objRes.m_objXML.GetElementsByTagName("sum")(0).InnerText)
            ' GetXMLValue gives the last element of that name.
            Assert.Equal("last", objReq.GetXMLValue(objRes.m_objXML, "sum"))
        End Using
    End Sub

    <Fact>
    Public Sub DoSoapRequest_JoinsTheLinesAndSendsTheSOAPAction()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                Dim objDoc As New Xml.XmlDocument
                ' The handler parses the posted body, so the lines added below must together form
                ' well-formed XML for any echo to come back.
                objDoc.LoadXml(szBody)
                ' Echoes the SOAPAction header, the content type and the text of the loaded body,
                ' joined by | so one assertion checks all three.
                LocalServer.Reply(c, 200, "text/xml; charset=utf-8", "<?xml version=""1.0""?><s:Envelope xmlns:s=""urn:s""><s:Body><m:Result xmlns:m=""urn:m"">" &
                    c.Request.Headers("SOAPAction") & "|" & c.Request.ContentType & "|" & objDoc.DocumentElement.InnerText & "</m:Result></s:Body></s:Envelope>")
            End Sub)
            Dim objSoap As New cWebRequest.cSoapRequest(RequestTests.NewAppPath(), 10, objServer.BaseUrl & "svc", "urn:Greet", EposDatabase.cLog.eLogType.eSoapProcessing, "1.0")
            objSoap.AddSoapXMLLine("<Greet>")
            objSoap.AddSoapXMLLine("<Name>Alice</Name>")
            ' Greet only closes on this last line, so no single line is well formed on its own;
            ' only the body as a whole is.
            objSoap.AddSoapXMLLine("<Name>Bob</Name></Greet>")

            Dim objRes As cWebRequest.cSoapRequest.cSoapResult = objSoap.DoSoapRequest()

            Assert.False(objRes.m_bError)
            ' The element is found by its prefixed name m:Result; AliceBob shows that only the two
            ' Name values carry text in the posted body.
            Assert.Equal("urn:Greet|text/xml; charset=utf-8|AliceBob", objRes.m_XMLDoc.GetElementsByTagName("m:Result")(0).InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub AnswersThatAreNotXml_AreReportedByEachSoapCall()
        Using objServer As New LocalServer(
            Sub(c, szBody)
                ' The cases match the path alone, so BaseUrl must be the server root ending in a
                ' slash for BaseUrl & "fault" to reach /fault.
                Select Case c.Request.Url.AbsolutePath
                    Case "/fault"
                        LocalServer.Reply(c, 500, "text/html", "<HTML><BODY>Service down</BODY></HTML>")
                    Case "/empty"
                        LocalServer.Reply(c, 200, "text/xml", String.Empty)
                    Case Else
                        LocalServer.Reply(c, 200, "text/plain", "this is not <xml")
                End Select
            End Sub)
            Dim szAppPath As String = RequestTests.NewAppPath()

            ' /text falls to Case Else, a 200 reply whose text/plain body cannot be parsed as XML.
            Dim objRes As cWebRequest.cWebRequestResult = New cWebRequest(szAppPath, "1.0").SendSOAPAction(objServer.BaseUrl & "text", "a=1")
            Assert.Equal(cWebRequest.cWebRequestResult.eNumErrorCodes.eError, objRes.m_eErrorCode)
            Assert.StartsWith("(#5) XML Load Error - ", objRes.m_szError)

            ' DoSoapRequest reports the same unparsable reply through m_bError and its own message
            ' rather than through an error code.
            Dim objSoapRes As cWebRequest.cSoapRequest.cSoapResult = New cWebRequest.cSoapRequest(szAppPath, 10, objServer.BaseUrl & "text", String.Empty, EposDatabase.cLog.eLogType.eSoapProcessing, "1.0").DoSoapRequest()
            Assert.True(objSoapRes.m_bError)
            Assert.Equal("Failed To Load XML", objSoapRes.m_szError)

            ' An empty 200 body gets its own message, separate from the parse failure above.
            objSoapRes = New cWebRequest.cSoapRequest(szAppPath, 10, objServer.BaseUrl & "empty", String.Empty, EposDatabase.cLog.eLogType.eSoapProcessing, "1.0").DoSoapRequest()
            Assert.Equal("No Data", objSoapRes.m_szError)

            ' For the 500 HTML page the message is the page's text, not a load failure.
            objSoapRes = New cWebRequest.cSoapRequest(szAppPath, 10, objServer.BaseUrl & "fault", String.Empty, EposDatabase.cLog.eLogType.eSoapProcessing, "1.0").DoSoapRequest()
            Assert.True(objSoapRes.m_bError)
            Assert.Equal("Service down", objSoapRes.m_szError)
        End Using
    End Sub

End Class
