' Builds SOAP envelopes as strings, posts them through EposWebComms.cWebRequest, and parses the
' XML replies into small result classes for hospitality items, casinos, cash desk status, customer
' lookups, customer photos, redemptions and voids. Most public request methods follow one
' pipeline: MakePostCall logs and posts, HandleWebResponse checks the transport outcome, LoadDoc
' parses the reply, GetPrefix finds the namespace prefix the reply uses, and GetResponse reads its
' Success and FailureReason elements. Each of these steps writes the same ByRef success flag and
' error text, so the first failure ends the call. Customer list requests queue photo requests on
' the helper's thread queue and run them as one batch, while a Shared hashtable caches decoded
' photos by customer number across all instances. CreateTransactionData is the exception: it
' builds a hospitality transaction envelope and writes it to a sales file, and
' PostHospitalityTransaction posts an envelope that is already built.
Imports EposDatabase

''' <summary>
''' Holds one ECR's connection settings per instance. The photo cache is the only Shared state, so
''' photos fetched through one instance are reused by all others in the process.
''' </summary>
Public Class cPlaytechNeonRequests
    Implements IDisposable

#Region "Member Variables"       '=======================

    ''' <summary>
    ''' Supplies EcrNo and Description for the ComputerName element of every envelope built here, so
    ''' ECR 4 described as Bar gives "4-Bar". It also supplies EcrNo for transaction references and
    ''' BusinessDate for the sales file, and it is used without a null check.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing

    ''' <summary>
    ''' App path passed to every cLog.Log call, to the web request helper's constructor and to
    ''' DoThreadWork.
    ''' </summary>
    Private m_szAppPath As String = ""
    ''' <summary>
    ''' One helper serves both single posts through MakePostCall and the threaded photo batch in
    ''' NeonGetCustomerDataRequest. Its thread queue is cleared through ClearThradRequests before
    ''' new photo requests are queued.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
    ''' <summary>
    ''' Endpoint for every post, including the queued photo requests.
    ''' </summary>
    Private m_szWebServiceURL As String = ""
    ''' <summary>
    ''' Raw timeout in seconds, as stored by the property setter. MakePostCall and DoThreadWork read
    ''' this field directly, so the property's fallback of 10 for zero or negative values does not
    ''' reach them.
    ''' </summary>
    Private m_iTimeOutSeconds As Integer
    Private m_bDisableKeepAliveOnWebServices As Boolean
    Private m_bSendDataInChunksOnWebServices As Boolean
    Private m_szUserName As String
    Private m_szPassword As String
    Private m_szLocationCode As String
    ''' <summary>
    ''' Sent as ig:Casino/ig:Id in the CustomersInCasino and HospitalityTransaction envelopes, each
    ''' time with an empty ig:Name.
    ''' </summary>
    Private m_lCasinoId As Long

    Private m_bSendChunked As Boolean

    ''' <summary>
    ''' Error state returned by the read-only properties below; each one starts empty or False for a
    ''' new instance.
    ''' </summary>
    Private m_szLastException As String = ""
    Private m_bExceptionOccured As Boolean = False
    Private m_bMethodNotFoundException As Boolean = False
    Private m_bConnectException As Boolean = False
    Private m_bResolveException As Boolean = False
    Private m_bDNSError As Boolean = False

    Private m_bTimeoutExcepton As Boolean = False
    Private m_bConnectionClosedExcepton As Boolean = False
    Private m_bSSLError As Boolean = False
    Private m_bTLSError As Boolean = False
    Private m_bKeepAliveException As Boolean = False
    ''' <summary>
    ''' Namespace bound to the ig prefix in every outgoing envelope. GetPrefix searches replies for
    ''' the same text to learn which prefix the reply uses for it.
    ''' </summary>
    Private m_szContract As String = "IG.Cms.Gateway.DataContracts"

    ''' <summary>
    ''' Log category passed to every cLog.Log call in this class, so request, response and failure
    ''' lines all land under one type.
    ''' </summary>
    Private ReadOnly m_eLogID As EposDatabase.cLog.eLogType = CType(135, EposDatabase.cLog.eLogType)

#End Region '============================

#Region "Properties"          '=======================

    ''' <summary>
    ''' Shared across all instances and keyed by Integer customer number, holding decoded photo
    ''' bytes. InitImage and GetNeonCustomerImage add an entry only when its key is absent, and
    ''' nothing in this class removes entries. Hashtable compares boxed keys by type and value, so a
    ''' Long key with the same number would not match.
    ''' </summary>
    Private Shared m_arrPhotoCache As New Collections.Hashtable


    Public ReadOnly Property ResolveException() As Boolean
        Get
            Return m_bResolveException
        End Get
    End Property

    Public ReadOnly Property TLSError() As Boolean
        Get
            Return m_bTLSError
        End Get
    End Property

    Public ReadOnly Property SSLError() As Boolean
        Get
            Return m_bSSLError
        End Get
    End Property

    ''' <summary>
    ''' Maps a Nothing field to an empty string, so callers can concatenate the result without a
    ''' null check.
    ''' </summary>
    Public ReadOnly Property LastException() As String
        Get
            If m_szLastException Is Nothing Then
                Return ""
            Else
                Return m_szLastException
            End If
        End Get
    End Property

    Public ReadOnly Property TimeOutException() As Boolean
        Get
            Return m_bTimeoutExcepton
        End Get
    End Property

    Public ReadOnly Property ConnectionClosedException() As Boolean
        Get
            Return m_bConnectionClosedExcepton
        End Get
    End Property

    Public ReadOnly Property MethodNotFoundException() As Boolean
        Get
            Return m_bMethodNotFoundException
        End Get
    End Property

    Public ReadOnly Property ConnectException() As Boolean
        Get
            Return m_bConnectException
        End Get
    End Property

    Public ReadOnly Property ExceptionOccured() As Boolean
        Get
            Return m_bExceptionOccured
        End Get
    End Property

    Public ReadOnly Property KeepAliveException() As Boolean
        Get
            Return m_bKeepAliveException
        End Get
    End Property

    ''' <summary>
    ''' Reading maps zero or a negative value to 10 seconds, so a timeout of 0 reads back as 10. The
    ''' setter stores the value unchanged, including 0 and negatives.
    ''' </summary>
    Public Property WebServiceTimeout() As Integer
        Get
            If (m_iTimeOutSeconds > 0) Then
                Return m_iTimeOutSeconds
            Else
                Return 10
            End If
        End Get
        Set(ByVal value As Integer)
            m_iTimeOutSeconds = value
        End Set
    End Property

    Public ReadOnly Property DisableKeepAliveOnWebServices() As Boolean
        Get
            Return m_bDisableKeepAliveOnWebServices
        End Get
    End Property

    Public ReadOnly Property WebServiceURL() As String
        Get
            If m_szWebServiceURL Is Nothing Then
                Return ""
            Else
                Return m_szWebServiceURL
            End If
        End Get
    End Property

    Public ReadOnly Property SendDataInChunksOnWebServices() As Boolean
        Get
            Return m_bSendDataInChunksOnWebServices
        End Get
    End Property


#End Region '============================

