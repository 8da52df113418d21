' Builds XML requests for a YOYO payment service, posts them over HTTP and reads the XML replies
' into result objects. An instance holds the terminal, endpoint, credentials and one cWebRequest,
' all set up in its constructor. MakePayment and DoReversal block while they post through that
' cWebRequest and return a cPaymentResult. MakeYOYOTransArray turns a transaction's lines into the
' item and payment arrays those calls send. The nested cProcessYOYOCommand posts a final basket
' registration on a new thread and raises OnSendComplete when it finishes; SendFailedRequests
' reposts XML files left in a FailedYOYO folder. Each reply passes on a listed messageId, or
' otherwise only with a COMPLETED status.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Xml
Imports EposDatabase
Imports EposWebComms.cWebRequest

''' <summary>
''' Needs a non-null cECRRec in New, because the constructor reads its EcrNo for the web request's
''' terminal number. After construction every request from this instance goes to m_szBaseURL with
''' the same credentials.
''' </summary>
Public Class cYOYORequests
    Implements IDisposable


    ''' <summary>
    ''' Terminal record given to New. Its EcrNo is written as tillId in each request and set as the
    ''' web request's Terminal.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    Private m_szAppPath As String
    ''' <summary>
    ''' MakePayment and DoReversal post to this URL exactly as given; only MakeURL adds a path to
    ''' it.
    ''' </summary>
    Private m_szBaseURL As String
    Private m_szVersion As String
    ''' <summary>
    ''' Written as clientId into every request built by this instance.
    ''' </summary>
    Private m_szClientID As String
    ''' <summary>
    ''' Written raw into the apiKey element of every request. MaskAPIKey hides it before the request
    ''' text reaches the log.
    ''' </summary>
    Private m_szAPIKey As String
    ''' <summary>
    ''' Passed to the shared web request as TimeOutSeconds in New.
    ''' </summary>
    Private m_iTimeOut As Integer
    Private m_szLocation As String
    Private m_szCompanyCode As String


    ''' <summary>
    ''' Created once in New with location, terminal, company code and timeout. MakePayment and
    ''' DoReversal both post through this one object.
    ''' </summary>
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing

    ' Hides the api key before a request is written to the log
    Friend Shared Function MaskAPIKey(ByVal szData As String) As String
        ' A null input returns an empty string, so the log lines that concatenate the result still
        ' work.
        If szData Is Nothing Then Return String.Empty
        ' The lazy .*? stops at the first closing tag, so each apiKey element is masked on its
        ' own. For example, <apiKey>abc</apiKey> becomes <apiKey>****</apiKey>, and text outside
        ' the element is left as it was.
        Return Text.RegularExpressions.Regex.Replace(szData, "<apiKey>.*?</apiKey>", "<apiKey>****</apiKey>")
    End Function

    ''' <summary>
    ''' Outcome of one final-transaction post. DoPostRequest sets m_bError and m_szError and copies
    ''' status, statusMessage and messageId from the reply's result element.
    ''' SendFinalTransactionProc sets m_lTransID from the transaction id it was given.
    ''' </summary>
    Public Class cSendFinalTransactionResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_lTransID As Long
        Public m_szMessageID As String
        Public m_szStatusMessage As String
        Public m_szStatus As String
    End Class

    ''' <summary>
    ''' Keeps a copy of one final send's inputs in fields, because SendFinalTransactionProc runs as
    ''' a ThreadStart and cannot take arguments. The outer class also creates instances of it only
    ''' to call CreateYOYORequest.
    ''' </summary>
    Public Class cProcessYOYOCommand

        Private m_szLocation As String
        Private m_iEcrNo As Integer
        Private m_szCompanyCode As String
        Private m_iTimeOut As Integer
        Private m_szBaseURL As String
        Private m_dValue As Double
        ''' <summary>
        ''' Read from the global currency settings on the caller's thread. The worker thread then
        ''' looks it up to get the currency code it sends.
        ''' </summary>
        Private m_szBaseCurrency As String
        Private m_arrTransItems As cYOYORequests.cPaymentResult.cYOYOTransItem()
        Private m_arrPaymentItems As cYOYORequests.cPaymentResult.cYOYOPayItem()
        Private m_objCurrentClerk As cClerkRec
        Private m_lTransactionID As Long
        Private m_szAppPath As String
        Private m_szVersionString As String
        ''' <summary>
        ''' When True the worker sends the basket_registration_non_yoyo action; otherwise it sends
        ''' basket_registration.
        ''' </summary>
        Private m_bNONYOYO As Boolean
        Private m_szAPIKey As String
        Private m_szClientID As String
        Private m_bUnattended As Boolean
        ''' <summary>
        ''' Taken from the transaction's Basketref, or left empty when no transaction is given.
        ''' CreateYOYORequest sends it as persistentParam/basketId only when it is non-empty.
        ''' </summary>
        Private m_szBasketRef As String

        ''' <summary>
        ''' Carries the outcome of the background send to OnSendComplete handlers. The IsError and
        ''' ErrorMessage values come from the result that DoPostRequest filled.
        ''' </summary>
        Public Class YoyoEventArgs
            Inherits EventArgs
            Private m_bError As Boolean
            Private m_szError As String
            Private m_bUnattended As Boolean

            Public ReadOnly Property Unattended() As Boolean
                Get
                    Return m_bUnattended
                End Get
            End Property

            Public ReadOnly Property IsError() As Boolean
                Get
                    Return m_bError
                End Get
            End Property

            Public ReadOnly Property ErrorMessage() As String
                Get
                    ' Gives an empty string instead of Nothing, so handlers can test Length or
                    ' concatenate without a null check.
                    Return If(m_szError Is Nothing, String.Empty, m_szError)
                End Get
            End Property

            Public Sub New(ByVal bError As Boolean, ByVal szError As String)
                m_bError = bError
                m_szError = szError

            End Sub

        End Class

        ''' <summary>
        ''' Copies every argument into fields, then starts a thread and returns at once. The outcome
        ''' is reported only through OnSendComplete, which is raised on that thread, so a handler
        ''' that touches UI must marshal back to the UI thread. The arrays and clerk are stored by
        ''' reference, so the worker sees any change the caller makes to them after this call
        ''' returns. A refund transaction returns before any thread starts, so nothing is sent and
        ''' no event is raised.
        ''' </summary>
        Public Sub SendFinalTransaction(ByVal szAppPath As String, ByVal szAPIKey As String, ByVal szClientID As String, szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal iTimeOutSeconds As Integer, ByVal szURL As String, ByVal dValue As Double, ByVal objtrans As cTransaction, ByRef arrTransItems As cYOYORequests.cPaymentResult.cYOYOTransItem(), ByRef arrPaymentItems As cYOYORequests.cPaymentResult.cYOYOPayItem(), ByRef objCurrentClerk As cClerkRec, ByVal lTransactionID As Long, ByVal bNonYOYO As Boolean, ByVal bUnattended As Boolean, szVersionString As String)

            ' The base currency is read here, before the thread starts; the worker only turns it
            ' into a currency code.
            Dim cCurrencySetting As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencyGlobalSettings)
            m_szBaseCurrency = cCurrencySetting.BaseCurrency

            m_szAppPath = szAppPath
            m_szVersionString = szVersionString
            m_bNONYOYO = bNonYOYO
            m_arrTransItems = arrTransItems
            m_arrPaymentItems = arrPaymentItems
            m_objCurrentClerk = objCurrentClerk
            m_lTransactionID = lTransactionID

            m_szLocation = szLocation
            m_iEcrNo = iTerminalNo
            m_szCompanyCode = szCompanyCode
            m_iTimeOut = iTimeOutSeconds

            m_szBaseURL = szURL

            m_szAPIKey = szAPIKey
            m_szClientID = szClientID

            m_bUnattended = bUnattended

            ' A null transaction leaves the basket reference empty and still sends. A refund stops
            ' here, after the fields are set but before any post.
            If objtrans IsNot Nothing Then
                m_szBasketRef = objtrans.Transaction.Basketref
                If objtrans.RefundFlags.IsRefund Then
                    Exit Sub
                End If
            Else
                m_szBasketRef = String.Empty
            End If

            ' No reference to the thread is kept, so callers cannot join it or wait for it except
            ' through the event.
            Dim objThread As Threading.Thread
            Dim ts As New Threading.ThreadStart(AddressOf SendFinalTransactionProc)

            objThread = New Threading.Thread(ts)
            ' The thread is not marked IsBackground, so by .NET default it keeps the process alive
            ' until the post and the event have finished.
            objThread.Start()

        End Sub

        ''  Event Declaration
        Event OnSendComplete(ByVal sender As Object, ByVal e As YoyoEventArgs)

        ''' <summary>
        ''' DoPostRequest calls this only when bLogFailed is True and the transport itself reports
        ''' an error.
        ''' </summary>
        Private Shared Sub SaveFailedRequest(ByVal szAppPath As String, ByVal szRequest As String, ByRef objRet As cSendFinalTransactionResult)

        End Sub

        ''' <summary>
        ''' Reposts every *.XML file under szAppPath &amp; "FailedYOYO\", on the caller's thread, so
        ''' szAppPath must end with a path separator. URL, API key, client id and timeout come from
        ''' the global YOYO interface settings, not from the arguments. Nothing is sent unless the
        ''' URL, key and client id are all non-empty. Each file is posted with bLogFailed False, so
        ''' a failed retry is not saved again; the file simply stays for the next call.
        ''' </summary>
        Public Shared Sub SendFailedRequests(ByVal szAppPath As String, ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal szCompanyCode As String, szVersionString As String)

            ' Files are taken in the order the folder lists them (eSortOrder.None), not by age.
            Dim arrFiles As ArrayList = cUtilities.GetFiles(szAppPath & "FailedYOYO\", "*.XML", clsCompareFileInfo.eSortOrder.None)
            If arrFiles IsNot Nothing AndAlso arrFiles.Count > 0 Then

                Dim objInterface As cInterfaces.cYOYOInterface


                ' GetInterFace result is used as a cYOYOInterface. Its TimeOut, not an argument,
                ' sets the retry timeout.
                objInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.YOYO)
                If objInterface.URL.Length > 0 AndAlso objInterface.APIKey.Length > 0 AndAlso objInterface.ClientID.Length > 0 Then
                    Dim objWebRequests As EposWebComms.cWebRequest = New EposWebComms.cWebRequest(szAppPath, szVersionString)
                    objWebRequests.Location = szLocation
                    objWebRequests.Terminal = iEcrNo
                    objWebRequests.TimeOutSeconds = objInterface.TimeOut
                    objWebRequests.CompanyCode = szCompanyCode

                    For Each szFile As String In arrFiles
                        Dim bDeleteFile As Boolean = False
                        Dim szRequest As String = cUtilities.ReadFile(szFile)
                        Dim objRet As New cSendFinalTransactionResult

                        If szRequest.Length > 0 Then
                            ' The file content is posted as it is, so it carries the apiKey and
                            ' other values that were in place when the request was first built.
                            DoPostRequest(szAppPath, objWebRequests, szRequest, objRet, objInterface.URL, False)
                            ' A new objRet is made for each file, so one file's error never
                            ' decides whether the next file is deleted.
                            If Not objRet.m_bError Then
                                bDeleteFile = True
                            End If
                        Else
                            ' unlikely that an empty request will work then next time so delete it.
                            bDeleteFile = True
                        End If

                        ' A file is removed after a successful post, or when it was empty. Any
                        ' other failure keeps it for the next retry.
                        If bDeleteFile Then
                            'Delete the file
                            cUtilities.DeleteFile(szFile)
                        End If

                    Next

                End If

            End If


        End Sub

        ''' <summary>
        ''' Shared post-and-judge step for the background final send and for retries. It logs the
        ''' masked request, posts it as application/xml, logs the reply, then sets objRet. A
        ''' transport error is saved only when bLogFailed is True; an empty body gives "No Data". A
        ''' body that is not XML gives "XML Error", and an XML body is judged by messageId and
        ''' status. objRet is a class instance, so its fields are filled for the caller through the
        ''' same object.
        ''' </summary>
        Private Shared Sub DoPostRequest(ByVal szAppPath As String, ByVal objWebRequests As EposWebComms.cWebRequest, ByVal szRequest As String, ByRef objRet As cSendFinalTransactionResult, ByVal szBaseURL As String, ByVal bLogFailed As Boolean)
            ' Logging always uses gblOptions.szAppPath, not the szAppPath argument, which is used
            ' only for saving failed requests.
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "POST     ->> " & szBaseURL & " Data: " & MaskAPIKey(szRequest))

            Dim ResultObj As EposWebComms.cWebRequest.cWebRequestResult = objWebRequests.DoPostRequest(szBaseURL, Nothing, szRequest, "application/xml", String.Empty)

            ' The reply body is logged in full; only the outgoing request is masked.
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "Response <<- " & ResultObj.m_szData & " Error: " & ResultObj.m_szError & " Status: " & ResultObj.m_iStatusCode & " Seconds: " & ResultObj.m_dSeconds)
            If ResultObj.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
                If ResultObj.m_szData.Length > 0 Then
                    Dim xmlDoc As New XmlDocument
                    Try
                        xmlDoc.LoadXml(ResultObj.m_szData)
                    Catch ex As Exception
                        ' A parse failure sets the error here, so the result checks below are
                        ' skipped for this reply.
                        objRet.m_bError = True
                        objRet.m_szError = cUsrTxt.Txt("XML Error") & ": " & ex.Message
                    End Try

                    If Not objRet.m_bError Then
                        ' If the reply holds several result elements, each pass overwrites the
                        ' fields, so the last one wins.
                        Dim xmlNodeList As XmlNodeList = xmlDoc.GetElementsByTagName("result")
                        If xmlNodeList IsNot Nothing Then
                            For Each objNode As XmlNode In xmlNodeList
                                objRet.m_szStatus = cUtilities.GetXMLValue(objNode.ChildNodes, "status")
                                objRet.m_szStatusMessage = cUtilities.GetXMLValue(objNode.ChildNodes, "statusMessage")
                                objRet.m_szMessageID = cUtilities.GetXMLValue(objNode.ChildNodes, "messageId")
                            Next
                        End If

                        ' When the reply has no result element the loop never runs and
                        ' m_szMessageID stays Nothing, because callers create objRet without
                        ' setting it. That sends non-XML-shaped replies to the h1 branch.
                        If objRet.m_szMessageID IsNot Nothing Then
                            ' Ids M_200, M_201, M_202, M_204, M_210 and M_212 pass whatever the
                            ' status. Any other id passes only if the status, upper-cased, is
                            ' COMPLETED. For example, messageId "m_305" with status "completed"
                            ' passes. The same id with status "FAILED" sets the error to
                            ' statusMessage.
                            Select Case objRet.m_szMessageID.ToUpper
                                Case "M_200"
                                    objRet.m_bError = False
                                Case "M_212"
                                    objRet.m_bError = False
                                Case "M_201"
                                    objRet.m_bError = False
                                Case "M_202"
                                    objRet.m_bError = False
                                Case "M_204"
                                    objRet.m_bError = False
                                Case "M_210"
                                    objRet.m_bError = False
                                Case Else
                                    If objRet.m_szStatus.ToUpper <> "COMPLETED" Then
                                        objRet.m_bError = True
                                        objRet.m_szError = objRet.m_szStatusMessage
                                    End If
                            End Select
                        Else
                            objRet.m_bError = True
                            ' The error text is taken from an h1 element in the body, as an HTML
                            ' error page returned instead of XML would carry.
                            objRet.m_szError = cUtilities.getHTTPElement("h1", ResultObj.m_szData, True)
                        End If
                    End If

                Else
                    objRet.m_bError = True
                    objRet.m_szError = "No Data"
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = ResultObj.m_szError

                ' Only transport failures are handed to SaveFailedRequest. A reply the service
                ' answered but rejected is not.
                If bLogFailed Then
                    SaveFailedRequest(szAppPath, szRequest, objRet)
                End If
            End If

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "Out SendFinalTransaction")
        End Sub

        ''' <summary>
        ''' Runs on the thread started by SendFinalTransaction and builds its own cWebRequest from
        ''' the copied fields. Under VB's relaxed delegate conversion the returned object is
        ''' discarded when run through the ThreadStart, so OnSendComplete is the only way the
        ''' outcome leaves this method. The event is raised even when nothing was posted, with
        ''' m_bError still False.
        ''' </summary>
        Private Function SendFinalTransactionProc() As cYOYORequests.cSendFinalTransactionResult

            Dim objWebRequests As EposWebComms.cWebRequest = New EposWebComms.cWebRequest(m_szAppPath, m_szVersionString)
            objWebRequests.Location = m_szLocation
            objWebRequests.Terminal = m_iEcrNo
            objWebRequests.TimeOutSeconds = m_iTimeOut
            objWebRequests.CompanyCode = m_szCompanyCode

            ' The result starts with no error and an empty message, so a send that never posts
            ' reports success.
            Dim objRet As New cSendFinalTransactionResult

            objRet.m_szError = String.Empty
            objRet.m_bError = False

            objRet.m_lTransID = m_lTransactionID

            ' The currency code falls back to "GBP" when the lookup returns Nothing or an entry
            ' with an empty Code.
            Dim objCurrency As cCurrencylist
            Dim szCurrencyCode As String = "GBP"
            Dim objCur As New cCurrency
            objCurrency = objCur.GetCurrencyObject(m_szBaseCurrency)
            If objCurrency IsNot Nothing Then
                szCurrencyCode = objCurrency.Code
            End If
            If szCurrencyCode.Length = 0 Then
                szCurrencyCode = "GBP"
            End If

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "In SendFinalTransaction - Val: " & m_dValue)

            Dim szRequest As String = String.Empty
            If m_bNONYOYO Then
                ' bFinal is True here, so CreateYOYORequest replaces m_dValue with the sum of each
                ' item's AmountPaidNonYoyo. The two branches differ only in the action name.
                szRequest = CreateYOYORequest(m_szAPIKey, m_szClientID, m_iEcrNo, "basket_registration_non_yoyo", m_dValue, String.Empty, szCurrencyCode, m_arrTransItems, m_arrPaymentItems, True, m_objCurrentClerk, objRet.m_lTransID, m_szBasketRef)
            Else
                szRequest = CreateYOYORequest(m_szAPIKey, m_szClientID, m_iEcrNo, "basket_registration", m_dValue, String.Empty, szCurrencyCode, m_arrTransItems, m_arrPaymentItems, True, m_objCurrentClerk, objRet.m_lTransID, m_szBasketRef)
            End If

            If szRequest.Length > 0 Then
                DoPostRequest(m_szAppPath, objWebRequests, szRequest, objRet, m_szBaseURL, True)
            Else
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "Out SendFinalTransaction Value is Zero So No need to send")
            End If

            ' Notify caller that only if there is at least one subscriber
            RaiseEvent OnSendComplete(Me, New YoyoEventArgs(objRet.m_bError, objRet.m_szError))

            Return objRet
        End Function

        ''' <summary>
        ''' Emits one &lt;item&gt; per non-null entry, joined without a wrapper; the caller adds
        ''' &lt;basket&gt;. With bFinal it writes amountPaidNonYoyo, and otherwise totalToPay. For
        ''' example, a line with m_dTotalToPay 10.5 and m_dAlreadySentToYOYO 4.25 is written as
        ''' &lt;amountPaidNonYoyo&gt;6.25&lt;/amountPaidNonYoyo&gt; in a final send. The same line
        ''' is written as &lt;totalToPay&gt;10.5&lt;/totalToPay&gt; in an authorisation.
        ''' </summary>
        Private Function CreateYOYOItemXML(ByVal arrItems As cYOYORequests.cPaymentResult.cYOYOTransItem(), ByVal bFinal As Boolean) As String
            Dim szXML As String = String.Empty

            If arrItems IsNot Nothing Then
                For Each objItem As cYOYORequests.cPaymentResult.cYOYOTransItem In arrItems
                    If objItem IsNot Nothing Then
                        szXML = szXML & "<item>"

                        szXML = szXML & "<description>" & System.Security.SecurityElement.Escape(objItem.m_szDescription) & "</description>"
                        szXML = szXML & "<lineNo>" & objItem.m_iLineNo & "</lineNo>"
                        ' m_lProductCode holds the transaction item's Offset, as set by
                        ' MakeYOYOTransArray.
                        szXML = szXML & "<productCode>" & objItem.m_lProductCode & "</productCode>"

                        szXML = szXML & "<quantity>" & objItem.m_iQty & "</quantity>"

                        szXML = szXML & "<categories>"
                        szXML = szXML & "<category>" & System.Security.SecurityElement.Escape(objItem.m_szSalesGroupDesc) & "</category>"
                        szXML = szXML & "</categories>"

                        ' Gross, net and tax are per-unit values already rounded to two places by
                        ' MakeYOYOTransArray.
                        szXML = szXML & "<itemGross>" & objItem.m_dItemGross.ToString(Globalization.CultureInfo.InvariantCulture) & "</itemGross>"
                        szXML = szXML & "<itemNet>" & objItem.m_dItemNet.ToString(Globalization.CultureInfo.InvariantCulture) & "</itemNet>"
                        szXML = szXML & "<itemTax>" & objItem.m_dItemTax.ToString(Globalization.CultureInfo.InvariantCulture) & "</itemTax>"

                        If bFinal Then
                            szXML = szXML & "<amountPaidNonYoyo>" & objItem.AmountPaidNonYoyo.ToString(Globalization.CultureInfo.InvariantCulture) & "</amountPaidNonYoyo>"
                        Else
                            szXML = szXML & "<totalToPay>" & objItem.m_dTotalToPay.ToString(Globalization.CultureInfo.InvariantCulture) & "</totalToPay>"
                        End If

                        szXML = szXML & "</item>"
                    End If
                Next
            End If

            Return szXML
        End Function

        ' As we are only talking of a month and year this just converts it to MMYY
        Private Function ShortDate(ByVal dtDate As Date) As String
            ' Month 7 pads to "07", and a year of 2031 less 2000 gives 31, so the result is
            ' "0731".
            Dim iMonth As Integer = dtDate.Month
            Dim iYear As Integer = dtDate.Year - 2000
            Return iMonth.ToString.PadLeft(2, "0"c) & iYear.ToString.PadLeft(2, "0"c)
        End Function

        ''' <summary>
        ''' Emits one &lt;paymentMethod&gt; per entry that is non-null and has a payment type; the
        ''' caller adds &lt;paymentMethods&gt;. Detail and reference are written only when
        ''' non-empty. The expiry is written only when its year is after 1900, so an unset Date,
        ''' whose year is 1, is left out. The payment type is written without escaping;
        ''' MakeYOYOTransArray fills it only from its fixed set of words.
        ''' </summary>
        Private Function CreateYOYOPaymentXML(ByVal arrItems As cYOYORequests.cPaymentResult.cYOYOPayItem()) As String
            Dim szXML As String = String.Empty

            If arrItems IsNot Nothing Then
                For Each objItem As cYOYORequests.cPaymentResult.cYOYOPayItem In arrItems
                    If objItem IsNot Nothing AndAlso objItem.m_szPaymentType.Length > 0 Then
                        szXML = szXML & "<paymentMethod>"
                        szXML = szXML & "<paymentType>" & objItem.m_szPaymentType & "</paymentType>"
                        If objItem.m_szDetail.Length > 0 Then
                            szXML = szXML & "<detail>" & System.Security.SecurityElement.Escape(objItem.m_szDetail) & "</detail>"
                        End If
                        If objItem.m_szReference.Length > 0 Then
                            szXML = szXML & "<reference>" & System.Security.SecurityElement.Escape(objItem.m_szReference) & "</reference>"
                        End If
                        If objItem.m_dtExpireDate.Year > 1900 Then
                            szXML = szXML & "<expiryDate>" & ShortDate(objItem.m_dtExpireDate) & "</expiryDate>"
                        End If
                        szXML = szXML & "</paymentMethod>"
                    End If
                Next
            End If

            Return szXML
        End Function

        ''' <summary>
        ''' Builds the full XML request as one string. Amounts are written with a '.' decimal point
        ''' whatever the thread's culture, and the sale's own texts (descriptions, categories,
        ''' payment detail and reference) are escaped for XML.
        ''' </summary>
        Public Function CreateYOYORequest(ByVal szAPIKey As String, ByVal szClientID As String, ByVal iEcrNo As Integer, ByVal szAction As String, ByVal dValue As Double, ByVal szBarCode As String, ByVal szCurrencyCode As String, ByVal arrTransItems As cYOYORequests.cPaymentResult.cYOYOTransItem(), ByVal arrPaymentItems As cYOYORequests.cPaymentResult.cYOYOPayItem(), ByVal bFinal As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal lTransID As Long, ByVal szBasketRef As String) As String
            ' The elements are appended in a fixed order: action, apiKey, secret, clientId,
            ' transactionReferences, detail, then an optional persistentParam.
            Dim szPostData As String = String.Empty

            Dim bGo As Boolean = True
            ' For a final send the dValue argument is ignored and rebuilt from the items. For
            ' example, lines paying 6.25 and 3.10 give 9.35, and a null array gives 0.
            If bFinal Then

                dValue = 0
                If arrTransItems IsNot Nothing Then
                    If arrTransItems IsNot Nothing Then
                        For Each objItem As cYOYORequests.cPaymentResult.cYOYOTransItem In arrTransItems
                            If objItem IsNot Nothing Then
                                dValue = dValue + objItem.AmountPaidNonYoyo
                            End If
                        Next
                        ' Rounding after the sum removes floating-point residue left by the
                        ' additions.
                        dValue = Math.Round(dValue, 2)
                    End If
                End If
            End If

            If bGo Then
                szPostData = szPostData & "<?xml version=""1.0"" encoding=""UTF-8""?>"
                szPostData = szPostData & "<service>"
                szPostData = szPostData & "<action>" & szAction & "</action>"
                ' The key is written unescaped, and the exact <apiKey>…</apiKey> form is what
                ' MaskAPIKey matches in the logs.
                szPostData = szPostData & "<apiKey>" & szAPIKey & "</apiKey>"
                szPostData = szPostData & "<secret>1111111111</secret>"
                szPostData = szPostData & "<clientId>" & szClientID & "</clientId>"

                szPostData = szPostData & "<transactionReferences>"
                szPostData = szPostData & "<tillId>" & iEcrNo & "</tillId>"
                ' operatorID is written only for a clerk with a positive ClerkID; no clerk or ID 0
                ' leaves it out.
                If objCurrentClerk IsNot Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                    szPostData = szPostData & "<operatorID>" & objCurrentClerk.ClerkID & "</operatorID>"
                End If
                ' MakePayment passes 0 here, while DoReversal and the final send pass a real
                ' transaction number.
                szPostData = szPostData & "<tillTransactionId>" & lTransID.ToString & "</tillTransactionId>"
                szPostData = szPostData & "<tillTimestamp>" & cUtilities.XMLTimeStamp(Date.Now) & "</tillTimestamp>"
                szPostData = szPostData & "</transactionReferences>"

                szPostData = szPostData & "<detail>"

                ' szBarCode must not be Nothing. Final sends pass String.Empty, so no barcode
                ' element is written for them.
                If szBarCode.Length > 0 Then
                    szPostData = szPostData & "<barcode>" & szBarCode & "</barcode>"
                End If

                szPostData = szPostData & "<currency>" & szCurrencyCode & "</currency>"
                ' The total element name depends on bFinal: basketAmountPaidNonYoyo for the final
                ' registration, basket_total_to_pay for an authorisation.
                If bFinal Then
                    szPostData = szPostData & "<basketAmountPaidNonYoyo>" & dValue.ToString(Globalization.CultureInfo.InvariantCulture) & "</basketAmountPaidNonYoyo>"
                Else
                    szPostData = szPostData & "<basket_total_to_pay>" & dValue.ToString(Globalization.CultureInfo.InvariantCulture) & "</basket_total_to_pay>"
                End If

                ' An empty or null item array leaves out the whole basket element, and the same
                ' holds for payment methods below.
                If arrTransItems IsNot Nothing AndAlso arrTransItems.Length > 0 Then
                    szPostData = szPostData & "<basket>"
                    szPostData = szPostData & CreateYOYOItemXML(arrTransItems, bFinal)
                    szPostData = szPostData & "</basket>"
                End If

                If arrPaymentItems IsNot Nothing AndAlso arrPaymentItems.Length > 0 Then
                    szPostData = szPostData & "<paymentMethods>"
                    szPostData = szPostData & CreateYOYOPaymentXML(arrPaymentItems)
                    szPostData = szPostData & "</paymentMethods>"
                End If

                szPostData = szPostData & "</detail>"

                ' The basket id returned by an earlier authorisation is sent back here, so the
                ' service can link this request to that basket.
                If szBasketRef IsNot Nothing AndAlso szBasketRef.Length > 0 Then
                    szPostData = szPostData & "<persistentParam>"
                    szPostData = szPostData & "<basketId>" & szBasketRef & "</basketId>"
                    szPostData = szPostData & "</persistentParam>"
                End If

                szPostData = szPostData & "</service>"
            End If

            Return szPostData

        End Function


    End Class

    ''' <summary>
    ''' MakePayment copies the caller's value into cPaymentResult.m_eBarCodeType unchanged.
    ''' </summary>
    Public Enum eYOYOBarcodeType
        eUNKNOWN
        eVoucher
        eLoyalty
        ePayment
        eRefund
    End Enum

    ''' <summary>
    ''' Returned by MakePayment and DoReversal. The amounts come from the reply's detail element,
    ''' and the basket and transaction ids come from persistentParam.
    ''' </summary>
    Public Class cPaymentResult
        Public m_bError As Boolean
        Public m_szError As String

        Public m_dAuthValue As Double
        Public m_dDiscountAuthorised As Double
        Public m_szTransactionResponse As String
        Public m_szTransactionCode As String
        Public m_szCurrency As String
        Public m_szMessageID As String
        Public m_szStatusMessage As String
        Public m_szStatus As String
        ''' <summary>
        ''' Starts empty, so a successful reply without persistentParam still writes an empty string
        ''' back to the transaction's Basketref.
        ''' </summary>
        Public m_szBasketId As String = ""
        Public m_szTransactionID As String = ""

        Public m_eBarCodeType As eYOYOBarcodeType

        ''' <summary>
        ''' Authorisation for one basket line, parsed from the reply and attached to the matching
        ''' cYOYOTransItem.m_objPayResult.
        ''' </summary>
        Public Class cYOYOItem
            Public m_iLineNo As Integer
            Public m_iQty As Integer
            Public m_dAmountAuthorised As Double
            Public m_dDiscountAuthorised As Double
        End Class

        ''' <summary>
        ''' Built from media lines by MakeYOYOTransArray. m_objItem points back at the transaction
        ''' line each entry came from.
        ''' </summary>
        Public Class cYOYOPayItem
            Public m_szPaymentType As String    ' paymentType 'payment_card' , 'cheque', 'loyalty_card', 'gift_card', 'paper_voucher', 'cash', 'other'
            Public m_szDetail As String         ' detail - optional detail of some sort that is not of much use
            Public m_szReference As String      ' reference - optional reference to show the operator last 4 digits card or barcode etc
            Public m_dtExpireDate As Date       'expiryDate - short expiry date card or voucher etc. just MMYY
            Public m_objItem As cTransItem
        End Class


        ''' <summary>
        ''' One sale line as sent to the service. m_dTotalToPay is this line's share of the amount
        ''' being paid, and m_dAlreadySentToYOYO is the line's earlier ValueSentToYOYO.
        ''' </summary>
        Public Class cYOYOTransItem
            Public m_iLineNo As Integer
            Public m_szDescription As String
            Public m_lProductCode As Long
            Public m_iQty As Integer
            Public m_szSalesGroupDesc As String
            Public m_dItemGross As Double
            Public m_dItemNet As Double
            Public m_dItemTax As Double
            Public m_dTotalToPay As Double
            Public m_dAlreadySentToYOYO As Double
            Public m_dDiscountGiven As Double

            Public m_objItem As cTransItem
            Public m_objPayResult As cPaymentResult.cYOYOItem

            Public ReadOnly Property AmountPaidNonYoyo() As Double
                Get
                    ' The difference is rounded to two places: 10.50 − 4.25 gives 6.25. If more
                    ' was already sent than is now due, the result is negative.
                    Dim dAns As Double = m_dTotalToPay - m_dAlreadySentToYOYO
                    Return Math.Round(dAns, 2)
                End Get
            End Property

        End Class


    End Class

    Private Function MakeURL(ByVal szEndPoint As String) As String
        Dim szURL As String = m_szBaseURL
        ' Adds a slash only when the base lacks one. So base "v1" with endpoint "pay" gives
        ' "v1/pay", and base "v1/" gives the same.
        If Not szURL.EndsWith("/") Then szURL = szURL & "/"
        szURL = szURL & szEndPoint
        Return szURL
    End Function


    ''' <summary>
    ''' Sends a reversal_authorisation on the caller's thread through the shared web request. It
    ''' uses lCurrentTransNo as tillTransactionId, sends dValue without changing its sign and
    ''' includes no payment methods. bFinal is False, so it sends basket_total_to_pay and a
    ''' totalToPay for each item. On success it fills each matching item's m_objPayResult and writes
    ''' the returned basket id back to the transaction.
    ''' </summary>
    Public Function DoReversal(ByVal objMediaRec As cMediaRec, ByVal objTrans As cTransaction, ByVal dValue As Double, ByVal szBarCode As String, ByVal szBaseCurrency As String, ByVal arrTransItems As cPaymentResult.cYOYOTransItem(), ByRef objCurrentClerk As cClerkRec, ByVal lCurrentTransNo As Long) As cPaymentResult
        Dim objPayResult As New cPaymentResult
        objPayResult.m_szError = String.Empty
        objPayResult.m_szStatus = String.Empty

        Dim Resultstring As String = String.Empty
        Dim szAction As String
        Dim objCurr As cCurrencylist
        Dim szCurrencycode As String = "GBP"
        Dim objcurrency As New cCurrency
        Dim bIsRefund As Boolean = False

        ' The currency comes from the media's other currency when OtherCurrency is set, otherwise
        ' from szBaseCurrency. A null media record, or a lookup that finds nothing or an empty
        ' code, leaves "GBP".
        If objMediaRec IsNot Nothing Then
            If objMediaRec.OtherCurrency Then
                objCurr = objcurrency.GetCurrencyObject(objMediaRec.OtherCurrencyType)
            Else
                objCurr = objcurrency.GetCurrencyObject(szBaseCurrency)
            End If
            If objCurr IsNot Nothing Then
                szCurrencycode = objCurr.Code
            End If
        End If
        If szCurrencycode.Length = 0 Then
            szCurrencycode = "GBP"
        End If

        szAction = "reversal_authorisation"
        Dim objYOYOCommand As New cProcessYOYOCommand
        Dim szBasketRef As String = String.Empty
        If objTrans IsNot Nothing AndAlso objTrans.Transaction IsNot Nothing Then
            szBasketRef = objTrans.Transaction.Basketref
        End If
        ' A new cProcessYOYOCommand is used only to build the XML; none of its fields are set or
        ' read.
        Resultstring = objYOYOCommand.CreateYOYORequest(m_szAPIKey, m_szClientID, m_objThisEcr.EcrNo, szAction, dValue, szBarCode, szCurrencycode, arrTransItems, Nothing, False, objCurrentClerk, lCurrentTransNo, szBasketRef)

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "POST     ->> " & m_szBaseURL & " Data: " & MaskAPIKey(Resultstring))
        Dim ResultObj As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(m_szBaseURL, Nothing, Resultstring, "application/xml", String.Empty)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "Response <<- " & ResultObj.m_szData & " Error: " & ResultObj.m_szError & " Status: " & ResultObj.m_iStatusCode & " Seconds: " & ResultObj.m_dSeconds)

        If ResultObj.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            If ResultObj.m_szData.Length > 0 Then
                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.LoadXml(ResultObj.m_szData)
                Catch ex As Exception
                    objPayResult.m_bError = True
                    objPayResult.m_szError = cUsrTxt.Txt("XML Error") & ": " & ex.Message
                End Try

                Dim xmlNodeList As XmlNodeList = Nothing
                Dim xmlNodeList2 As XmlNodeList = Nothing
                If Not objPayResult.m_bError Then
                    xmlNodeList = xmlDoc.GetElementsByTagName("result")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            objPayResult.m_szStatus = cUtilities.GetXMLValue(objNode.ChildNodes, "status")
                            objPayResult.m_szStatusMessage = cUtilities.GetXMLValue(objNode.ChildNodes, "statusMessage")
                            objPayResult.m_szMessageID = cUtilities.GetXMLValue(objNode.ChildNodes, "messageId")
                        Next
                    End If

                    ' If there is no messageId, the error comes from the response's h1 element.
                    ' Otherwise the status must read COMPLETED for an unlisted id to pass.
                    If objPayResult.m_szMessageID IsNot Nothing Then
                        ' Unlike MakePayment, M_210 is not in this list, so a reversal with that
                        ' id passes only when the status is COMPLETED.
                        Select Case objPayResult.m_szMessageID.ToUpper
                            Case "M_200"
                                objPayResult.m_bError = False
                            Case "M_201"
                                objPayResult.m_bError = False
                            Case "M_202"
                                objPayResult.m_bError = False
                            Case "M_204"
                                objPayResult.m_bError = False
                            Case Else
                                If objPayResult.m_szStatus.ToUpper <> "COMPLETED" Then
                                    objPayResult.m_bError = True
                                    objPayResult.m_szError = objPayResult.m_szStatusMessage
                                End If
                        End Select
                    Else
                        objPayResult.m_bError = True
                        objPayResult.m_szError = cUtilities.getHTTPElement("h1", ResultObj.m_szData, True)
                    End If

                End If

                If Not objPayResult.m_bError Then

                    ' Every child of every basket element is treated as an item. Its lineNo is
                    ' matched against m_iLineNo, which MakeYOYOTransArray numbers from 1 in sale
                    ' order. For example, a reply item with lineNo 2 fills the array entry whose
                    ' m_iLineNo is 2.
                    xmlNodeList = xmlDoc.GetElementsByTagName("basket")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            For Each objItem_Node As XmlNode In objNode
                                ' The lineNo text converts implicitly to Integer here, while
                                ' quantity and amounts go through cUtilities helpers.
                                Dim iLineNo As Integer = objItem_Node.Item("lineNo").InnerText
                                Dim iItemIndex As Integer = -1
                                If arrTransItems IsNot Nothing Then
                                    Dim iLoop As Integer = 0
                                    For Each objItem As cPaymentResult.cYOYOTransItem In arrTransItems
                                        If objItem.m_iLineNo = iLineNo Then
                                            iItemIndex = iLoop
                                            ' An entry that already holds a result is left as it
                                            ' is, so the first authorisation recorded for a line
                                            ' is kept.
                                            If objItem.m_objPayResult Is Nothing Then
                                                objItem.m_objPayResult = New cPaymentResult.cYOYOItem
                                                objItem.m_objPayResult.m_iLineNo = iLineNo
                                                objItem.m_objPayResult.m_iQty = cUtilities.StringToInt(objItem_Node.Item("quantity").InnerText)
                                                objItem.m_objPayResult.m_dAmountAuthorised = cUtilities.StringToDouble(objItem_Node.Item("amountAuthorised").InnerText)
                                                objItem.m_objPayResult.m_dDiscountAuthorised = cUtilities.StringToDouble(objItem_Node.Item("discountAuthorised").InnerText)
                                            End If
                                            Exit For
                                        End If
                                        iLoop = iLoop + 1
                                    Next
                                End If
                            Next
                        Next
                    End If


                    ' GetElementsByTagName finds detail elements at any depth, and later ones
                    ' overwrite earlier ones. Val reads leading numeric text with a '.' decimal
                    ' point whatever the culture: "12.5abc" gives 12.5 and "abc" gives 0.
                    xmlNodeList = xmlDoc.GetElementsByTagName("detail")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            xmlNodeList2 = objNode.ChildNodes
                            objPayResult.m_szTransactionResponse = cUtilities.GetXMLValue(xmlNodeList2, "transaction_response")
                            Try
                                objPayResult.m_dAuthValue = Val(cUtilities.GetXMLValue(xmlNodeList2, "amountAuthorised"))
                            Catch ex As Exception
                                ' Don't worry if we get here

                            End Try
                            Try
                                objPayResult.m_dDiscountAuthorised = Val(cUtilities.GetXMLValue(xmlNodeList2, "discountAuthorised"))
                            Catch ex As Exception
                                ' Don't worry if we get here

                            End Try
                            objPayResult.m_szCurrency = cUtilities.GetXMLValue(xmlNodeList2, "currency")
                            objPayResult.m_szTransactionCode = cUtilities.GetXMLValue(xmlNodeList2, "transaction_code")
                        Next
                    End If
                    ' Picks up the basketId, which is written back to the transaction below, and
                    ' the service's transactionId.
                    xmlNodeList = xmlDoc.GetElementsByTagName("persistentParam")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            xmlNodeList2 = objNode.ChildNodes
                            objPayResult.m_szBasketId = cUtilities.GetXMLValue(xmlNodeList2, "basketId")
                            objPayResult.m_szTransactionID = cUtilities.GetXMLValue(xmlNodeList2, "transactionId")
                        Next
                    End If
                End If

                If Not objPayResult.m_bError Then
                    If objTrans IsNot Nothing Then
                        ' Storing the basket id makes later requests for this transaction carry it
                        ' as persistentParam/basketId.
                        objTrans.Transaction.Basketref = objPayResult.m_szBasketId
                    End If
                    If bIsRefund Then
                        objPayResult.m_dAuthValue = objPayResult.m_dAuthValue * -1
                        objPayResult.m_dDiscountAuthorised = objPayResult.m_dDiscountAuthorised * -1
                    End If

                End If

            Else
                objPayResult.m_bError = True
                objPayResult.m_szError = cUsrTxt.Txt("No Data")
            End If
        Else
            objPayResult.m_bError = True
            objPayResult.m_szError = ResultObj.m_szError
        End If

        Return objPayResult
    End Function

    Private Shared Function LastFourDigits(ByVal szCardNo As String) As String
        If szCardNo IsNot Nothing AndAlso szCardNo.Length >= 4 Then
            ' Mid is 1-based, so a 16-character number starts at position 13 and returns its last
            ' four characters; "123456" gives "3456". Nothing, or fewer than four characters,
            ' gives an empty string.
            Return Mid(szCardNo, szCardNo.Length - 3, 4)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Appends to arrItems and arrPaymentItems, growing each by one with ReDim Preserve and never
    ''' clearing entries already there. Line numbers restart at 1 on every call, so callers normally
    ''' pass Nothing to get fresh arrays. Media lines become payment entries. Item lines are
    ''' totalled, and dValue is then split across them in proportion to each line's adjusted value,
    ''' with the last line taking whatever remains. For a refund transaction the value, totals,
    ''' prices and quantities are all negated.
    ''' </summary>
    Public Shared Sub MakeYOYOTransArray(ByVal objThisEcr As cECRRec, ByVal objTrans As cTransaction, ByRef arrItems As cYOYORequests.cPaymentResult.cYOYOTransItem(), ByVal dValue As Double, ByVal bFinal As Boolean, ByRef arrPaymentItems As cYOYORequests.cPaymentResult.cYOYOPayItem())
        If objTrans IsNot Nothing Then

            Dim iItem As Integer = 1
            Dim dTotalToExclude As Double = 0

            Dim arrSalesGroupItemsOnly As New ArrayList
            Dim bIsRefund As Boolean = False
            ' Negating the payment for a refund keeps its sign in step with the negated line
            ' totals below, so the ratio stays positive.
            If objTrans.RefundFlags.IsRefund Then
                bIsRefund = True
                dValue = dValue * -1.0
            End If
            For Each objTransItem As cTransItem In objTrans.TransItems.Items
                ' Error-corrected lines are ignored entirely, in both the payment and the item
                ' lists.
                If Not objTransItem.ErrorCorrected Then
                    If objTransItem.LineType = cTransItem.eLineTypes.eMedia Then
                        ' Add Media Net Values

                        Dim eMediaType As cMediaRec.eNumMediaTypes = CType(objTransItem.SalesGroup, cMediaRec.eNumMediaTypes)
                        ' Goods-returned media is left out of the payment methods; every other
                        ' media type adds one entry.
                        If eMediaType <> cMediaRec.eNumMediaTypes.goods_returned Then
                            Dim iCount As Integer = 0
                            If arrPaymentItems Is Nothing Then
                                iCount = 0
                            Else
                                iCount = arrPaymentItems.Length
                            End If

                            ReDim Preserve arrPaymentItems(iCount)
                            arrPaymentItems(iCount) = New cYOYORequests.cPaymentResult.cYOYOPayItem()
                            arrPaymentItems(iCount).m_szReference = objTransItem.Reference
                            arrPaymentItems(iCount).m_szDetail = objTransItem.Description
                            arrPaymentItems(iCount).m_objItem = objTransItem

                            ' Card payments send the expiry, the auth code as detail and the last
                            ' four card digits as reference. Cash sends neither detail nor
                            ' reference. Loyalty, paper voucher, smart voucher and account credit
                            ' send the card number used as reference, and the last three are all
                            ' sent as paper_voucher. Other types are sent as "other", with the
                            ' media type's name as detail.
                            Select Case eMediaType
                                Case cMediaRec.eNumMediaTypes.fx_other
                                    arrPaymentItems(iCount).m_szPaymentType = "other"
                                    arrPaymentItems(iCount).m_szDetail = cMediaRec.TypeString(eMediaType)
                                    arrPaymentItems(iCount).m_szReference = objTransItem.Reference

                                Case cMediaRec.eNumMediaTypes.westra
                                    arrPaymentItems(iCount).m_szPaymentType = "other"
                                    arrPaymentItems(iCount).m_szDetail = cMediaRec.TypeString(eMediaType)
                                    arrPaymentItems(iCount).m_szReference = objTransItem.Reference

                                Case cMediaRec.eNumMediaTypes.registered_paid_out
                                    arrPaymentItems(iCount).m_szPaymentType = "other"
                                    arrPaymentItems(iCount).m_szDetail = cMediaRec.TypeString(eMediaType)
                                    arrPaymentItems(iCount).m_szReference = objTransItem.Reference

                                Case cMediaRec.eNumMediaTypes.eft_pos
                                    arrPaymentItems(iCount).m_szPaymentType = "payment_card"
                                    arrPaymentItems(iCount).m_dtExpireDate = objTransItem.CardExpireDate
                                    arrPaymentItems(iCount).m_szDetail = objTransItem.AuthCode
                                    arrPaymentItems(iCount).m_szReference = LastFourDigits(objTransItem.CardNoUsed)


                                Case cMediaRec.eNumMediaTypes.cheque
                                    arrPaymentItems(iCount).m_szPaymentType = "cheque"

                                Case cMediaRec.eNumMediaTypes.loyalty
                                    arrPaymentItems(iCount).m_szPaymentType = "loyalty_card"
                                    arrPaymentItems(iCount).m_szReference = objTransItem.CardNoUsed

                                Case cMediaRec.eNumMediaTypes.paper_voucher
                                    arrPaymentItems(iCount).m_szPaymentType = "paper_voucher"
                                    arrPaymentItems(iCount).m_szReference = objTransItem.CardNoUsed
                                Case cMediaRec.eNumMediaTypes.smart_voucher
                                    arrPaymentItems(iCount).m_szPaymentType = "paper_voucher"
                                    arrPaymentItems(iCount).m_szReference = objTransItem.CardNoUsed

                                Case cMediaRec.eNumMediaTypes.account_credit
                                    arrPaymentItems(iCount).m_szPaymentType = "paper_voucher"
                                    arrPaymentItems(iCount).m_szReference = objTransItem.CardNoUsed


                                Case cMediaRec.eNumMediaTypes.cash
                                    arrPaymentItems(iCount).m_szPaymentType = "cash"
                                    arrPaymentItems(iCount).m_szDetail = String.Empty
                                    arrPaymentItems(iCount).m_szReference = String.Empty

                                Case cMediaRec.eNumMediaTypes.money_box_drop
                                    arrPaymentItems(iCount).m_szPaymentType = "other"
                                    arrPaymentItems(iCount).m_szDetail = cMediaRec.TypeString(eMediaType)
                                    arrPaymentItems(iCount).m_szReference = objTransItem.Reference

                                Case cMediaRec.eNumMediaTypes.product_loan_registered_out
                                    arrPaymentItems(iCount).m_szPaymentType = "other"
                                    arrPaymentItems(iCount).m_szDetail = cMediaRec.TypeString(eMediaType)
                                    arrPaymentItems(iCount).m_szReference = objTransItem.Reference

                                Case Else
                                    arrPaymentItems(iCount).m_szPaymentType = "other"
                                    arrPaymentItems(iCount).m_szDetail = cMediaRec.TypeString(eMediaType)
                                    arrPaymentItems(iCount).m_szReference = objTransItem.Reference
                            End Select

                        End If

                    ElseIf objTransItem.LineType = cTransItem.eLineTypes.eItem Then
                        ' Rounding the running sum after each addition keeps floating-point
                        ' residue from building up across many lines.
                        dTotalToExclude = dTotalToExclude + objTransItem.AdjustedValue(True)
                        dTotalToExclude = Math.Round(dTotalToExclude, 2)
                        arrSalesGroupItemsOnly.Add(objTransItem)
                    End If
                End If
            Next

            If bIsRefund Then
                dTotalToExclude = dTotalToExclude * -1.0
            End If

            ' For a final send each line is paid in full (ratio 1) and the payment becomes the
            ' items' total. Otherwise the ratio is payment ÷ total. For example, lines of 6.00 and
            ' 4.00 with a payment of 5.00 give 0.5. A zero total falls back to a ratio of 1.
            Dim dCalcedPerc As Double
            If bFinal Then
                dCalcedPerc = 1
                dValue = dTotalToExclude
            Else
                If dTotalToExclude <> 0 Then
                    dCalcedPerc = dValue / dTotalToExclude
                Else
                    dCalcedPerc = 1
                End If
            End If

            Dim dRunningTotal As Double = dValue
            Dim objSalesGroups As New cSalesGroups
            Dim objSalesGroup As cSalesGroupRec
            For iIndex As Integer = 0 To arrSalesGroupItemsOnly.Count - 1
                Dim objTransItem As cTransItem = arrSalesGroupItemsOnly.Item(iIndex)

                Dim dPriceToUse As Double
                If bIsRefund Then
                    dPriceToUse = (objTransItem.AdjustedValue(True) * -1)
                Else
                    dPriceToUse = objTransItem.AdjustedValue(True)
                End If

                Dim dTotLnToAdd As Double
                ' The last line takes the running remainder, so the shares always add up to dValue
                ' even though earlier ones are cut down. For example, three 1.00 lines paid 2.00
                ' give a ratio of about 0.6667. The first two lines are cut to 0.66 each, and the
                ' last gets 2.00 − 1.32 = 0.68.
                If iIndex <> arrSalesGroupItemsOnly.Count - 1 Then
                    dTotLnToAdd = (dPriceToUse * dCalcedPerc)
                Else
                    dTotLnToAdd = dRunningTotal
                End If
                dTotLnToAdd = cUtilities.RoundDown(dTotLnToAdd, 2)

                Dim iCount As Integer = 0
                If arrItems Is Nothing Then
                    iCount = 0
                Else
                    iCount = arrItems.Length
                End If

                ReDim Preserve arrItems(iCount)
                arrItems(iCount) = New cYOYORequests.cPaymentResult.cYOYOTransItem
                arrItems(iCount).m_szDescription = objTransItem.XMLFriendlyDescription
                ' These numbers count only item lines, starting at 1, and are what reply lineNo
                ' values are matched against.
                arrItems(iCount).m_iLineNo = iItem
                arrItems(iCount).m_lProductCode = objTransItem.Offset
                ' Recording what was already sent lets AmountPaidNonYoyo report only the part not
                ' yet sent in the final registration.
                arrItems(iCount).m_dAlreadySentToYOYO = objTransItem.ValueSentToYOYO
                arrItems(iCount).m_objItem = objTransItem

                objSalesGroup = objSalesGroups.FindCache(objTransItem.SalesGroup)
                If bIsRefund Then
                    arrItems(iCount).m_iQty = objTransItem.Quantity * -1
                Else
                    arrItems(iCount).m_iQty = objTransItem.Quantity
                End If

                Dim iQty As Integer = arrItems(iCount).m_iQty
                ' A zero quantity is treated as 1 for the per-unit sums below, so the Decimal
                ' division cannot divide by zero.
                If iQty = 0 Then iQty = 1

                If objSalesGroup IsNot Nothing Then
                    arrItems(iCount).m_szSalesGroupDesc = objSalesGroup.Description
                End If

                Dim decTotalItemValue As Decimal
                decTotalItemValue = Nothing
                ' A line flagged Refunded is negated here on its own. The transaction's refund
                ' flag only changes quantity and share.
                If objTransItem.Refunded Then
                    decTotalItemValue = CDec((objTransItem.TotalValue * -1))
                Else
                    decTotalItemValue = CDec(objTransItem.TotalValue)
                End If

                ' Tax is worked out on the line's full TotalValue using the global tobacco-relief,
                ' bicycle and per-position-rate flags, the default rate, and the configured tax
                ' system.
                Dim objTaxRes As cTransItem.cCalcTaxValueResult = objTransItem.CalcTaxForValue(decTotalItemValue, _
                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.TOBACCO_RELIEF), _
                          objThisEcr.DefaultSeatArea, _
                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.HAS_BICYCLES), _
                          cGlobalOptions.GetOption.m_iDefaultTaxRate, _
                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PERPOSETAXRATES), _
                          0, _
                          cGlobalOptions.GetOption.m_eTaxCalcSystem)
                objTaxRes.m_dTotalTax = Math.Round(objTaxRes.m_dTotalTax, 2)

                ' Per-unit values: a total of 12.00 for 2 units with 2.00 tax gives gross 6.00 and
                ' net 5.00. Tax is then taken as the rounded gross minus the rounded net, here
                ' 1.00, so the three fields always agree.
                Dim dGrossTotal As Double = CDbl(decTotalItemValue / iQty)
                Dim dNetTotal As Double = ((CDbl(decTotalItemValue) - objTaxRes.m_dTotalTax) / iQty)

                arrItems(iCount).m_dItemGross = Math.Round(dGrossTotal, 2)
                arrItems(iCount).m_dItemNet = Math.Round(dNetTotal, 2)
                arrItems(iCount).m_dItemTax = Math.Round(arrItems(iCount).m_dItemGross - arrItems(iCount).m_dItemNet, 2)

                ' we now know how much to pay leaving any tobacco, alcohol and gift cards aside which would go ahead and not be considered for this partial payment.
                arrItems(iCount).m_dTotalToPay = dTotLnToAdd

                ' The remainder shrinks by each line's share and is rounded each time, so the last
                ' line receives an exact two-place amount.
                dRunningTotal = dRunningTotal - dTotLnToAdd
                dRunningTotal = Math.Round(dRunningTotal, 2)

                iItem = iItem + 1
            Next

        End If
    End Sub

    ''' <summary>
    ''' Posts a payment_authorisation on the caller's thread and returns the parsed result. For a
    ''' refund transaction it posts a reversal_authorisation instead, with dValue negated.
    ''' tillTransactionId is sent as 0, and no payment methods are included. The reply's per-line
    ''' authorisations are stored in arrTransItems' m_objPayResult. On success the basket id is
    ''' written back to the transaction, and for a refund the authorised amounts are negated back
    ''' into the caller's sign.
    ''' </summary>
    Public Function MakePayment(ByVal objMediaRec As cMediaRec, ByVal objTrans As cTransaction, ByVal dValue As Double, ByVal szBarCode As String, ByVal szBaseCurrency As String, ByRef arrTransItems As cPaymentResult.cYOYOTransItem(), ByVal eBarCodeType As eYOYOBarcodeType, ByRef objCurrentClerk As cClerkRec) As cPaymentResult
        Dim objPayResult As New cPaymentResult

        objPayResult.m_szError = String.Empty
        objPayResult.m_szStatus = String.Empty

        objPayResult.m_eBarCodeType = eBarCodeType

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "In cYOYORequests - MakePayment Val: " & dValue)
        Dim Resultstring As String = String.Empty

        Dim szAction As String
        Dim objCurr As cCurrencylist
        Dim szCurrencycode As String = "GBP"
        Dim objcurrency As New cCurrency
        Dim bIsRefund As Boolean = False

        If objMediaRec IsNot Nothing Then
            If objMediaRec.OtherCurrency Then
                objCurr = objcurrency.GetCurrencyObject(objMediaRec.OtherCurrencyType)
            Else
                objCurr = objcurrency.GetCurrencyObject(szBaseCurrency)
            End If
            If objCurr IsNot Nothing Then
                szCurrencycode = objCurr.Code
            End If
        End If
        If szCurrencycode.Length = 0 Then
            szCurrencycode = "GBP"
        End If

        ' A null transaction is always treated as a payment. Only a transaction flagged as a
        ' refund switches the action and flips the value.
        If objTrans IsNot Nothing Then
            If objTrans.RefundFlags.IsRefund Then
                bIsRefund = True
                dValue = dValue * -1.0
                szAction = "reversal_authorisation"
            Else
                szAction = "payment_authorisation"
            End If
        Else
            szAction = "payment_authorisation"
        End If

        Dim objYOYOCommand As New cProcessYOYOCommand

        Dim szBasketRef As String = String.Empty
        If objTrans IsNot Nothing AndAlso objTrans.Transaction IsNot Nothing Then
            szBasketRef = objTrans.Transaction.Basketref
        End If
        ' bFinal is False, so the request carries basket_total_to_pay with dValue and each item's
        ' totalToPay share from MakeYOYOTransArray.
        Resultstring = objYOYOCommand.CreateYOYORequest(m_szAPIKey, m_szClientID, m_objThisEcr.EcrNo, szAction, dValue, szBarCode, szCurrencycode, arrTransItems, Nothing, False, objCurrentClerk, 0, szBasketRef)

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "POST     ->> " & m_szBaseURL & " Data: " & MaskAPIKey(Resultstring))

        Dim ResultObj As EposWebComms.cWebRequest.cWebRequestResult = m_objWebRequests.DoPostRequest(m_szBaseURL, Nothing, Resultstring, "application/xml", String.Empty)

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "Response <<- " & ResultObj.m_szData & " Error: " & ResultObj.m_szError & " Status: " & ResultObj.m_iStatusCode & " Seconds: " & ResultObj.m_dSeconds)
        If ResultObj.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eNoError Then
            If ResultObj.m_szData.Length > 0 Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, ResultObj.m_szData)

                Dim xmlDoc As New XmlDocument
                Try
                    xmlDoc.LoadXml(ResultObj.m_szData)
                Catch ex As Exception
                    objPayResult.m_bError = True
                    objPayResult.m_szError = cUsrTxt.Txt("XML Error") & ": " & ex.Message
                End Try

                Dim xmlNodeList As XmlNodeList = Nothing
                Dim xmlNodeList2 As XmlNodeList = Nothing
                If Not objPayResult.m_bError Then
                    xmlNodeList = xmlDoc.GetElementsByTagName("result")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            objPayResult.m_szStatus = cUtilities.GetXMLValue(objNode.ChildNodes, "status")
                            objPayResult.m_szStatusMessage = cUtilities.GetXMLValue(objNode.ChildNodes, "statusMessage")
                            objPayResult.m_szMessageID = cUtilities.GetXMLValue(objNode.ChildNodes, "messageId")
                        Next
                    End If

                    ' Here M_210 also passes, as it does in DoPostRequest but not in DoReversal.
                    If objPayResult.m_szMessageID IsNot Nothing Then
                        Select Case objPayResult.m_szMessageID.ToUpper
                            Case "M_200"
                                objPayResult.m_bError = False
                            Case "M_201"
                                objPayResult.m_bError = False
                            Case "M_202"
                                objPayResult.m_bError = False
                            Case "M_204"
                                objPayResult.m_bError = False
                            Case "M_210"
                                objPayResult.m_bError = False
                            Case Else
                                If objPayResult.m_szStatus.ToUpper <> "COMPLETED" Then
                                    objPayResult.m_bError = True
                                    objPayResult.m_szError = objPayResult.m_szStatusMessage
                                End If
                        End Select
                    Else
                        objPayResult.m_bError = True
                        objPayResult.m_szError = cUtilities.getHTTPElement("h1", ResultObj.m_szData, True)
                    End If

                End If

                If Not objPayResult.m_bError Then

                    xmlNodeList = xmlDoc.GetElementsByTagName("basket")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            For Each objItem_Node As XmlNode In objNode
                                Dim iLineNo As Integer = objItem_Node.Item("lineNo").InnerText
                                Dim iItemIndex As Integer = -1
                                If arrTransItems IsNot Nothing Then
                                    Dim iLoop As Integer = 0
                                    For Each objItem As cPaymentResult.cYOYOTransItem In arrTransItems
                                        If objItem.m_iLineNo = iLineNo Then
                                            iItemIndex = iLoop
                                            If objItem.m_objPayResult Is Nothing Then
                                                objItem.m_objPayResult = New cPaymentResult.cYOYOItem
                                                objItem.m_objPayResult.m_iLineNo = iLineNo
                                                objItem.m_objPayResult.m_iQty = cUtilities.StringToInt(objItem_Node.Item("quantity").InnerText)
                                                objItem.m_objPayResult.m_dAmountAuthorised = cUtilities.StringToDouble(objItem_Node.Item("amountAuthorised").InnerText)
                                                objItem.m_objPayResult.m_dDiscountAuthorised = cUtilities.StringToDouble(objItem_Node.Item("discountAuthorised").InnerText)
                                            End If
                                            Exit For
                                        End If
                                        iLoop = iLoop + 1
                                    Next
                                End If
                            Next
                        Next
                    End If


                    xmlNodeList = xmlDoc.GetElementsByTagName("detail")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            xmlNodeList2 = objNode.ChildNodes
                            objPayResult.m_szTransactionResponse = cUtilities.GetXMLValue(xmlNodeList2, "transaction_response")
                            Try
                                objPayResult.m_dAuthValue = Val(cUtilities.GetXMLValue(xmlNodeList2, "amountAuthorised"))
                            Catch ex As Exception
                                ' Don't worry if we get here

                            End Try
                            Try
                                objPayResult.m_dDiscountAuthorised = Val(cUtilities.GetXMLValue(xmlNodeList2, "discountAuthorised"))
                            Catch ex As Exception
                                ' Don't worry if we get here

                            End Try
                            objPayResult.m_szCurrency = cUtilities.GetXMLValue(xmlNodeList2, "currency")
                            objPayResult.m_szTransactionCode = cUtilities.GetXMLValue(xmlNodeList2, "transaction_code")
                        Next
                    End If
                    xmlNodeList = xmlDoc.GetElementsByTagName("persistentParam")
                    If xmlNodeList IsNot Nothing Then
                        For Each objNode As XmlNode In xmlNodeList
                            xmlNodeList2 = objNode.ChildNodes
                            objPayResult.m_szBasketId = cUtilities.GetXMLValue(xmlNodeList2, "basketId")
                            objPayResult.m_szTransactionID = cUtilities.GetXMLValue(xmlNodeList2, "transactionId")
                        Next
                    End If
                End If

                ' Only a successful reply changes the transaction or the signs; after an error the
                ' transaction's Basketref is left untouched.
                If Not objPayResult.m_bError Then
                    If objTrans IsNot Nothing Then
                        objTrans.Transaction.Basketref = objPayResult.m_szBasketId
                    End If
                    ' The sent value was negated for refunds, so flipping the authorised amounts
                    ' back makes them match the sign the caller passed.
                    If bIsRefund Then
                        objPayResult.m_dAuthValue = objPayResult.m_dAuthValue * -1
                        objPayResult.m_dDiscountAuthorised = objPayResult.m_dDiscountAuthorised * -1
                    End If

                End If

            Else
                objPayResult.m_bError = True
                objPayResult.m_szError = cUsrTxt.Txt("No Data")
            End If
        Else
            objPayResult.m_bError = True
            objPayResult.m_szError = ResultObj.m_szError
        End If

        ' The exit is logged with the error text, so each call's outcome can be found in the
        ' general log.
        If objPayResult.m_bError Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "Out MakePayment - ERROR " & objPayResult.m_szError)
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "Out MakePayment - OK")
        End If
        Return objPayResult

    End Function

    ''' <summary>
    ''' Stores the settings and builds the one cWebRequest that MakePayment and DoReversal share.
    ''' objThisEcr must not be Nothing, because its EcrNo is read here.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal szAPIKey As String, ByVal szClientID As String, ByVal iTimeout As Integer, ByVal szLocation As String, ByVal szCompanyCode As String, ByVal szVersion As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        m_szBaseURL = szURL
        m_iTimeOut = iTimeout
        m_szLocation = szLocation
        m_szCompanyCode = szCompanyCode
        m_szVersion = szVersion

        m_szClientID = szClientID
        m_szAPIKey = szAPIKey

        ' The web request's terminal number comes from the ECR record, not from a separate
        ' argument.
        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, m_szVersion)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeOut
        m_objWebRequests.CompanyCode = m_szCompanyCode

    End Sub

#Region " IDisposable Support "
    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only records that disposal happened; the flag is set whether or not disposing is True,
        ' so repeated calls do nothing more.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Part of the standard dispose pattern; the class declares no Finalize override of its
        ' own.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
