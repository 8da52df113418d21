Imports EposDatabase

''' <summary>
''' The LiveStore web interface that the till's engine sends its XML files to.
''' SaveLiveStoreTransaction writes a finished sale to LiveStore as one XML file; SendXML posts one
''' file's XML to the interface's URL and keeps a copy of what was sent and answered under
''' LiveStore\XMLLog.
''' </summary>
Public Class cLiveStore

    Private m_szAppPath As String = String.Empty
    Private m_szVersionString As String = String.Empty
    Private m_objWebRequest As cWebRequest = Nothing

    ''' <summary>
    ''' m_bServiceError is True when the interface could not be reached or failed on its side
    ''' (no connection, a time-out or a server error): the file is kept and sent again later.
    ''' False with m_bError means the interface answered and turned the file down.
    ''' </summary>
    Public Class cSendXMLResult
        Public m_bError As Boolean
        Public m_bConnectError As Boolean
        Public m_bServiceError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Sub New(ByVal szAppPath As String, ByVal szVersionString As String)
        m_szAppPath = szAppPath
        m_szVersionString = szVersionString
    End Sub

    Public Function SendXML(ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeOutSeconds As Integer, ByVal szFile As String, ByVal szXML As String, ByVal objThisEcr As cECRRec) As cSendXMLResult
        Dim objResult As New cSendXMLResult

        m_objWebRequest = New cWebRequest(szAppPath, m_szVersionString)
        m_objWebRequest.TimeOutSeconds = iTimeOutSeconds

        cLog.Log(szAppPath, cLog.eLogType.LiveStore, "SendXML " & IO.Path.GetFileName(szFile) & " To " & szURL)
        Dim objWebResult As cWebRequest.cWebRequestResult = m_objWebRequest.DoPostRequest(szURL, Nothing, szXML, "text/xml; charset=utf-8", "text/xml")
        m_objWebRequest = Nothing

        If objWebResult.m_eErrorCode <> cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            objResult.m_bError = True
            objResult.m_szError = objWebResult.m_szError
            objResult.m_bConnectError = objWebResult.m_bConnectError OrElse objWebResult.m_bTimeOut
            objResult.m_bServiceError = objResult.m_bConnectError OrElse objWebResult.m_iStatusCode = 0 OrElse CInt(objWebResult.m_iStatusCode) >= 500
        End If

        Try
            Dim szLog As String = szAppPath & "LiveStore\XMLLog\" & IO.Path.GetFileNameWithoutExtension(szFile)
            IO.File.WriteAllText(szLog & ".sent.xml", szXML)
            IO.File.WriteAllText(szLog & ".reply.txt", CInt(objWebResult.m_iStatusCode) & vbCrLf & objWebResult.m_szData & objWebResult.m_szError)
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.LiveStore, "SendXML Log EX: " & ex.Message)
        End Try

        Return objResult
    End Function

    ''' <summary>
    ''' Writes a finished sale as one XML file under LiveStore, for SendXML's thread to send: the
    ''' terminal, business date, clerk, transaction number, GUID and session, whether the receipt
    ''' was printed (objPrintResult is the till's print result, Nothing when none was printed), the
    ''' sold items (PLU, description, quantity, value), the tenders with the store's payment kind
    ''' (cMedia.eLiveStoreMedia) and the sale total. The file is named by the time it was written,
    ''' so the files go in the order of the sales.
    ''' </summary>
    Public Sub SaveLiveStoreTransaction(ByVal objThisEcr As cECRRec, ByVal dtBusinessDate As Date, ByVal objClerk As cClerkRec, ByVal objPrintResult As Object, ByVal objTransaction As cTransaction, ByVal szAppPath As String, ByVal lTransactionNo As Long, ByVal iSession As Integer)
        Dim szFile As String = szAppPath & "LiveStore\" & Date.Now.ToString("yyyyMMddHHmmssfff") & "-" & objThisEcr.EcrNo & "-" & lTransactionNo & ".XML"
        Dim objMedia As New cMedia
        Try
            Using objXml As Xml.XmlWriter = Xml.XmlWriter.Create(szFile & ".tmp", New Xml.XmlWriterSettings With {.Indent = True})
                objXml.WriteStartElement("LiveStoreTransaction")
                objXml.WriteElementString("Terminal", CStr(objThisEcr.EcrNo))
                objXml.WriteElementString("BusinessDate", dtBusinessDate.ToString("yyyy-MM-dd"))
                objXml.WriteElementString("ClerkID", CStr(objClerk.ClerkID))
                objXml.WriteElementString("ClerkName", objClerk.Description)
                objXml.WriteElementString("TransactionNo", CStr(lTransactionNo))
                objXml.WriteElementString("TransactionGUID", objTransaction.TransactionGUID)
                objXml.WriteElementString("Session", CStr(iSession))
                objXml.WriteElementString("ReceiptPrinted", Xml.XmlConvert.ToString(objPrintResult IsNot Nothing AndAlso CBool(objPrintResult.Printed)))
                objXml.WriteStartElement("Items")
                For Each objItem As cTransItem In objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.ecrPluItem)
                    objXml.WriteStartElement("Item")
                    objXml.WriteElementString("PluNo", CStr(objItem.Offset))
                    objXml.WriteElementString("Description", objItem.Description)
                    objXml.WriteElementString("Quantity", CStr(objItem.Quantity))
                    objXml.WriteElementString("Value", Xml.XmlConvert.ToString(objItem.TotalValue))
                    objXml.WriteEndElement()
                Next
                objXml.WriteEndElement()
                objXml.WriteStartElement("Tenders")
                For Each objItem As cTransItem In objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.ecrMediaItem)
                    Dim objMediaRec As cMediaRec = objMedia.FindCache(objItem.Offset)
                    objXml.WriteStartElement("Tender")
                    objXml.WriteElementString("MediaNo", CStr(objItem.Offset))
                    objXml.WriteElementString("Description", objItem.Description)
                    objXml.WriteElementString("PaymentType", CType(If(objMediaRec Is Nothing, 0, objMediaRec.m_lLiveStoreMediaMapping), cMedia.eLiveStoreMedia).ToString)
                    objXml.WriteElementString("Value", Xml.XmlConvert.ToString(objItem.TotalValue))
                    objXml.WriteEndElement()
                Next
                objXml.WriteEndElement()
                objXml.WriteElementString("Total", Xml.XmlConvert.ToString(objTransaction.SaleTotal(True)))
                objXml.WriteEndElement()
            End Using
            ' Only the whole file takes the .XML name the sending thread looks for.
            IO.File.Move(szFile & ".tmp", szFile)
        Catch ex As Exception
            cLog.Log(szAppPath, cLog.eLogType.LiveStore, "SaveLiveStoreTransaction " & lTransactionNo & " EX: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a SendXML still waiting for its answer, from another thread.
    ''' </summary>
    Public Sub AbortRequests()
        Dim objWebRequest As cWebRequest = m_objWebRequest
        If objWebRequest Is Nothing = False Then objWebRequest.AbortRequests()
    End Sub

End Class