#Region "New / Dispose"     '=======================

    Private m_bdisposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_bdisposedValue Then
        End If
        Me.m_bdisposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Stores the ECR and service settings, reads the global chunked-send option and creates the
    ''' web request helper. Request methods use the ECR and the helper without further checks, so
    ''' both must be valid once construction ends.
    ''' </summary>
    Sub New(ByVal objThisEcr As EposDatabase.cECRRec, _
            ByVal szAppPath As String, _
            ByVal szWebServiceURL As String, _
            ByVal iWebServiceTimeout As Integer, _
            ByVal bDisableKeepAliveOnWebServices As Boolean, _
            ByVal bSendDataInChunksOnWebServices As Boolean, _
            ByVal szUserName As String, _
            ByVal szPassword As String, _
            ByVal szLocationCode As String, _
            ByVal lCasinoId As Long)


        m_objThisEcr = objThisEcr

        m_szAppPath = szAppPath
        m_szWebServiceURL = szWebServiceURL
        ' Goes through the property setter, which keeps the value as given; the 10-second fallback
        ' applies only when the property is read.
        Me.WebServiceTimeout = iWebServiceTimeout
        m_bDisableKeepAliveOnWebServices = bDisableKeepAliveOnWebServices
        m_bSendDataInChunksOnWebServices = bSendDataInChunksOnWebServices
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_szLocationCode = szLocationCode
        m_lCasinoId = lCasinoId

        ' The global send-chunked option is read once here, so later changes to that flag do not
        ' reach this instance.
        m_bSendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eSendDataChunked)
        ' The helper is created with the app path and the global version string; DoThreadWork
        ' later receives the same two values.
        m_objWebRequests = New EposWebComms.cWebRequest(szAppPath, gblOptions.szVersionString)

    End Sub

#End Region

#Region "Hospitality Items"

    ''' <summary>
    ''' One entry of the hospitality item list. A field that fails to convert keeps the default set
    ''' in GetHospitalityItems: 0, Nothing or False.
    ''' </summary>
    Public Class cHospitalityItemData
        Public lId As Long
        Public szName As String
        Public bRedeemable As Boolean
        Public bFixedPrice As Boolean
    End Class

    ''' <summary>
    ''' Items stays Nothing when the reply holds no HospitalityItem elements, and m_bSuccess is then
    ''' False.
    ''' </summary>
    Public Class cGetHospitalityItemsResult
        Public m_bSuccess As Boolean
        Public m_szError As String
        Public Items() As cHospitalityItemData
    End Class

    ''' <summary>
    ''' Requests the item list and copies each HospitalityItem element into Items. The shared
    ''' pipeline runs first, and on any transport, parse or Success failure the method returns at
    ''' once with that step's text and Items left Nothing.
    ''' </summary>
    Public Function GetHospitalityItems() As cGetHospitalityItemsResult
        Dim szRequest As New Text.StringBuilder
        Dim objResult As New cGetHospitalityItemsResult
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description


        ' The int prefix names the operation and its request wrapper, and the ig prefix names the
        ' contract namespace from m_szContract. The reply is later searched with whatever prefix
        ' it binds to that namespace.
        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:GetHospitalityItems>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:GetHospitalityItems>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        ' The SOAPAction header names the same operation as the body element below.
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/GetHospitalityItems")

        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())
        ' HandleWebResponse, LoadDoc and GetResponse each write m_bSuccess and m_szError ByRef.
        ' Checking the flag after every step keeps the first failure's text, because a later step
        ' would overwrite it.
        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        ' Prefix such as "a:", ending in a colon, that the reply uses for the contract namespace;
        ' every tag lookup below puts it in front of the tag name.
        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        ' Matches the qualified tag name at any depth in the document, so the prefix must be
        ' exactly the one in the reply. With a wrong prefix the list is empty and the call ends as
        ' a failure below.
        Dim objList As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName(szPreFix & "HospitalityItem")
        If objList IsNot Nothing Then
            For iCount As Integer = 0 To objList.Count - 1
                ' Grows the array by one per element and keeps the earlier entries, so three
                ' HospitalityItem elements end with bounds 0 to 2.
                ReDim Preserve objResult.Items(iCount)
                objResult.Items(iCount) = New cHospitalityItemData
                Try
                    ' Each field converts inside its own Try. One bad value, such as Id text that
                    ' CLng cannot read, resets only that field to its default, and the remaining
                    ' fields are still read.
                    objResult.Items(iCount).lId = CLng(EposDatabase.cUtilities.GetXMLValue(objList(iCount).ChildNodes, szPreFix & "Id"))
                Catch ex As Exception
                    objResult.Items(iCount).lId = 0
                End Try
                Try
                    objResult.Items(iCount).szName = EposDatabase.cUtilities.GetXMLValue(objList(iCount).ChildNodes, szPreFix & "Name")
                Catch ex As Exception
                    objResult.Items(iCount).szName = Nothing
                End Try
                Try
                    objResult.Items(iCount).bFixedPrice = CBool(EposDatabase.cUtilities.GetXMLValue(objList(iCount).ChildNodes, szPreFix & "FixedPrice"))
                Catch ex As Exception
                    objResult.Items(iCount).bFixedPrice = False
                End Try
                Try
                    objResult.Items(iCount).bRedeemable = CBool(EposDatabase.cUtilities.GetXMLValue(objList(iCount).ChildNodes, szPreFix & "Redeemable"))
                Catch ex As Exception
                    objResult.Items(iCount).bRedeemable = False
                End Try
            Next
        End If

        ' No HospitalityItem element means Items was never dimensioned. The call is then reported
        ' as a failure, while m_szError keeps the empty text left by GetResponse.
        If objResult.Items Is Nothing Then
            objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objResult.m_bSuccess = False
            objResult.Items = Nothing
            Return objResult
        Else
            Return objResult
        End If

    End Function

#End Region

#Region "Casino"

    ''' <summary>
    ''' One casino entry: Id is converted to Long, while ExternalSystemCasinoId is kept as raw text.
    ''' </summary>
    Public Class cCasinoData
        Public lId As Long
        Public szName As String
        Public szExternalSystemCasinoId As String
    End Class

    ''' <summary>
    ''' Same shape as cGetHospitalityItemsResult: Items is Nothing and m_bSuccess is False when the
    ''' reply lists no casinos.
    ''' </summary>
    Public Class cGetCasinoResult
        Public m_bSuccess As Boolean
        Public m_szError As String
        Public Items() As cCasinoData
    End Class

    ''' <summary>
    ''' Follows the same request, check and parse steps as GetHospitalityItems, using the GetCasinos
    ''' operation and Casino elements, and reads three fields from each entry.
    ''' </summary>
    Public Function GetCasinos() As cGetCasinoResult
        Dim szRequest As New Text.StringBuilder
        Dim objResult As New cGetCasinoResult
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description


        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:GetCasinos>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:GetCasinos>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/GetCasinos")

        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())
        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        ' Tag matching is exact on the qualified name, so elements such as ExternalSystemCasinoId
        ' are not taken as Casino entries even though their names contain Casino.
        Dim objList As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName(szPreFix & "Casino")
        If objList IsNot Nothing Then
            For iCount As Integer = 0 To objList.Count - 1
                ReDim Preserve objResult.Items(iCount)
                objResult.Items(iCount) = New cCasinoData
                Try
                    objResult.Items(iCount).lId = CLng(EposDatabase.cUtilities.GetXMLValue(objList(iCount).ChildNodes, szPreFix & "Id"))
                Catch ex As Exception
                    objResult.Items(iCount).lId = 0
                End Try
                Try
                    objResult.Items(iCount).szName = EposDatabase.cUtilities.GetXMLValue(objList(iCount).ChildNodes, szPreFix & "Name")
                Catch ex As Exception
                    objResult.Items(iCount).szName = Nothing
                End Try
                Try
                    objResult.Items(iCount).szExternalSystemCasinoId = EposDatabase.cUtilities.GetXMLValue(objList(iCount).ChildNodes, szPreFix & "ExternalSystemCasinoId")
                Catch ex As Exception
                    objResult.Items(iCount).szExternalSystemCasinoId = Nothing
                End Try
            Next
        End If

        ' As in GetHospitalityItems, an empty list fails with an empty error text.
        If objResult.Items Is Nothing Then
            objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
            objResult.m_bSuccess = False
            objResult.Items = Nothing
            Return objResult
        Else
            Return objResult
        End If

    End Function

#End Region

#Region "Response Handling"

    ''' <summary>
    ''' Reads the service-level outcome from the first Success element anywhere in the document. On
    ''' failure it takes the first FailureReason text, or "Unknown Error", and logs it. Both outputs
    ''' are reset first, so a reply without a Success element counts as a failure.
    ''' </summary>
    Private Sub GetResponse(ByVal szPreFix As String, ByVal objXMLDoc As Xml.XmlDocument, ByRef bSuccessVal As Boolean, ByRef szErrorVal As String)
        bSuccessVal = False
        szErrorVal = String.Empty

        Dim objList As System.Xml.XmlNodeList = objXMLDoc.GetElementsByTagName(szPreFix & "Success")
        ' XmlNodeList.Item returns Nothing past the end, so an empty list leaves the flag False
        ' instead of throwing.
        If (objList IsNot Nothing) AndAlso (objList.Item(0) IsNot Nothing) Then
            bSuccessVal = EposDatabase.cUtilities.StringToBool(objList.Item(0).InnerText)
        End If

        If Not bSuccessVal Then
            ' Read only on failure; a successful reply keeps the error text empty.
            objList = objXMLDoc.GetElementsByTagName(szPreFix & "FailureReason")
            If objList IsNot Nothing Then
                If objList.Item(0) IsNot Nothing Then
                    szErrorVal = EposDatabase.cUtilities.StringtoString(objList.Item(0).InnerText)
                Else
                    szErrorVal = "Unknown Error"
                End If
            Else
                szErrorVal = "Unknown Error"
            End If
            ' Logged with the final error text, including the Unknown Error fallback.
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "Request unsuccessful, failure reason: " & szErrorVal)
        End If
    End Sub

    ''' <summary>
    ''' Parses the reply text into an XmlDocument and reports the outcome through the ByRef flag and
    ''' text. Input that is Nothing or empty returns Nothing, while a parse error returns the new,
    ''' unfilled document. Callers must therefore check the flag rather than the return value. Every
    ''' failure is logged.
    ''' </summary>
    Private Function LoadDoc(ByVal szData As String, ByRef bSuccessVal As Boolean, ByRef szErrorVal As String) As Xml.XmlDocument
        Dim xmlDoc As Xml.XmlDocument = Nothing

        If szData IsNot Nothing Then
            If szData.Length > 0 Then
                xmlDoc = New Xml.XmlDocument()
                ' With no resolver, external entities and DTD references in the reply are not
                ' fetched during loading.
                xmlDoc.XmlResolver = Nothing
                Try
                    xmlDoc.LoadXml(szData)
                    bSuccessVal = True
                    szErrorVal = String.Empty
                Catch ex As Exception
                    bSuccessVal = False
                    szErrorVal = EposDatabase.cUsrTxt.Txt("XML Error") & ": " & ex.Message
                End Try
            Else
                bSuccessVal = False
                szErrorVal = EposDatabase.cUsrTxt.Txt("No XML Data")
            End If
        Else
            bSuccessVal = False
            szErrorVal = EposDatabase.cUsrTxt.Txt("No XML Data")
        End If

        If Not bSuccessVal Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "Unable to load the XML file, exception: " & szErrorVal)
        End If

        Return xmlDoc
    End Function

    ''' <summary>
    ''' Turns the transport result into the shared flag and text. Any code other than eNoError fails
    ''' with the helper's own error text, and a call that succeeded but returned an empty body fails
    ''' with a fixed message.
    ''' </summary>
    Private Sub HandleWebResponse(ByVal objWebRes As EposWebComms.cWebRequest.cWebRequestResult, ByRef bSuccessVal As Boolean, ByRef szErrorVal As String)
        If objWebRes.m_eErrorCode <> EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            bSuccessVal = False
            szErrorVal = objWebRes.m_szError
            Return
        End If

        ' Reached only when the code is eNoError, so the transport error text takes priority over
        ' the empty-body message.
        If objWebRes.m_szData.Length = 0 Then
            bSuccessVal = False
            szErrorVal = "No data received from Neon"
            Return
        End If

        bSuccessVal = True
        szErrorVal = String.Empty
    End Sub

    ''' <summary>
    ''' Finds the prefix that the reply binds to m_szContract and returns it with a trailing colon,
    ''' defaulting to "a:" when the namespace text is absent. For a reply that declares xmlns:a=
    ''' followed by the contract namespace in quotes, the slice taken before the namespace contains
    ''' that declaration. The text after "xmlns:" then starts with a=, and everything before the
    ''' first "=" is "a", so "a:" is returned.
    ''' </summary>
    Private Function GetPrefix(ByVal szData As String) As String
        Dim szPrefixValue As String = "a"
        Dim iPos As Integer = szData.IndexOf(m_szContract)

        If iPos > -1 Then
            ' Mid counts from 1 and IndexOf from 0, so a start of iPos - 10 falls eleven
            ' characters before the namespace. That is enough to include a declaration like
            ' xmlns:a=" with a one-letter prefix.
            Dim szPart As String = Mid(szData, iPos - 10, iPos)
            iPos = szPart.IndexOf("xmlns:")
            ' Mid position iPos + 7 is the first character after the six letters of "xmlns:",
            ' which is where the prefix name starts.
            Dim szName As String = Mid(szPart, iPos + 7)
            iPos = szName.IndexOf("=")
            If iPos > -1 Then
                szPrefixValue = Mid(szName, 1, iPos)
            End If
        End If

        ' If "=" is the first character, the name is empty and no colon is added, so tag lookups
        ' use bare names.
        If szPrefixValue.Length > 0 Then
            szPrefixValue &= ":"
        End If

        Return szPrefixValue
    End Function

#End Region

#Region "Cashdesk Open Status"

    ''' <summary>
    ''' Cash desk state. m_szDateString keeps the GamingDate text exactly as received so it can be
    ''' sent back unchanged, while m_dtGamingDate holds its parsed form.
    ''' </summary>
    Public Class GetCashDeskStatusResponse
        Public m_bSuccess As Boolean
        Public m_szError As String = ""
        Public m_dtGamingDate As DateTime
        Public m_bCashDeskOpen As Boolean
        Public m_szDateString As String = ""
    End Class

    ''' <summary>
    ''' Asks for the cash desk's open state and gaming date through the shared pipeline;
    ''' GetNeonCustomersInCasino calls it to get the gaming date it sends back.
    ''' </summary>
    Public Function GetCashDeskStatus() As GetCashDeskStatusResponse
        Dim szRequest As New Text.StringBuilder
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description
        Dim objResult As New GetCashDeskStatusResponse

        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:GetCashDeskStatus>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:GetCashDeskStatus>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/GetCashDeskStatus")
        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())

        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        ' For a missing element the helper returns an empty string, not Nothing. This check and
        ' the GamingDate check therefore still pass, and the converters receive empty text.
        Dim szCashDeskOpen As String = GetElementsByTagName(xmlDoc, "CashDeskOpen", szPreFix)
        If (szCashDeskOpen IsNot Nothing) Then
            objResult.m_bCashDeskOpen = EposDatabase.cUtilities.StringToBool(szCashDeskOpen)
        End If

        Dim szGamingDate As String = GetElementsByTagName(xmlDoc, "GamingDate", szPreFix)
        If (szGamingDate IsNot Nothing) Then
            ' Raw text kept for GetNeonCustomersInCasino, which sends it back as ig:GamingDate.
            objResult.m_szDateString = szGamingDate
            objResult.m_dtGamingDate = EposDatabase.cUtilities.StringToDateYYMMDD(szGamingDate)
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Returns the text of the first element with the prefixed tag anywhere in the document, or an
    ''' empty string when there is none. It shares its name with XmlDocument's method, but it takes
    ''' the document as an argument and returns a String.
    ''' </summary>
    Private Function GetElementsByTagName(ByVal objXMLDoc As Xml.XmlDocument, _
                                           ByVal szTagName As String, _
                                           ByVal szPreFix As String) As String
        Dim szValue As String = ""
        Dim objList As System.Xml.XmlNodeList = objXMLDoc.GetElementsByTagName(szPreFix & szTagName)
        If (objList IsNot Nothing) AndAlso (objList.Item(0) IsNot Nothing) Then
            szValue = EposDatabase.cUtilities.StringtoString(objList.Item(0).InnerText)
        End If
        Return szValue
    End Function

#End Region

#Region "Cashdesk Requests"

    ''' <summary>
    ''' m_arrCustomers stays Nothing unless at least one customer with a positive number is parsed;
    ''' NeonGetCustomerDataRequest then reports "No Customers".
    ''' </summary>
    Public Class cGetCustomersInCasinoResult
        Public m_bError As Boolean
        Public m_bSuccess As Boolean
        Public m_szError As String
        Public m_arrCustomers() As CustomerData
    End Class

    ''' <summary>
    ''' Lists the customers in the configured casino. It first calls GetCashDeskStatus, a separate
    ''' round trip, for the gaming date, and builds the CustomersInCasino request only if that call
    ''' succeeds. The open or closed state itself is not checked. A failed status call returns its
    ''' error text with no customers.
    ''' </summary>
    Public Function GetNeonCustomersInCasino() As cGetCustomersInCasinoResult

        Dim szRequest As New System.Text.StringBuilder
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description
        Dim statusresponse As GetCashDeskStatusResponse = GetCashDeskStatus()
        If (statusresponse.m_bSuccess) Then

            szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
            szRequest.Append("<soapenv:Header/>")
            szRequest.Append("<soapenv:Body>")
            szRequest.Append("<int:CustomersInCasino>")
            szRequest.Append("<int:request>")
            szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
            szRequest.Append("<ig:Casino>")
            szRequest.Append("<ig:Id>" & m_lCasinoId & "</ig:Id>")
            szRequest.Append("<ig:Name></ig:Name>")
            szRequest.Append("</ig:Casino>")
            ' Gaming date text sent back exactly as the status reply gave it.
            szRequest.Append("<ig:GamingDate>" & statusresponse.m_szDateString & "</ig:GamingDate>")
            szRequest.Append("</int:request>")
            szRequest.Append("</int:CustomersInCasino>")
            szRequest.Append("</soapenv:Body>")
            szRequest.Append("</soapenv:Envelope>")

            ' Parsing, photo loading and the No Customers rule are shared with FindNeonCustomers
            ' through NeonGetCustomerDataRequest; the second argument names the SOAP operation.
            Return NeonGetCustomerDataRequest(szRequest.ToString(), "CustomersInCasino")
        Else
            Dim result As New cGetCustomersInCasinoResult
            result.m_bSuccess = False
            result.m_szError = statusresponse.m_szError
            Return result
        End If

    End Function

    ''' <summary>
    ''' The names are escaped as XML text before they are inserted into the request.
    ''' </summary>
    Public Function FindNeonCustomers(ByVal szForename As String, szSurname As String) As cGetCustomersInCasinoResult

        Dim szRequest As New Text.StringBuilder
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description

        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:FindCustomers>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        ' Escape replaces <, >, ", ' and & with entities, so a name typed as A<B & C is sent as
        ' A&lt;B &amp; C.
        szRequest.Append("<ig:Forename>" & System.Security.SecurityElement.Escape(szForename) & "</ig:Forename>")
        szRequest.Append("<ig:Surname>" & System.Security.SecurityElement.Escape(szSurname) & "</ig:Surname>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:FindCustomers>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        'clear any threaded requests from cash desk status
        m_objWebRequests.ClearThradRequests()

        ' Uses the same parsing and photo batch as the in-casino list, under the FindCustomers
        ' operation.
        Return NeonGetCustomerDataRequest(szRequest.ToString(), "FindCustomers")
    End Function

    ''' <summary>
    ''' Fills one customer's ImageData from a finished threaded photo request. The reply is parsed,
    ''' the first Image element anywhere in it is Base64-decoded, and a non-empty result is cached
    ''' under the customer number. Unlike the single-call path it does not check the Success
    ''' element, and invalid Base64 text leaves ImageData Nothing.
    ''' </summary>
    Private Sub InitImage(ByVal objWebRes As EposWebComms.cWebRequest.cWebRequestResult, ByRef customer As CustomerData)
        ' The raw byte array must be present and non-empty, but the XML is read from the text form
        ' in m_szData.
        If (objWebRes IsNot Nothing) AndAlso (objWebRes.m_arrBytes IsNot Nothing) AndAlso (objWebRes.m_arrBytes.Length > 0) Then

            Dim bSuccess As Boolean = False
            Dim szData As String = objWebRes.m_szData
            ' An empty string is passed for the ByRef error argument, so the error text is
            ' discarded, although LoadDoc still logs the failure.
            Dim xmlDoc As Xml.XmlDocument = LoadDoc(szData, bSuccess, "")
            If bSuccess Then
                Dim prefix As String = Me.GetPrefix(objWebRes.m_szData)
                Dim xmlImage As Xml.XmlNodeList = xmlDoc.GetElementsByTagName(prefix & "Image")

                If (xmlImage IsNot Nothing) AndAlso (xmlImage.Item(0) IsNot Nothing) Then

                    Try
                        customer.ImageData = Convert.FromBase64String(xmlImage.Item(0).InnerText)
                    Catch ex As Exception
                        customer.ImageData = Nothing
                    End Try
                End If
            End If
            ' The ContainsKey check prevents Hashtable.Add from throwing on a duplicate key when
            ' this customer's photo is already cached.
            If (customer.ImageData IsNot Nothing) AndAlso (customer.ImageData.Length > 0) AndAlso (m_arrPhotoCache.ContainsKey(customer.Number) = False) Then
                m_arrPhotoCache.Add(customer.Number, customer.ImageData)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Posts a prebuilt customer query under the given operation name, then turns each CustomerData
    ''' element into a CustomerData object and loads photos. Customers whose Number is not positive
    ''' are dropped. Photos come from the Shared cache when present. The rest are queued as threaded
    ''' GetCustomerImage requests, run together once and decoded by InitImage. Photo failures never
    ''' change m_bSuccess; only an empty customer list does.
    ''' </summary>
    Public Function NeonGetCustomerDataRequest(ByVal szRequest As String, ByVal szRequestName As String) As cGetCustomersInCasinoResult

        Dim objResult As New cGetCustomersInCasinoResult
        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        ' The operation name is appended to the common SOAPAction base, so szRequestName should
        ' match the body element the caller built.
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/" & szRequestName)
        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest)

        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        Else
            'after requesting customers, clear threaded requests for images
            'as some may have been created by the get cash desk status request
            Me.m_objWebRequests.ClearThradRequests()

            Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
            If Not objResult.m_bSuccess Then
                Return objResult
            End If

            Dim szPreFix As String = GetPrefix(objRes.m_szData)

            ' Built once and shared by every photo request queued in the loop.
            Dim objPhotoheaders As New EposWebComms.cWebRequest.cHeaderInfo()
            objPhotoheaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/GetCustomerImage")

            GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
            If Not objResult.m_bSuccess Then
                Return objResult
            End If

            ' Each record's ChildNodes are passed to GetXMLValue, so values are looked up per
            ' customer. GetCustomer, by contrast, searches the whole document.
            Dim objXMLCustomers As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName(szPreFix & "CustomerData")
            If objXMLCustomers IsNot Nothing Then
                For Each objRecord As Xml.XmlNode In objXMLCustomers

                    Dim iArrayCount As Integer
                    Dim objNewCustomer As New CustomerData

                    ' Every field converts in its own Try, so a bad value resets only that field:
                    ' text fields become "", numbers become 0 and Gender becomes Unknown.
                    Try
                        objNewCustomer.Forename = EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "Forename")
                    Catch ex As Exception
                        objNewCustomer.Forename = ""
                    End Try

                    Try
                        objNewCustomer.Surname = EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "Surname")
                    Catch ex As Exception
                        objNewCustomer.Surname = ""
                    End Try
                    Try
                        objNewCustomer.Middlename = EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "Middlename")
                    Catch ex As Exception
                        objNewCustomer.Middlename = ""
                    End Try
                    Try
                        objNewCustomer.Number = EposDatabase.cUtilities.LongFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "Number"))
                    Catch ex As Exception
                        objNewCustomer.Number = 0
                    End Try
                    Try
                        ' The parsed Boolean is stored as CStr text, "True" or "False", because
                        ' the property is a String. Its setter converts the text back with CBool,
                        ' and reading the property then yields "Active" or "Expired".
                        objNewCustomer.ValidMembership = CStr(EposDatabase.cUtilities.BoolFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "ValidMembership")))
                    Catch ex As Exception
                        objNewCustomer.ValidMembership = ""
                    End Try
                    Try
                        objNewCustomer.CompBalance = EposDatabase.cUtilities.DoubleFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "CompBalance"))
                    Catch ex As Exception
                        objNewCustomer.CompBalance = 0
                    End Try
                    Try
                        objNewCustomer.LoyaltyBalance = EposDatabase.cUtilities.DoubleFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "LoyaltyBalance"))
                    Catch ex As Exception
                        objNewCustomer.LoyaltyBalance = 0
                    End Try
                    Try
                        ' Enum.Parse accepts a member name such as "Female" or a numeric string
                        ' such as "2". It is case-sensitive here, so "female" throws and the field
                        ' falls back to Unknown.
                        objNewCustomer.Gender = [Enum].Parse(GetType(Gender), EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "Gender"))
                    Catch ex As Exception
                        objNewCustomer.Gender = Gender.Unknown
                    End Try
                    Try
                        objNewCustomer.Age = EposDatabase.cUtilities.LongFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "Age"))
                    Catch ex As Exception
                        objNewCustomer.Age = 0
                    End Try

                    Try
                        objNewCustomer.MembershipTypeName = EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "MembershipTypeName")
                    Catch ex As Exception
                        objNewCustomer.MembershipTypeName = ""
                    End Try
                    Try
                        objNewCustomer.Title = EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "Title")
                    Catch ex As Exception
                        objNewCustomer.Title = ""
                    End Try
                    Try
                        objNewCustomer.Points = EposDatabase.cUtilities.LongFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "LoyaltyPointsAvailable"))
                    Catch ex As Exception
                        objNewCustomer.Points = 0
                    End Try
                    Try
                        objNewCustomer.FreeplayBalance = EposDatabase.cUtilities.DoubleFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "FreeplayBalance"))
                    Catch ex As Exception
                        objNewCustomer.FreeplayBalance = 0
                    End Try
                    Try
                        objNewCustomer.CardNumber = EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "CardNumber")
                    Catch ex As Exception
                        objNewCustomer.CardNumber = ""
                    End Try
                    Try
                        objNewCustomer.PlayerTierName = EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "PlayerTierName")
                    Catch ex As Exception
                        objNewCustomer.PlayerTierName = ""
                    End Try
                    Try
                        objNewCustomer.HideCompBalance = EposDatabase.cUtilities.BoolFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "HideCompBalance"))
                    Catch ex As Exception
                        objNewCustomer.HideCompBalance = False
                    End Try
                    Try
                        objNewCustomer.CashBalance = EposDatabase.cUtilities.DoubleFromString(EposDatabase.cUtilities.GetXMLValue(objRecord.ChildNodes, szPreFix & "CashlessBalance"))
                    Catch ex As Exception
                        objNewCustomer.CashBalance = 0
                    End Try

                    ' Records whose Number is 0 or negative are skipped, including those where the
                    ' Number conversion threw, so m_arrCustomers holds only positive numbers.
                    If (objNewCustomer.Number > 0) Then
                        If (objResult.m_arrCustomers Is Nothing) Then
                            iArrayCount = 0
                        Else
                            iArrayCount = objResult.m_arrCustomers.Length
                        End If

                        ' The array grows by one per kept customer; for the second kept customer
                        ' iArrayCount is 1 and the bounds become 0 to 1.
                        ReDim Preserve objResult.m_arrCustomers(iArrayCount)
                        objResult.m_arrCustomers(iArrayCount) = objNewCustomer

                        ' Cached photos are attached at once and get no threaded request, so the
                        ' ImageData Is Nothing test below passes over them.
                        If m_arrPhotoCache.ContainsKey(objNewCustomer.Number) Then
                            objNewCustomer.ImageData = m_arrPhotoCache(objNewCustomer.Number)
                        Else
                            ' The queued request is keyed by the customer number as text, the same
                            ' key GetThreadResult uses below; its body is the GetCustomerImage
                            ' envelope from ImageRequest.
                            m_objWebRequests.AddThreadRequest(Me.m_szWebServiceURL, objPhotoheaders, "text/xml;charset=UTF-8", "", CStr(objNewCustomer.Number), ImageRequest(objNewCustomer.Number), True)
                        End If
                    End If

                Next

                If objResult.m_arrCustomers IsNot Nothing Then
                    If (objResult.m_arrCustomers.Length > 0) Then

                        ' Runs all queued photo requests once. It receives the raw timeout plus
                        ' ten and the raw timeout, so a 15-second setting passes 25 and 15.
                        Me.m_objWebRequests.DoThreadWork(m_iTimeOutSeconds + 10, m_iTimeOutSeconds, m_szAppPath, gblOptions.szVersionString)

                        ' CustomerData is a class, so InitImage writes into the same objects that
                        ' m_arrCustomers holds.
                        For Each objCustomer As CustomerData In objResult.m_arrCustomers

                            If (objCustomer.ImageData Is Nothing) Then
                                ' A Nothing result for a queued number leaves that customer
                                ' without a photo, and the list still succeeds.
                                Dim objWebReq As EposWebComms.cWebRequest.cMultiWebRequest = Me.m_objWebRequests.GetThreadResult(CStr(objCustomer.Number))
                                If (objWebReq IsNot Nothing) Then
                                    Me.InitImage(objWebReq.m_objResult, objCustomer)
                                End If
                            End If

                        Next
                    Else
                        objResult.m_bSuccess = False
                        objResult.m_szError = "No Customers"
                    End If
                Else
                    ' Reached when no record had a positive Number. The service reply itself
                    ' succeeded, but the caller sees a failure with "No Customers".
                    objResult.m_bSuccess = False
                    objResult.m_szError = "No Customers"
                End If
            End If
            Return objResult
        End If
    End Function

#End Region

#Region "Customer Image"

    ''' <summary>
    ''' Builds the GetCustomerImage envelope for one customer number; it is used both for queued
    ''' photo requests and for the single call in GetNeonCustomerImage.
    ''' </summary>
    Private Function ImageRequest(ByVal iCustomerNumber As Integer) As String

        Dim szRequest As New System.Text.StringBuilder
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description

        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:GetCustomerImage>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("<ig:CustomerNumber>" & iCustomerNumber.ToString & "</ig:CustomerNumber>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:GetCustomerImage>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        Return szRequest.ToString()

    End Function

    ''' <summary>
    ''' m_arrImage is Nothing on every failure. m_szError may still be empty, for example when the
    ''' reply succeeded but held no usable Image.
    ''' </summary>
    Public Class cGetCustomerImageResult
        Public m_bSuccess As Boolean
        Public m_arrImage() As Byte
        Public m_szError As String = ""
    End Class

    ''' <summary>
    ''' Returns one customer's photo, first from the Shared cache and otherwise from a
    ''' GetCustomerImage call through the shared pipeline, caching a decoded result. A number of 0
    ''' or less fails with "No Customer Number" before any call is made.
    ''' </summary>
    Public Function GetNeonCustomerImage(ByVal iCustomerNumber As Integer) As cGetCustomerImageResult

        Dim objResult As New cGetCustomerImageResult

        If (iCustomerNumber > 0) Then

            If m_arrPhotoCache.ContainsKey(iCustomerNumber) Then
                ' DirectCast returns the cached array itself, not a copy, so changes a caller
                ' makes to these bytes also change the cached photo.
                objResult.m_arrImage = DirectCast(m_arrPhotoCache.Item(iCustomerNumber), Byte())
                objResult.m_bSuccess = True
                objResult.m_szError = ""
                Return objResult
            End If

            Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
            objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/GetCustomerImage")
            Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, ImageRequest(iCustomerNumber))

            HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
            If Not objResult.m_bSuccess Then
                Return objResult
            End If

            Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
            If Not objResult.m_bSuccess Then
                Return objResult
            End If

            Dim szPreFix As String = GetPrefix(objRes.m_szData)
            GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
            If Not objResult.m_bSuccess Then
                Return objResult
            End If

            Dim objList As System.Xml.XmlNodeList = xmlDoc.GetElementsByTagName(szPreFix & "Image")
            Try
                ' A missing Image element makes Item(0) Nothing, so reading InnerText throws.
                ' Invalid Base64 makes FromBase64String throw FormatException. Both cases end in
                ' the Catch with no image.
                objResult.m_arrImage = Convert.FromBase64String(objList.Item(0).InnerText)
            Catch ex As Exception
                objResult.m_arrImage = Nothing
            End Try

            ' No error text is set here, so a reply without a usable image fails with the empty
            ' text left by GetResponse.
            If objResult.m_arrImage Is Nothing Then
                objRes.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError
                objResult.m_bSuccess = False
                objResult.m_arrImage = Nothing
                Return objResult
            Else
                ' Guarded because Hashtable.Add throws on a key that is already present.
                If m_arrPhotoCache.ContainsKey(iCustomerNumber) = False Then
                    m_arrPhotoCache.Add(iCustomerNumber, objResult.m_arrImage)
                End If
            End If
        Else
            objResult.m_bSuccess = False
            objResult.m_arrImage = Nothing
            objResult.m_szError = "No Customer Number"
        End If

        Return objResult

    End Function

#End Region

#Region "Web Request Functions"

    ''' <summary>
    ''' Sends one POST: it applies the raw timeout to the helper and logs the URL, the whole body,
    ''' the timeout and each header. It then posts as text/xml in UTF-8 and logs the outcome with
    ''' the status code. The helper's result is returned unchanged for HandleWebResponse to judge.
    ''' </summary>
    Private Function MakePostCall(ByVal objHeaders As EposWebComms.cWebRequest.cHeaderInfo, ByVal szRequest As String) As EposWebComms.cWebRequest.cWebRequestResult

        ' Set on every post, so a later change to WebServiceTimeout takes effect from the next
        ' request.
        m_objWebRequests.TimeOutSeconds = m_iTimeOutSeconds

        ' The full request body goes into the log, including any names or card numbers the request
        ' carries.
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "POST: " & m_szWebServiceURL & " DATA: " & szRequest & " TimeOut: " & m_iTimeOutSeconds)
        If (objHeaders.m_arrHeaders IsNot Nothing) Then
            For Each objHeader As EposWebComms.cWebRequest.cHeaderInfo.cHeaderInfoRec In objHeaders.m_arrHeaders
                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "Header: " & objHeader.HeaderName & " Val: " & objHeader.HeaderValue)
            Next
        End If

        Dim objResult As EposWebComms.cWebRequest.cWebRequestResult = Me.m_objWebRequests.DoPostRequest(m_szWebServiceURL, objHeaders, szRequest, "text/xml;charset=UTF-8", String.Empty)
        ' Only eError is logged as an error. Any other code, including codes that
        ' HandleWebResponse treats as a failure, is logged as POST OK together with the body.
        If (objResult.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError) Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "POST ERROR: " & objResult.m_szError & " CODE: " & objResult.m_iStatusCode)
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "POST OK: " & objResult.m_szData & " CODE: " & objResult.m_iStatusCode)
        End If

        Return objResult

    End Function

#End Region

#Region "Get Customer"

    ''' <summary>
    ''' Reads the card number as hexadecimal text through the &amp;h prefix and accepts it when the
    ''' value is nonzero. "1A2B" parses to 6699 and passes, and "0" gives 0 and fails. Text CLng
    ''' cannot read, such as "XYZ", throws and also fails.
    ''' </summary>
    Public Function IsCardValid(ByVal szCardNo As String) As Boolean

        Dim lVal As Int64 = 0
        Try
            lVal = CLng("&h" & szCardNo)
        Catch ex As Exception
            lVal = 0
        End Try

        If (lVal <> 0) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' m_objCustomer starts as an empty CustomerData, so callers receive an object even when the
    ''' lookup fails.
    ''' </summary>
    Public Class cGetCustomerResult
        Public m_bSuccess As Boolean
        Public m_szError As String
        Public m_objCustomer As CustomerData = New CustomerData()
    End Class

    ''' <summary>
    ''' Looks up one customer by card: it validates the card text, sends GetCustomer with
    ''' CustomerNumber 0 and runs the shared pipeline. It then reads each field from the first
    ''' matching element anywhere in the reply. A missing or non-positive Number fails with a
    ''' not-found message naming the card. Otherwise a photo is attached from the cache or from a
    ''' second call, and a photo failure leaves the lookup successful.
    ''' </summary>
    Public Function GetCustomer(ByVal szCardNo As String) As cGetCustomerResult


        Dim objResult As New cGetCustomerResult

        ' An invalid card fails before any network call.
        If Not IsCardValid(szCardNo) Then
            objResult.m_szError = "Invalid Card Number"
            objResult.m_bSuccess = False
            Return objResult
        End If

        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description
        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/GetCustomer")
        Dim szRequest As New Text.StringBuilder

        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:GetCustomer>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("<ig:CardNumber>" & szCardNo & "</ig:CardNumber>")
        szRequest.Append("<ig:CustomerNumber>0</ig:CustomerNumber>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:GetCustomer>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")


        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())
        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If
        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If


        If objResult.m_objCustomer IsNot Nothing Then

            ' GetXMLNodeElement returns Nothing for an absent tag, so Item(0) below is read only
            ' when at least one element exists.
            Dim objXMLList As System.Xml.XmlNodeList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "Number")
            If objXMLList IsNot Nothing Then
                ' Number stays 0 when the element is missing, which leads to the not-found branch.
                objResult.m_objCustomer.Number = EposDatabase.cUtilities.IntFromString(objXMLList.Item(0).InnerText)
            End If

            ' Only a positive Number counts as a found customer; all the other fields and the
            ' photo are read only in this case.
            If objResult.m_objCustomer.Number > 0 Then

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "Forename")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.Forename = EposDatabase.cUtilities.StringtoString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "Surname")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.Surname = EposDatabase.cUtilities.StringtoString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "ValidMembership")
                If objXMLList IsNot Nothing Then
                    ' Lower-cased text such as "true" goes to the ValidMembership setter, which
                    ' converts it with CBool.
                    objResult.m_objCustomer.ValidMembership = objXMLList.Item(0).InnerText.ToLower()

                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "CompBalance")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.CompBalance = EposDatabase.cUtilities.DoubleFromString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "LoyaltyBalance")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.LoyaltyBalance = EposDatabase.cUtilities.DoubleFromString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "CardNumber")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.CardNumber = EposDatabase.cUtilities.StringtoString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "Title")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.Title = EposDatabase.cUtilities.StringtoString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "Age")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.Age = EposDatabase.cUtilities.LongFromString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "MembershipTypeName")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.MembershipTypeName = EposDatabase.cUtilities.StringtoString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "Gender")
                If objXMLList IsNot Nothing Then
                    Try
                        ' Same Enum.Parse rule as in the list parse: case-sensitive names or
                        ' numeric text, with Unknown on failure.
                        objResult.m_objCustomer.Gender = [Enum].Parse(GetType(Gender), objXMLList.Item(0).InnerText)
                    Catch ex As Exception
                        objResult.m_objCustomer.Gender = Gender.Unknown
                    End Try
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "CashlessBalance")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.CashBalance = EposDatabase.cUtilities.DoubleFromString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "FreeplayBalance")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.FreeplayBalance = EposDatabase.cUtilities.DoubleFromString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "HideCompBalance")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.HideCompBalance = EposDatabase.cUtilities.BoolFromString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "LoyaltyPointsAvailable")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.Points = EposDatabase.cUtilities.LongFromString(objXMLList.Item(0).InnerText)
                End If

                objXMLList = GetXMLNodeElement(objRes, xmlDoc, szPreFix & "PlayerTierName")
                If objXMLList IsNot Nothing Then
                    objResult.m_objCustomer.PlayerTierName = EposDatabase.cUtilities.StringtoString(objXMLList.Item(0).InnerText)
                End If

                If objResult.m_objCustomer IsNot Nothing Then
                    ' Served from the Shared cache when present and otherwise fetched in a second
                    ' round trip; a failure here does not change the customer result.
                    Dim objPhotoresp As cGetCustomerImageResult = Me.GetNeonCustomerImage(objResult.m_objCustomer.Number)
                    If objPhotoresp.m_bSuccess Then
                        objResult.m_objCustomer.ImageData = objPhotoresp.m_arrImage
                    End If
                End If
            Else
                objResult.m_szError = "Customer does not exist for card: " & szCardNo
                objResult.m_bSuccess = False
            End If
        Else
            objResult.m_szError = "Customer does not exist for card: " & szCardNo
            objResult.m_bSuccess = False
        End If

        Return objResult


    End Function

#End Region

#Region "Transaction Posting"

    ''' <summary>
    ''' Builds a transaction reference from the global location code, the ECR number padded to two
    ''' digits, today's date and the next value of the cControl counter. The date is written as the
    ''' year, a two-digit month and a two-digit day. ECR 3 with counter 57 at location LOC gives
    ''' LOC-03-YYYYMMDD-57. Each call uses up a counter value, whether or not the request that
    ''' carries it succeeds.
    ''' </summary>
    Private Function GenerateRef() As String

        Dim objControl As New cControl()
        Dim lRef As Long = objControl.NextNumber(cControl.ControlTypes.NeonTransactionRefNo)
        objControl.Close()
        ' PadLeft never truncates, so ECR 123 stays 123. The location code comes from the global
        ' options, not from m_szLocationCode.
        Return EposDatabase.cGlobalOptions.GetOption.LocationCode & "-" & m_objThisEcr.EcrNo.ToString.PadLeft(2, "0"c) & "-" & Date.Now.Year & Date.Now.Month.ToString.PadLeft(2, "0"c) & Date.Now.Day.ToString.PadLeft(2, "0"c) & "-" & lRef


    End Function

    ''' <summary>
    ''' Outcome of a redemption. m_szRef holds the generated reference even when the call fails, so
    ''' a caller can pass it to VoidTransaction.
    ''' </summary>
    Class cCheckCustomerResult
        Public m_bSuccess As Boolean
        Public m_szError As String = String.Empty
        Public m_szRef As String = String.Empty
    End Class

    ''' <summary>
    ''' Posts a CompRedemption for the checked-in customer. The request carries a new reference,
    ''' sent as both Comment and Reference, the cost, the customer number from the transaction item,
    ''' and a fixed item with quantity 1. The result carries the reference and the outcome of the
    ''' shared pipeline.
    ''' </summary>
    Public Function CompRedemption(ByRef objCheckedinCustomer As cTransItem, ByVal dValue As Double, ByVal lItemPostingCode As Long) As cCheckCustomerResult

        Dim objResult As New cCheckCustomerResult
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description

        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/CompRedemption")

        ' Generated before the request is built and returned even when the post fails.
        objResult.m_szRef = Me.GenerateRef()

        Dim szRequest As New Text.StringBuilder
        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:CompRedemption>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("<ig:Comment>" & objResult.m_szRef & "</ig:Comment>")
        ' The Cost is formatted with the invariant culture, so 12.5 is always sent as "12.5",
        ' whatever the current culture.
        szRequest.Append("<ig:Cost>" & dValue.ToString(Globalization.CultureInfo.InvariantCulture) & "</ig:Cost>")
        szRequest.Append("<ig:CustomerNumber>" & objCheckedinCustomer.CustomerNo & "</ig:CustomerNumber>")

        ' Appends the fixed Item element, with the given posting code as its Id.
        AddItemJson(szRequest, lItemPostingCode)


        szRequest.Append("<ig:Quantity>1</ig:Quantity>")
        szRequest.Append("<ig:Reference>" & objResult.m_szRef & "</ig:Reference>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:CompRedemption>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())
        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If
        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Return objResult

    End Function

    Class cVoidTransactionResult
        Public m_bSuccess As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Voids an earlier posting by its reference, such as the m_szRef from CompRedemption or
    ''' LoyaltyRedemption, through the shared pipeline.
    ''' </summary>
    Public Function VoidTransaction(ByRef szReference As String) As cVoidTransactionResult

        Dim objResult As New cVoidTransactionResult
        Dim szRequest As New Text.StringBuilder
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description

        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/VoidTransaction")

        ' With an empty reference no envelope is built, but the empty body is still posted and the
        ' reply decides the result.
        If szReference.Length > 0 Then
            szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
            szRequest.Append("<soapenv:Header/>")
            szRequest.Append("<soapenv:Body>")
            szRequest.Append("<int:VoidTransaction>")
            szRequest.Append("<int:request>")
            szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
            szRequest.Append("<ig:Reference>" & szReference & "</ig:Reference>")
            szRequest.Append("</int:request>")
            szRequest.Append("</int:VoidTransaction>")
            szRequest.Append("</soapenv:Body>")
            szRequest.Append("</soapenv:Envelope>")
        End If

        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())
        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If
        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Mirrors CompRedemption step for step, including a new reference sent as both Comment and
    ''' Reference; only the operation name in the header and the body differs.
    ''' </summary>
    Public Function LoyaltyRedemption(ByRef objCheckedinCustomer As cTransItem, ByVal dValue As Double, ByVal lItemPostingCode As Long) As cCheckCustomerResult
        Dim objResult As New cCheckCustomerResult

        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/LoyaltyRedemption")
        objResult.m_szRef = Me.GenerateRef()

        'Build requestString
        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description
        Dim szRequest As New Text.StringBuilder
        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:LoyaltyRedemption>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("<ig:Comment>" & objResult.m_szRef & "</ig:Comment>")
        szRequest.Append("<ig:Cost>" & dValue.ToString(Globalization.CultureInfo.InvariantCulture) & "</ig:Cost>")
        szRequest.Append("<ig:CustomerNumber>" & objCheckedinCustomer.CustomerNo & "</ig:CustomerNumber>")

        AddItemJson(szRequest, lItemPostingCode)

        szRequest.Append("<ig:Quantity>1</ig:Quantity>")
        szRequest.Append("<ig:Reference>" & objResult.m_szRef & "</ig:Reference>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:LoyaltyRedemption>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())
        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If
        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' m_bConnectionError copies the helper's connect-error flag, so a caller can tell a connection
    ''' failure apart from other failures. Only PostHospitalityTransaction sets it.
    ''' </summary>
    Public Class cHospitalityTransactionResult
        Public m_bSuccess As Boolean
        Public m_bConnectionError As Boolean
        Public m_szError As String
    End Class

    ''' <summary>
    ''' Posts an already built HospitalityTransaction envelope as given and runs the shared pipeline
    ''' on the reply.
    ''' </summary>
    Public Function PostHospitalityTransaction(ByVal szRequest As String) As cHospitalityTransactionResult

        Dim objResult As New cHospitalityTransactionResult

        Dim objHeaders As New EposWebComms.cWebRequest.cHeaderInfo()
        objHeaders.AddHeader("SOAPAction", "http://www.IntelligentGaming.co.uk/HospitalityService/HospitalityTransaction")

        Dim objRes As EposWebComms.cWebRequest.cWebRequestResult = MakePostCall(objHeaders, szRequest.ToString())
        ' Copied before any early return, so it is filled for every outcome, including HTTP and
        ' parse failures.
        objResult.m_bConnectionError = objRes.m_bConnectError

        HandleWebResponse(objRes, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Dim xmlDoc As Xml.XmlDocument = LoadDoc(objRes.m_szData, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If
        Dim szPreFix As String = GetPrefix(objRes.m_szData)
        GetResponse(szPreFix, xmlDoc, objResult.m_bSuccess, objResult.m_szError)
        If Not objResult.m_bSuccess Then
            Return objResult
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Appends the ig:Item element shared by both redemptions and the hospitality transaction:
    ''' FixedPrice false, the posting code as Id, a fixed name and Redeemable true.
    ''' </summary>
    Private Sub AddItemJson(ByRef szRequest As Text.StringBuilder, lItemPostingCode As Long)
        szRequest.Append("<ig:Item>")
        szRequest.Append("<ig:FixedPrice>false</ig:FixedPrice>")
        szRequest.Append("<ig:Id>" & lItemPostingCode & "</ig:Id>")
        ' The ampersand is written as &amp; so the envelope stays well-formed; once parsed, the
        ' name reads F&B Spend.
        szRequest.Append("<ig:Name>F&amp;B Spend</ig:Name>")
        szRequest.Append("<ig:Redeemable>true</ig:Redeemable>")
        szRequest.Append("</ig:Item>")
    End Sub

    ''' <summary>
    ''' Works out how much of the sale the customer paid outside the wallet and card media. When
    ''' that amount is positive, it builds a HospitalityTransaction envelope and writes it to the
    ''' ECR's sales file; nothing is posted here. A non-positive amount returns success with nothing
    ''' written. A failed open or write returns the file writer's LastError.
    ''' </summary>
    Public Function CreateTransactionData(ByRef objCheckedinCustomer As cTransItem, ByRef objTrans As cTransaction, ByVal szTransFinalizedDate As String, ByVal lTransNo As Long, ByVal lItemPostingCode As Long, dTotalToPay As Decimal) As cHospitalityTransactionResult

        Dim objResult As New cHospitalityTransactionResult
        Dim objTotals As cTotals = objTrans.getMediaTotal(cMediaRec.eNumMediaTypes.eClosingWallet, False, True)
        Dim objLoadTotals As cTotals = objTrans.getMediaTotal(cMediaRec.eNumMediaTypes.eRegisteredOnCard, False, True)
        Dim objGameSaveTotals As cTotals = objTrans.getMediaTotal(cMediaRec.eNumMediaTypes.eNcrCard, False, True)
        Dim dTotalClosingWalletAmount As Double = objTotals.dValue + objGameSaveTotals.dValue
        Dim dTotalLoyaltyPaid As Double = objLoadTotals.dValue + dTotalClosingWalletAmount
        ' Example: dTotalToPay 50, closing wallet 10, NCR card 5 and registered-on-card 15 give a
        ' closing amount of 15, loyalty paid of 30 and customer paid of 20. The loyalty sum
        ' becomes a Decimal for this subtraction, which drops floating-point remainders.
        Dim dTotalCustomerPaid As Double = CDbl(dTotalToPay - CDec(dTotalLoyaltyPaid))


        ' A zero or negative amount, for example when those media cover the whole sale, ends here
        ' as success. This happens before a reference is generated, so no counter value is used
        ' up.
        If dTotalCustomerPaid <= 0 Then
            objResult.m_bSuccess = True
            objResult.m_szError = ""
            Return objResult
        End If

        Dim szEcrInformation As String = m_objThisEcr.EcrNo & "-" & m_objThisEcr.Description
        Dim szRequest As New Text.StringBuilder
        Dim szRef As String = Me.GenerateRef()
        Dim dCasinoPaid As Double = 0
        'Build requestString
        szRequest.Append("<soapenv:Envelope xmlns:soapenv='http://schemas.xmlsoap.org/soap/envelope/' xmlns:int='http://www.IntelligentGaming.co.uk' xmlns:ig='" & Me.m_szContract & "'>")
        szRequest.Append("<soapenv:Header/>")
        szRequest.Append("<soapenv:Body>")
        szRequest.Append("<int:HospitalityTransaction>")
        szRequest.Append("<int:request>")
        szRequest.Append("<ig:ComputerName>" & szEcrInformation & "</ig:ComputerName>")
        szRequest.Append("<ig:Casino>")
        szRequest.Append("<ig:Id>" & m_lCasinoId & "</ig:Id>")
        szRequest.Append("<ig:Name></ig:Name>")
        szRequest.Append("</ig:Casino>")
        ' CasinoPaid is always 0. It is concatenated without the invariant culture, which for 0
        ' still gives "0".
        szRequest.Append("<ig:CasinoPaid>" & dCasinoPaid & "</ig:CasinoPaid>")
        szRequest.Append("<ig:Comment>" & lTransNo.ToString & "</ig:Comment>") ' Trans No
        szRequest.Append("<ig:CustomerNumber>" & objCheckedinCustomer.CustomerNo & "</ig:CustomerNumber>")
        ' Formatted with the invariant culture like the redemption Cost, so 20.5 is written as
        ' 20.5 in any culture.
        szRequest.Append("<ig:CustomerPaid>" & dTotalCustomerPaid.ToString(Globalization.CultureInfo.InvariantCulture) & "</ig:CustomerPaid>")
        szRequest.Append("<ig:GamingDate>" & szTransFinalizedDate & "</ig:GamingDate>") ' cash_deskdate on payment requests response
        AddItemJson(szRequest, lItemPostingCode)
        szRequest.Append("<ig:Reference>" & szRef & "</ig:Reference>")
        szRequest.Append("</int:request>")
        szRequest.Append("</int:HospitalityTransaction>")
        szRequest.Append("</soapenv:Body>")
        szRequest.Append("</soapenv:Envelope>")

        If szRequest.Length > 0 Then
            'write request to file
            Dim objFileWriter As New cSalesFileWriter(cSalesFileWriter.eNumType.ePlaytechNeonTransData, gblOptions.szAppPath, m_objThisEcr.BusinessDate, m_objThisEcr.EcrNo, 0, "txt")
            ' The file writer is chosen by the sales-file type, the app path, the ECR's business
            ' date and the ECR number; the envelope is written as one line.
            If objFileWriter.OpenFile Then
                If Not objFileWriter.WriteLine(szRequest.ToString) Then
                    objResult.m_bSuccess = False
                    objResult.m_szError = objFileWriter.LastError
                Else
                    objResult.m_bSuccess = True
                    objResult.m_szError = ""
                End If
            Else
                objResult.m_bSuccess = False
                objResult.m_szError = objFileWriter.LastError
            End If
            ' Closed on every path, including when opening failed.
            objFileWriter.CloseFile()
        Else
            objResult.m_bSuccess = True
            objResult.m_szError = ""
        End If

        Return objResult

    End Function

#End Region

#Region "Utility Functions"

    ''' <summary>
    ''' Returns the elements with the given qualified tag anywhere in the document, or Nothing when
    ''' there are none or the lookup throws. A result that is not Nothing always has at least one
    ''' node, so callers may read Item(0).
    ''' </summary>
    Private Function GetXMLNodeElement(ByRef objWebRes As EposWebComms.cWebRequest.cWebRequestResult, objXMLDoc As Xml.XmlDocument, xmlTag As String) As System.Xml.XmlNodeList
        Dim xmlNodes As System.Xml.XmlNodeList

        Try
            xmlNodes = objXMLDoc.GetElementsByTagName(xmlTag)
        Catch
            xmlNodes = Nothing
        End Try


        ' An empty list is turned into Nothing, which lets GetCustomer test presence with a single
        ' IsNot Nothing check.
        If xmlNodes IsNot Nothing AndAlso xmlNodes.Count < 1 Then
            Return Nothing
        Else
            Return xmlNodes
        End If
    End Function


#End Region

#Region "Customer Data"

    ''' <summary>
    ''' Holds one customer's fields from either the list parse or GetCustomer; ImageData is filled
    ''' later from the Shared cache or from a photo reply.
    ''' </summary>
    Public Class CustomerData
        Private m_iCustomerNumber As Integer
        Private m_szForename As String
        Private m_szSurname As String
        Private m_szMiddleName As String
        Private m_bValidMembership As Boolean
        Private m_eGender As cPlaytechNeonRequests.Gender
        ''' <summary>
        ''' Nullable: GetCustomer leaves it Nothing when the reply has no Age element, while the
        ''' list parse sets 0 when conversion throws.
        ''' </summary>
        Private m_iAge As Nullable(Of Integer)
        Private m_szMembershipTypeName As String
        Private m_dLoyaltyBalace As Double
        Private m_dCompBalace As Double
        Private m_szTitle As String
        Private m_iLoyaltyPointsAvailable As Integer
        Private m_szCardNumber As String
        Private m_dFreeplayBalance As Double
        Private m_szPlayerTierName As String
        Private m_dCashBalance As Double
        Private m_bHideCompBalance As Boolean
        Private m_arrImage() As Byte

        Public Property ImageData() As Byte()
            Get
                Return m_arrImage
            End Get
            Set(ByVal value As Byte())
                m_arrImage = value
            End Set
        End Property

        Public Property Number() As Integer
            Get
                Return m_iCustomerNumber
            End Get
            Set(ByVal value As Integer)
                m_iCustomerNumber = value
            End Set
        End Property

        Public Property Forename() As String
            Get
                Return m_szForename
            End Get
            Set(ByVal value As String)
                m_szForename = value
            End Set
        End Property

        Public Property Surname() As String
            Get
                Return m_szSurname
            End Get
            Set(ByVal value As String)
                m_szSurname = value
            End Set
        End Property

        Public Property Middlename() As String
            Get
                Return m_szMiddleName
            End Get
            Set(ByVal value As String)
                m_szMiddleName = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as a Boolean but exposed as text. Reading gives "Active" or "Expired", and
        ''' writing goes through CBool, so text that is written is not what reads back.
        ''' </summary>
        Public Property ValidMembership() As String
            Get
                If m_bValidMembership Then
                    Return "Active"
                Else
                    Return "Expired"
                End If
            End Get
            Set(ByVal value As String)
                ' CBool accepts "True" or "False" in any case, and numeric text where "0" is False
                ' and other numbers are True; any other text throws InvalidCastException.
                m_bValidMembership = CBool(value)
            End Set
        End Property

        Public Property Gender() As cPlaytechNeonRequests.Gender
            Get
                Return m_eGender
            End Get
            Set(ByVal value As cPlaytechNeonRequests.Gender)
                m_eGender = value
            End Set
        End Property

        Public Property Age() As Nullable(Of Integer)
            Get
                Return m_iAge
            End Get
            Set(ByVal value As Nullable(Of Integer))
                m_iAge = value
            End Set
        End Property

        Public Property MembershipTypeName() As String
            Get
                Return m_szMembershipTypeName
            End Get
            Set(ByVal value As String)
                m_szMembershipTypeName = value
            End Set
        End Property

        Public Property LoyaltyBalance() As Double
            Get
                Return m_dLoyaltyBalace
            End Get
            Set(ByVal value As Double)
                m_dLoyaltyBalace = value
            End Set
        End Property

        Public Property CompBalance() As Double
            Get
                Return m_dCompBalace
            End Get
            Set(ByVal value As Double)
                m_dCompBalace = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return m_szTitle
            End Get
            Set(ByVal value As String)
                m_szTitle = value
            End Set
        End Property

        Public Property Points() As Integer
            Get
                Return m_iLoyaltyPointsAvailable
            End Get
            Set(ByVal value As Integer)
                m_iLoyaltyPointsAvailable = value
            End Set
        End Property

        Public Property CardNumber() As String
            Get
                Return m_szCardNumber
            End Get
            Set(ByVal value As String)
                m_szCardNumber = value
            End Set
        End Property

        Public Property FreeplayBalance() As Double
            Get
                Return m_dFreeplayBalance
            End Get
            Set(ByVal value As Double)
                m_dFreeplayBalance = value
            End Set
        End Property

        Public Property PlayerTierName() As String
            Get
                Return m_szPlayerTierName
            End Get
            Set(ByVal value As String)
                m_szPlayerTierName = value
            End Set
        End Property

        Public Property HideCompBalance() As Boolean
            Get
                Return m_bHideCompBalance
            End Get
            Set(ByVal value As Boolean)
                m_bHideCompBalance = value
            End Set
        End Property

        Public Property CashBalance() As Double
            Get
                Return m_dCashBalance
            End Get
            Set(ByVal value As Double)
                m_dCashBalance = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The numeric values matter because Enum.Parse also accepts digits: "1" gives Male and "2"
    ''' gives Female. Unknown is also the fallback whenever parsing fails.
    ''' </summary>
    Public Enum Gender As Integer
        Unknown = 0
        Male = 1
        Female = 2
    End Enum

#End Region

End Class
