' Links self-service kiosk clients to the EPOS: Init stores the till settings, starts an HTTP
' server and a file watcher on the KioskOrders folder, and Close stops both. Each HTTP request
' arrives in m_objHTTPServer_OnData. A POST to /ORDER decodes the order JSON into one
' AcrelecAllocateOrderEventArgs, passes it by reference through OnAllocateOrder,
' OnValidateVouchers, OnAllocatePayments and OnOrderSend while no error is flagged, then writes a
' JSON reply; a GET to /POS/STATUS asks OnOrderStatus for a status reply. The menu export builds
' an XML product and condiment file from the PLU, price, modifier and keyboard tables, and
' CreateFile asks for it by stamping the watched .ACC file. EndOfDay and DeleteAllOrders purge
' stored kiosk orders and their files.
Imports EposDatabase
Imports EposComms
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog
Imports EposComms.cHTTPListener
Imports EposDatabase.cTextFileListener

''' <summary>
''' The HTTP server, the file listener and the menu export share this instance's settings, so Init
''' must run before requests or exports rely on the price levels, clerk or paths.
''' </summary>
Public Class cAcrelecKiosk

    ''' <summary>
    ''' Filled in by the OnOrderStatus handler and turned into JSON by StatusResponse; any field the
    ''' handler leaves unset goes out as its default, so an unset m_dtBusinessDay (year 1, month 1,
    ''' day 1) is written as "10101".
    ''' </summary>
    Public Class AcrelecStatusEventArgs
        Inherits EventArgs

        Public m_szStatus As String
        Public m_dtBusinessDay As DateTime
        Public m_szCustomerReason As String
        Public m_szTechnicalReason As String
        Public m_dtDataVersion As DateTime

    End Class

    ''' <summary>
    ''' One instance is made per POST /ORDER and passed ByRef through all four order events in turn,
    ''' so each handler sees what earlier handlers wrote. The Public fields carry the till settings
    ''' in; the properties and m_objKioskOrderResult carry the outcome back to OnData.
    ''' </summary>
    Public Class AcrelecAllocateOrderEventArgs
        Inherits EventArgs

        Public m_szAppPath As String
        Public m_szCurrSymbol As String
        Public m_objThisEcr As cECRRec
        Public m_objKioskClerk As cClerkRec
        Public m_objKioskOrder As cKioskOrders.cKioskOrdersRec
        Public m_iEcrNo As Integer
        Public m_iPosLocation As Integer
        Public m_iPriceLevel As Integer
        Public m_szBaseCurrencyType As String
        Public m_lDefaultMediaNo As Long
        Public m_iEatInSeatArea As Integer
        Public m_iTakeOutSeatingArea As Integer
        Public m_szDefaultCountry As String

        ''' <summary>
        ''' The OnAllocateOrder handler must set this, because OnData reads m_bError on it straight
        ''' after that event and again after each later event to decide whether to go on.
        ''' </summary>
        Public m_objKioskOrderResult As cKioskOrders.cAllocateOrderResult

        ''' <summary>
        ''' Read back as the receipt text of a successful reply; the BillText getter turns an unset
        ''' value into an empty string so the reply never carries Nothing.
        ''' </summary>
        Private m_szBillText As String

        Private m_bOrderComplete As Boolean
        Private m_arrTaxLines As ArrayList
        Private m_arrVoucherLines As ArrayList
        Private m_dAmountPaid As Decimal
        Private m_dAmountDue As Decimal
        Private m_dTotalTax As Decimal

        ''' <summary>
        ''' When a handler sets this, OnData marks the kiosk order complete and saves that status
        ''' before replying.
        ''' </summary>
        Public Property OrderComplete As Boolean
            Get
                Return m_bOrderComplete
            End Get
            Set(value As Boolean)
                m_bOrderComplete = value
            End Set
        End Property

        Public Property TaxLines As ArrayList
            Get
                Return m_arrTaxLines
            End Get
            Set(value As ArrayList)
                m_arrTaxLines = value
            End Set
        End Property

        Public Property VoucherLines As ArrayList
            Get
                Return m_arrVoucherLines
            End Get
            Set(value As ArrayList)
                m_arrVoucherLines = value
            End Set
        End Property

        Public Property AmountPaid As Decimal
            Get
                Return m_dAmountPaid
            End Get
            Set(value As Decimal)
                m_dAmountPaid = value
            End Set
        End Property

        Public Property AmountDue As Decimal
            Get
                Return m_dAmountDue
            End Get
            Set(value As Decimal)
                m_dAmountDue = value
            End Set
        End Property

        Public Property TotalTax As Decimal
            Get
                Return m_dTotalTax
            End Get
            Set(value As Decimal)
                m_dTotalTax = value
            End Set
        End Property

        Public Property BillText As String
            Get
                If m_szBillText Is Nothing Then Return String.Empty
                Return m_szBillText
            End Get
            Set(value As String)
                m_szBillText = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' WithEvents wires OnData on this server to m_objHTTPServer_OnData; Init creates it once and
    ''' reuses it on later calls.
    ''' </summary>
    Private WithEvents m_objHTTPServer As cHTTPListener
    ''' <summary>
    ''' Watches the KioskOrders folder for *.ACC files and raises GotFile, which drives the menu
    ''' export.
    ''' </summary>
    Private WithEvents m_objFileListener As cTextFileListener

    Private m_szAppPath As String = String.Empty
    Private m_szCurrSymbol As String = String.Empty
    Private m_szBaseCurrency As String = String.Empty
    ''' <summary>
    ''' Zero or less means "not configured"; Init then looks for a debit/credit card media type to
    ''' use instead.
    ''' </summary>
    Private m_lDefaultMediaNo As Long = 0
    Private m_iEatInSeatingArea As Integer = 0
    Private m_iTakeOutSeatingArea As Integer = 0
    Private m_objThisEcr As cECRRec
    Private m_objKioskClerk As cClerkRec
    Private m_iEatInPriceLevel As Integer
    Private m_iTakeOutPriceLevel As Integer
    ''' <summary>
    ''' Set only when StartServer reports no error and cleared by Close, so IsOpen reflects whether
    ''' the last Init got the server running.
    ''' </summary>
    Private m_bOpen As Boolean = False
    ''' <summary>
    ''' Passed on to ExportMenu from GotFile; Init seeds it from the ECR business date and EndOfDay
    ''' replaces it.
    ''' </summary>
    Private m_dtNewBusDate As DateTime
    ''' <summary>
    ''' The stamp file CreateFile writes and GotFile reads; it sits in the watched KioskOrders
    ''' folder and has the .ACC extension the listener filters on.
    ''' </summary>
    Private m_szListenFile As String = ""

    ''' <summary>
    ''' Empties kiosk order storage completely: dropping and recreating the table removes every row
    ''' in any status, then every file in the KioskOrders folder is deleted as well.
    ''' </summary>
    Public Shared Sub DeleteAllOrders(szAppPath As String)

        Dim objTable As New cKioskOrders
        objTable.DropTable()
        objTable.CreateTable()
        DeleteFilesFromFolder(szAppPath & "KioskOrders", "*.*", 0)

    End Sub

    ''' <summary>
    ''' Deletes kiosk orders from business days before dtNewBusDate unless they reached the printed
    ''' state, together with each order's .Bin file named from its track GUID.
    ''' </summary>
    Public Sub EndOfDay(szAppPath As String, dtNewBusDate As DateTime)

        m_dtNewBusDate = dtNewBusDate

        ' Removes any pending menu-export stamp so a stale request is not picked up after the day
        ' changes.
        If String.IsNullOrEmpty(m_szListenFile) = False Then
            DeleteFile(m_szListenFile)
        End If

        Dim objTable As New cKioskOrders, arrDeletedOrders As New ArrayList, objOrder As cKioskOrders.cKioskOrdersRec

        ' The matching orders are gathered into a list first and only deleted after the recordset
        ' is closed, so the deletes never run against rows the loop is still reading.
        If objTable.Open("Select * From KioskOrders Where BusinessDate < " & cRecordset.MakeSqlDate(dtNewBusDate, True), False) Then
            Do Until objTable.EOF

                objOrder = New cKioskOrders.cKioskOrdersRec
                objOrder.InitFromDataBase(objTable)
                ' Printed orders from earlier days are kept; every other status is purged.
                If objOrder.m_eKPStatus <> cKioskOrders.cKioskOrdersRec.eKPSendStatus.ePrinted Then
                    arrDeletedOrders.Add(objOrder)
                End If

                objTable.MoveNext()
            Loop
        End If

        objTable.Close()

        If arrDeletedOrders.Count > 0 Then
            For Each objOrder In arrDeletedOrders
                objTable.Execute("Delete From KioskOrders WHERE ID = " & objOrder.m_lID, True)
                DeleteFile(szAppPath & "KioskOrders\" & objOrder.m_szTrackGUID & ".Bin")
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes a fresh GUID into the listen file so each request carries a different stamp; GotFile
    ''' compares stamps to tell whether another request came in while it was exporting. Does nothing
    ''' before Init has set the path.
    ''' </summary>
    Public Sub CreateFile()
        If String.IsNullOrEmpty(m_szListenFile) Then Exit Sub
        WriteToFile(m_szListenFile, Guid.NewGuid.ToString, False)
    End Sub

    ''' <summary>
    ''' Outcome of Init: m_bError is set on any failure and m_szError holds the reason, either
    ''' Init's own check or the text from StartServer.
    ''' </summary>
    Public Class cResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Stores every setting before any check, so a failed Init still changes the price levels,
    ''' paths and credentials. The returned cResult reports the first failure met, in order: missing
    ''' kiosk clerk, then a port of zero or less, then the server start.
    ''' </summary>
    Public Function Init(iPort As Integer, szAppPath As String, _
                         szCurrSymbol As String, objThisEcr As cECRRec, _
                         szBaseCurrency As String, _
                         iEatInPriceLevel As Integer, iTakeOutPriceLevel As Integer, _
                         szExPortFolder As String, szUserName As String, szPassWord As String, _
                         sslFriendlyname As String, lDefaultMediaNo As Long, _
                         iEatInSeatingArea As Integer, iTakeOutSeatingArea As Integer, objEposEngine As cEposEngine) As cResult

        Dim objRet As New cResult

        m_szAppPath = szAppPath
        m_szCurrSymbol = szCurrSymbol
        m_szBaseCurrency = szBaseCurrency
        m_lDefaultMediaNo = lDefaultMediaNo
        m_iEatInSeatingArea = iEatInSeatingArea
        m_iTakeOutSeatingArea = iTakeOutSeatingArea
        m_objThisEcr = objThisEcr
        m_iEatInPriceLevel = iEatInPriceLevel
        m_iTakeOutPriceLevel = iTakeOutPriceLevel
        m_szExportFolder = szExPortFolder
        m_szUserName = szUserName
        m_szPassword = szPassWord
        m_sslFriendlyname = sslFriendlyname
        ' GotFile exports with this date until EndOfDay replaces it.
        m_dtNewBusDate = objThisEcr.BusinessDate

        ' Deleting the stamp at start-up drops any export request left over from an earlier run.
        m_szListenFile = m_szAppPath & "KioskOrders\AccKiosk.ACC"
        DeleteFile(m_szListenFile)

        Dim objClerk As New cClerk
        ' The kiosk clerk is looked up from the clerk cache by this fixed number; without it Init
        ' fails with "No Kiosk Clerk".
        m_objKioskClerk = objClerk.FindCache(999999998)


        ' The first debit/credit card media type found becomes the default media; if none exists
        ' the value stays below 1.
        If m_lDefaultMediaNo < 1 Then
            Dim objMediaRec As cMediaRec
            objMediaRec = New cMedia().FindMediaType(cMediaRec.eNumMediaTypes.eDebitCreditCard)
            If objMediaRec IsNot Nothing Then
                m_lDefaultMediaNo = objMediaRec.m_lMediaNo
            End If
        End If

        ' Stops any server and listener from an earlier Init before the checks, so a re-Init that
        ' fails leaves nothing listening.
        Close()

        If m_objKioskClerk Is Nothing Then
            objRet.m_bError = True
            objRet.m_szError = "No Kiosk Clerk"
            Return objRet
        End If

        If iPort <= 0 Then
            objRet.m_bError = True
            objRet.m_szError = "No Port"
            Return objRet
        End If

        ' Objects are created only when missing, so repeated Init calls reuse them and AddListener
        ' runs just once per instance.
        If m_objHTTPServer Is Nothing Then
            m_objHTTPServer = New cHTTPListener
        End If

        If m_objFileListener Is Nothing Then
            m_objFileListener = New cTextFileListener
            ' The listener leaves found files in place; GotFile deletes the stamp itself once its
            ' export has caught up.
            m_objFileListener.DontDeleteFile = True
            m_objFileListener.AddListener(m_szAppPath & "KioskOrders", "*.ACC")
        End If

        ' The listener is started before the HTTP server and stays running even when StartServer
        ' then fails.
        m_objFileListener.StartListen()

        Dim objStart As cHTTPListener.cStartResult
        ' sslFriendlyname also turns on the username/password check in OnData when it is
        ' non-empty.
        objStart = m_objHTTPServer.StartServer(iPort, sslFriendlyname)
        If objStart.m_bError = False Then
            m_bOpen = True
        End If

        objRet.m_bError = objStart.m_bError
        objRet.m_szError = objStart.m_szError

        Return objRet

    End Function

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return m_bOpen
        End Get
    End Property

    ''' <summary>
    ''' Safe to call before Init or repeatedly: each part is stopped only if it exists, and the
    ''' stamp file is removed so no export fires while closed.
    ''' </summary>
    Public Sub Close()

        m_bOpen = False
        If m_objHTTPServer IsNot Nothing Then
            m_objHTTPServer.StopServer()
        End If

        If m_objFileListener IsNot Nothing Then
            m_objFileListener.StopListen()
        End If

        If String.IsNullOrEmpty(m_szListenFile) = False Then
            DeleteFile(m_szListenFile)
        End If

    End Sub

    ''' <summary>
    ''' All events pass their arguments ByRef so handlers can fill in results that OnData and
    ''' StatusResponse read afterwards.
    ''' </summary>
    Public Event OnOrderSend(sender As Object, ByRef e As AcrelecAllocateOrderEventArgs)
    Public Event OnValidateVouchers(sender As Object, ByRef e As AcrelecAllocateOrderEventArgs)
    Public Event OnOrderStatus(sender As Object, ByRef e As AcrelecStatusEventArgs)
    Public Event OnAllocateOrder(sender As Object, ByRef e As AcrelecAllocateOrderEventArgs)
    Public Event OnAllocatePayments(sender As Object, ByRef e As AcrelecAllocateOrderEventArgs)

    ''' <summary>
    ''' Handles every HTTP request and always answers with a JSON body; every error path replies
    ''' with order ID "-1" and a reason, and only a successful order gets status 201. The reply text
    ''' is logged at the end whatever the path.
    ''' </summary>
    Private Sub m_objHTTPServer_OnData(sender As Object, ByRef e As HttpListenerEventArgs) Handles m_objHTTPServer.OnData

        Dim objUri As Uri = Nothing
        ' Request URLs arrive as a path and query only, so a dummy scheme and host are added to
        ' let Uri parse them; if parsing fails, objUri stays Nothing and the "Cannot Construct
        ' URL" reply is sent.
        Dim szProto As String = "http://localhost" & e.URL

        Try
            objUri = New Uri(szProto)
        Catch ex As Exception
            'bad URL
        End Try

        ' Credentials are checked only when an SSL name and a username are both configured; in
        ' every other setup all requests count as authorised.
        Dim bOKUserName As Boolean

        If m_sslFriendlyname.Length > 0 Then
            If m_szUserName.Length > 0 Then
                bOKUserName = True
                If e.UserName <> m_szUserName Then bOKUserName = False
                If e.Password <> m_szPassword Then bOKUserName = False
            Else
                bOKUserName = True
            End If
        Else
            bOKUserName = True
        End If

        Dim objInterFace As cInterfaces.cAcrelecKioskInterface
        ' The kiosk interface settings give the protocol version, which is copied onto the order
        ' before decoding and later decides whether adjustments are cleared.
        objInterFace = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePOSLink_AcrelecKiosk)
        Dim objKioskOrder As New cKioskOrders.cKioskOrdersRec

        objKioskOrder.Version = objInterFace.Version

        If bOKUserName Then

            If Not objUri Is Nothing Then

                cQueryData.GetQueryData(objUri.Query)

                Select Case objUri.AbsolutePath.ToUpper
                    Case "/ORDER"
                        Select Case e.Method
                            Case "POST"
                                ' The posted body is decoded into objKioskOrder, which then
                                ' travels through the events inside objArgs.
                                objKioskOrder.DecodeJson(m_szAppPath, e.DataString)

                                Dim arrMediaTypes As SortedList
                                arrMediaTypes = New cMedia().SortedCache
                                ' The default country is the base currency code only when some
                                ' media with a positive number is a foreign currency with a
                                ' non-zero exchange rate; otherwise it stays empty. Errors while
                                ' scanning the media cache are ignored and leave it empty.
                                Dim szcountryCode As String = String.Empty
                                Try
                                    If arrMediaTypes IsNot Nothing Then
                                        For Each objMedia2 As DictionaryEntry In arrMediaTypes
                                            Dim objMedia As cMediaRec
                                            objMedia = objMedia2.Value
                                            If objMedia IsNot Nothing Then
                                                If objMedia.m_lMediaNo > 0 Then
                                                    If objMedia.OtherCurrency AndAlso _
                                                       objMedia.m_dExchRate <> 0 Then
                                                        szcountryCode = m_szBaseCurrency
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception

                                End Try

                                Dim objArgs As New AcrelecAllocateOrderEventArgs

                                objArgs.m_szAppPath = m_szAppPath
                                objArgs.m_szCurrSymbol = m_szCurrSymbol
                                objArgs.m_objThisEcr = m_objThisEcr
                                objArgs.m_objKioskClerk = m_objKioskClerk
                                objArgs.m_objKioskOrder = objKioskOrder
                                ' ECR number, location and price level come from the global
                                ' options, not from the objThisEcr passed to Init.
                                objArgs.m_iEcrNo = gblOptions.cThisECR.EcrNo
                                objArgs.m_iPosLocation = gblOptions.cThisECR.EcrLocation
                                objArgs.m_iPriceLevel = gblOptions.cThisECR.DefaultPriceLevel
                                objArgs.m_szBaseCurrencyType = m_szBaseCurrency
                                objArgs.m_lDefaultMediaNo = m_lDefaultMediaNo
                                objArgs.m_iEatInSeatArea = m_iEatInSeatingArea
                                objArgs.m_iTakeOutSeatingArea = m_iTakeOutSeatingArea
                                objArgs.m_szDefaultCountry = szcountryCode

                                ' Each later event runs only while no handler has set m_bError:
                                ' validate vouchers, then payments, then send. An error from
                                ' voucher validation therefore skips both payments and send.
                                RaiseEvent OnAllocateOrder(Me, objArgs)

                                If Not objArgs.m_objKioskOrderResult.m_bError Then

                                    RaiseEvent OnValidateVouchers(Me, objArgs)

                                    If Not objArgs.m_objKioskOrderResult.m_bError Then
                                        RaiseEvent OnAllocatePayments(Me, objArgs)
                                    End If

                                    If Not objArgs.m_objKioskOrderResult.m_bError Then
                                        RaiseEvent OnOrderSend(Me, objArgs)
                                    End If

                                    ' For version 1 update orders, adjustments are cleared on the
                                    ' result's transaction after the events, whether or not an
                                    ' error occurred.
                                    If objKioskOrder.Version = cInterfaces.cAcrelecKioskInterface.eVersion.eVersion_1 AndAlso _
                                       objArgs.m_objKioskOrder.m_eFunctionNumber = cKioskOrders.cKioskOrdersRec.eFunctionIds.eUpdate Then
                                        objArgs.m_objKioskOrder.ClearAdjustments(objArgs.m_objKioskOrderResult.m_objTransaction)
                                    End If

                                    ' A failure still answers with HTTP 200; the error shows as
                                    ' order ID "-1" with the handler's error text as the reason.
                                    If objArgs.m_objKioskOrderResult.m_bError Then
                                        objKioskOrder.m_szOrderID = "-1"
                                        objKioskOrder.m_dtEventTime = Date.Now
                                        objKioskOrder.m_szReason = objArgs.m_objKioskOrderResult.m_szError
                                        e.DataBits = objKioskOrder.JsonResponse
                                        e.StatusCode = 200
                                    Else
                                        ' Marking the order complete happens before the reply is
                                        ' built, so the stored status is saved even if the kiosk
                                        ' never gets the reply.
                                        If objArgs.OrderComplete Then
                                            objKioskOrder.m_eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.eComplete
                                            cKioskOrders.SetOrderStatus(m_szAppPath, objKioskOrder)
                                        End If

                                        objKioskOrder.m_szOrderID = objArgs.m_objKioskOrderResult.m_lOrderID
                                        objKioskOrder.m_szReason = "Success"
                                        objKioskOrder.m_szReceipt = objArgs.BillText
                                        ' Totals go out in minor units: an AmountDue of 12.34 is
                                        ' sent as 1234.
                                        objKioskOrder.m_lTotals_AmountDue = objArgs.AmountDue * 100
                                        objKioskOrder.m_lTotals_AmountPaid = objArgs.AmountPaid * 100
                                        objKioskOrder.m_szOrderPOSNumber = objArgs.m_objKioskOrder.BillNo
                                        ' One tax item is added per tax line a handler supplied;
                                        ' with no tax lines the reply carries none.
                                        If objArgs.TaxLines IsNot Nothing Then
                                            If objArgs.TaxLines.Count > 0 Then
                                                For Each objTax As cTaxRatesRec In objArgs.TaxLines
                                                    ' Tax is rounded to two places before scaling, so a
                                                    ' TotalTax of 1.2 is sent as 120. The rate is scaled
                                                    ' the same way, so a rate of 17.5 becomes 1750.
                                                    Dim lTaxDue As Long = Math.Round(objTax.TotalTax, 2) * 100
                                                    Dim objTaxItem As New cKioskOrders.cKioskOrdersRec.cKioskTaxItem
                                                    objTaxItem.m_lTaxID = objTax.m_lTaxNo
                                                    objTaxItem.m_iTaxAmount = lTaxDue
                                                    objTaxItem.m_iTaxRate = objTax.TaxRate * 100
                                                    objKioskOrder.AddTaxItem(objTaxItem)
                                                Next
                                            End If
                                        End If
                                        e.DataBits = objKioskOrder.JsonResponse
                                        e.StatusCode = 201
                                    End If

                                Else

                                    ' OnAllocateOrder itself failed, so no later event ran and an
                                    ' error reply is sent.
                                    objKioskOrder.m_szOrderID = "-1"
                                    objKioskOrder.m_dtEventTime = Date.Now
                                    objKioskOrder.m_szReason = objArgs.m_objKioskOrderResult.m_szError
                                    e.DataBits = objKioskOrder.JsonResponse
                                    e.StatusCode = 200

                                End If
                                e.ContentType = "application/json;charset=UTF-8"

                            ' Any method but POST on /ORDER gets a "not supported" reply that
                            ' names the URL and caller IP.
                            Case Else

                                objKioskOrder.m_szOrderID = "-1"
                                objKioskOrder.m_dtEventTime = Date.Now
                                objKioskOrder.m_szReason = "Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = objKioskOrder.JsonResponse

                        End Select

                    Case "/POS/STATUS"

                        Select Case e.Method
                            Case "GET"
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = StatusResponse()
                            Case Else

                                objKioskOrder.m_szOrderID = "-1"
                                objKioskOrder.m_dtEventTime = Date.Now
                                objKioskOrder.m_szReason = "Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = objKioskOrder.JsonResponse

                        End Select

                    Case Else

                        ' Paths that only begin with /POS/STATUS, such as one with an extra
                        ' segment, are also answered with status for GET; other methods on such
                        ' paths set no reply here.
                        If objUri.AbsolutePath.ToUpper.StartsWith("/POS/STATUS") Then

                            Select Case e.Method
                                Case "GET"
                                    e.ContentType = "application/json;charset=UTF-8"
                                    e.StatusCode = 200
                                    e.DataBits = StatusResponse()
                            End Select

                        Else

                            objKioskOrder.m_szOrderID = "-1"
                            objKioskOrder.m_dtEventTime = Date.Now
                            objKioskOrder.m_szReason = "Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP
                            e.ContentType = "application/json;charset=UTF-8"
                            e.StatusCode = 200
                            e.DataBits = objKioskOrder.JsonResponse

                        End If

                End Select

            Else

                objKioskOrder.m_szOrderID = "-1"
                objKioskOrder.m_dtEventTime = Date.Now
                objKioskOrder.m_szReason = "Cannot Construct URL (" & e.URL & ") IP = " & e.IP
                e.ContentType = "application/json;charset=UTF-8"
                e.StatusCode = 200
                e.DataBits = objKioskOrder.JsonResponse

            End If

        Else

            ' Failed credentials still get HTTP 200, with "unauthorized" as the reason and order
            ' ID "-1".
            objKioskOrder.m_szOrderID = "-1"
            objKioskOrder.m_szReason = "unauthorized"
            objKioskOrder.m_dtEventTime = Date.Now
            e.ContentType = "application/json;charset=UTF-8"
            e.StatusCode = 200
            e.DataBits = objKioskOrder.JsonResponse

        End If

        ' Every reply body is logged before OnData returns.
        Log(m_szAppPath, cLog.eLogType.eException, "SENT: " & e.DataBits)

    End Sub

    ''' <summary>
    ''' Raises OnOrderStatus for the handler to fill in, then hand-builds the JSON reply. Strings
    ''' are copied as the handler left them.
    ''' </summary>
    Private Function StatusResponse() As String

        Dim objArgs As New AcrelecStatusEventArgs

        RaiseEvent OnOrderStatus(Me, objArgs)

        Dim szRet As String = String.Empty
        szRet &= "{"
        szRet &= AddJSONField("Status", objArgs.m_szStatus, True, True)
        ' BusinessDay is the unpadded year followed by two-digit month and day, so a day of 7 is
        ' written as "07".
        szRet &= AddJSONField("BusinessDay", objArgs.m_dtBusinessDay.Year & objArgs.m_dtBusinessDay.Month.ToString.PadLeft(2, "0") & objArgs.m_dtBusinessDay.Day.ToString.PadLeft(2, "0"), True, True)
        szRet &= AddJSONField("CustomerReason", objArgs.m_szCustomerReason, True, True)
        szRet &= AddJSONField("TechnicalReason", objArgs.m_szTechnicalReason, True, True)
        ' DataVersion is written as year-month-day and hour:minute:second, each part after the
        ' year padded to two digits.
        szRet &= AddJSONField("DataVersion", objArgs.m_dtDataVersion.Year & "-" & objArgs.m_dtDataVersion.Month.ToString.PadLeft(2, "0") & "-" & objArgs.m_dtDataVersion.Day.ToString.PadLeft(2, "0") & " " & objArgs.m_dtDataVersion.Hour.ToString.PadLeft(2, "0") & ":" & objArgs.m_dtDataVersion.Minute.ToString.PadLeft(2, "0") & ":" & objArgs.m_dtDataVersion.Second.ToString.PadLeft(2, "0"), True, False)
        szRet &= "}"

        Return szRet

    End Function

    ''' <summary>
    ''' Reads the last PLU edit time, stored as a tick count in LastPLUEdit.txt. A missing or empty
    ''' file, or a tick count that DateTime rejects, gives the current time instead.
    ''' </summary>
    Public ReadOnly Property DataVersion As DateTime
        Get
            Dim dtRet As DateTime = DateTime.Now
            If FileExists(m_szAppPath & "LastPLUEdit.txt") Then
                Dim lTickCount As Long
                Dim szTxt As String
                szTxt = ReadFile(m_szAppPath & "LastPLUEdit.txt")
                If szTxt.Length > 0 Then
                    lTickCount = StringToLong(szTxt)
                    Try
                        dtRet = New DateTime(lTickCount)
                    Catch ex As Exception

                    End Try
                End If
            End If
            Return dtRet
        End Get
    End Property

    ''' <summary>
    ''' Builds the export's Sig value from the current clock as year, month, day, hour and minute
    ''' with no separators; with bShortYear the year has 2000 taken off, so a year of 2030 is
    ''' written as 30.
    ''' </summary>
    Private Function CreateDateTimeString(dtDate As DateTime, bShortYear As Boolean) As String
        Dim szYear As Integer = DateTime.Now.Year
        If bShortYear Then
            szYear -= 2000
        End If
        Return szYear & _
            DateTime.Now.Month.ToString.PadLeft(2, "0") & _
            DateTime.Now.Day.ToString.PadLeft(2, "0") & _
            DateTime.Now.Hour.ToString.PadLeft(2, "0") & _
            DateTime.Now.Minute.ToString.PadLeft(2, "0")
    End Function

    ''' <summary>
    ''' Product IDs join a leading "1", the modifier number padded to two digits and the PLU number:
    ''' modifier 3 and PLU 456 give "103456". A modifier of 100 or more makes the middle part three
    ''' digits.
    ''' </summary>
    Private Function MakePLUNO(iModNo As Integer, lPLUNO As Long) As String
        Dim szModNo As String
        szModNo = CStr(iModNo)
        szModNo = szModNo.PadLeft(2, "0")
        Return "1" & szModNo & lPLUNO.ToString
    End Function

    ''' <summary>
    ''' Writes one Product element per modifier that qualifies for this PLU, each with take-out and
    ''' eat-in prices from the two configured price levels and, where present, a list of its
    ''' condiment groups.
    ''' </summary>
    Private Sub OutPutProductLine(objPLURec As cPluRec, ByRef fs As IO.StreamWriter, arrModifiers As SortedList, arrKeyboardData As SortedList)
        Dim objPrices As New cPluPrices
        Dim szText As String = String.Empty
        Dim objKeyHeader As New cKeyboardHead
        Dim objKeyHead As cKeyboardHeadRec
        ' Escaping keeps characters such as & or < in a description from breaking the XML.
        Dim szMenuName As String = System.Security.SecurityElement.Escape(objPLURec.Description)

        Dim objModRec As cModifiersRec

        For Each kvp As DictionaryEntry In arrModifiers
            objModRec = kvp.Value

            Dim dPriceTO As Double, dPriceEatIn As Double

            ' Both price lookups use the cached price row for this PLU and price level, indexed by
            ' the modifier number.
            dPriceTO = objPrices.FindCache(objPLURec.m_lPluNo, m_iTakeOutPriceLevel, True).Price(objModRec.ModifierNo)
            dPriceEatIn = objPrices.FindCache(objPLURec.m_lPluNo, m_iEatInPriceLevel, True).Price(objModRec.ModifierNo)

            Dim bOutPut As Boolean = False

            ' Modifier 1 is always written so every enabled PLU appears at least once. Other
            ' modifiers appear only with a non-zero price at either level, or when that
            ' modifier/PLU pair sits on an exported condiment keyboard.
            If objModRec.ModifierNo = 1 Then
                bOutPut = True
            Else
                If dPriceTO <> 0 Then bOutPut = True
                If dPriceEatIn <> 0 Then bOutPut = True
            End If

            If bOutPut = False Then
                For Each kvp2 As DictionaryEntry In arrKeyboardData
                    Dim objKeyBoardData As cKeyboardData
                    objKeyBoardData = kvp2.Value
                    If objKeyBoardData.HasPLU(objModRec.ModifierNo, objPLURec.m_lPluNo) Then
                        bOutPut = True
                        Exit For
                    End If
                Next
            End If

            If bOutPut Then

                szText = String.Empty
                szText &= "<Product"

                OutPutXMLAttribute(szText, "ID", MakePLUNO(objModRec.ModifierNo, objPLURec.m_lPluNo), True)
                OutPutXMLAttribute(szText, "Name", szMenuName, True)
                OutPutXMLAttribute(szText, "CategoryID", objPLURec.m_iSalesGroup, True)
                OutPutXMLAttribute(szText, "PriceTakeOUT", FormatNumber(dPriceTO, 2), True)
                OutPutXMLAttribute(szText, "PriceTakeIN", FormatNumber(dPriceEatIn, 2), True)
                If objPLURec.m_bDisabled Then
                    OutPutXMLAttribute(szText, "ActivationStatus", "0", True)
                Else
                    OutPutXMLAttribute(szText, "ActivationStatus", "1", True)
                End If
                szText &= ">"
                ' A failed write of the opening tag is ignored; the nested lines are still written
                ' after it.
                Try
                    fs.WriteLine(szText)
                Catch ex As Exception

                End Try

                ' Trigger slots 0 to 10 are checked. A slot becomes a Modifier reference only when
                ' it names a keyboard that has exported condiment data and a condiment keyboard
                ' header, whose min/max item counts give MinQty and MaxQty.
                If objPLURec.HasCondimentLists Then
                    Dim arrModOut As New ArrayList
                    For i As Integer = 0 To 10
                        If objPLURec.TriggerList(i) > 0 AndAlso arrKeyboardData.ContainsKey(objPLURec.TriggerList(i)) Then
                            objKeyHead = objKeyHeader.FindCache(cKeyboardHeadRec.eKeyBoardType.eCondiment, objPLURec.TriggerList(i))
                            If objKeyHead IsNot Nothing Then
                                szText = String.Empty
                                szText &= "<Modifier"
                                OutPutXMLAttribute(szText, "ID", objPLURec.TriggerList(i), True)
                                OutPutXMLAttribute(szText, "DefQty", "0", True)
                                OutPutXMLAttribute(szText, "MinQty", objKeyHead.m_MinItems, True)
                                OutPutXMLAttribute(szText, "MaxQty", objKeyHead.m_MaxItems, True)
                                szText &= "/>"
                                arrModOut.Add(szText)
                            End If
                        End If
                    Next
                    ' The Modifiers wrapper is written only when at least one reference was built,
                    ' so products without usable triggers get no empty element.
                    If arrModOut.Count > 0 Then
                        WriteLine(fs, "<Modifiers>")
                        For Each szM As String In arrModOut
                            WriteLine(fs, szM)
                        Next
                        WriteLine(fs, "</Modifiers>")
                    End If
                End If

                WriteLine(fs, "</Product>")

            End If

        Next

    End Sub

    ''' <summary>
    ''' Collects the condiment Product lines for one keyboard, plus a set of its modifier/PLU pairs
    ''' that OutPutProductLine asks about.
    ''' </summary>
    Private Class cKeyboardData
        Public m_iKeyboardNo As Integer
        Public m_arrLines As New ArrayList
        Private m_arrPLUS As New Hashtable

        ''' <summary>
        ''' Keys have the form "modifier:PLU", for example "2:456". The hashtable is used only as a
        ''' set, so adding a pair twice has no effect.
        ''' </summary>
        Public Sub AddPLU(iMod As Integer, lPLUNo As Long)
            Dim szKey As String = iMod & ":" & lPLUNo
            If m_arrPLUS.ContainsKey(szKey) = False Then
                m_arrPLUS.Add(szKey, Nothing)
            End If
        End Sub

        Public Function HasPLU(iMod As Integer, lPLuNo As Long) As Boolean
            Dim szKey As String = iMod & ":" & lPLuNo
            Return m_arrPLUS.ContainsKey(szKey)
        End Function
    End Class

    ''' <summary>
    ''' Polls every half second while an export is flagged as running, giving up after two minutes
    ''' whether or not it has finished.
    ''' </summary>
    Public Sub WaitForExportMenu()
        Dim dt As DateTime = DateTime.Now.AddMinutes(2)
        Do While m_bExportingMenu
            If DateTime.Now > dt Then Exit Sub
            System.Threading.Thread.Sleep(500)
        Loop
    End Sub

    ''' <summary>
    ''' Builds AcrelecData.xml in the export folder. It writes a temporary file first and replaces
    ''' the real file only when nothing failed, so readers never see a half-written menu. The
    ''' outcome goes into the shared m_objExportRet.
    ''' </summary>
    Private Sub ExportMenuProc()

        Dim objPLUTable As New cPlu
        Dim objPluPricesTable As New cPluPrices
        Dim objPrice As cPluPricesRec

        Dim szItem As String
        Dim objKeyboardDet As New cKeyboardDet
        Dim objKeyboardData As cKeyboardDetRec

        Dim objKeyboardHead As New cKeyboardHead
        Dim objMods As New cModifiers
        Dim arrModifiers As New SortedList, objModRec As cModifiersRec

        Dim arrKeyboardData As New SortedList

        ' The lock on this instance serialises exports, so a threaded export and one started from
        ' GotFile never write the temporary file at the same time.
        SyncLock Me
            Try
                ' The shared result is reset at the start of every run, so it reflects only the
                ' latest export.
                m_objExportRet.m_bError = False
                m_objExportRet.m_szError = String.Empty

                Log(m_szAppPath, cLog.eLogType.eException, "In ExportMenuProc To: " & ExportFolder)

                CreateFolder(ExportFolder)

                ' WaitForExportMenu watches this flag; it is cleared after the file work, before
                ' the outcome is logged.
                m_bExportingMenu = True

                'PRELOAD MODIFIERS
                If objMods.Open("Select * From Modifiers", False) Then
                    Do Until objMods.EOF
                        objModRec = New cModifiersRec
                        objModRec.InitFromDatabase(objMods)
                        ' When several rows share a modifier number, the first one read is kept.
                        If arrModifiers.ContainsKey(objModRec.ModifierNo) = False Then
                            arrModifiers.Add(objModRec.ModifierNo, objModRec)
                        End If
                        objMods.MoveNext()
                    Loop
                End If
                objMods.Close()

                ' Modifier 1 is added as a blank record if the table lacks it, because
                ' OutPutProductLine always writes modifier 1 and key handling falls back to it.
                If arrModifiers.ContainsKey(1) = False Then
                    objModRec = New cModifiersRec
                    arrModifiers.Add(1, objModRec)
                End If

                Dim arrKeyboards As New SortedList
                Dim iKeyboardNo As Integer

                ' Only condiment keyboards are collected, one entry per keyboard number, sorted by
                ' number.
                If objKeyboardHead.Open("Select * From KeyboardHead Where KeyboardType=" & cKeyboardHeadRec.eKeyBoardType.eCondiment & " ORDER BY KeyboardNo", False) Then
                    Do Until objKeyboardHead.EOF
                        If arrKeyboards.ContainsKey(objKeyboardHead.IntValue("KeyboardNo")) = False Then
                            arrKeyboards.Add(objKeyboardHead.IntValue("KeyboardNo"), objKeyboardHead.IntValue("KeyboardNo"))
                        End If
                        objKeyboardHead.MoveNext()
                    Loop
                End If
                objKeyboardHead.Close()

                Dim fs As IO.StreamWriter

                ' Output goes to a .tmp file first; the .xml name is used only for the finished
                ' file.
                Dim szDataFile As String = ExportFolder & "AcrelecData.tmp"
                Dim szRealFile As String = ExportFolder & "AcrelecData.xml"

                fs = OpenStreamWriter(szDataFile, System.Text.Encoding.UTF8)

                If fs IsNot Nothing Then

                    If arrKeyboards.Count > 0 Then

                        For Each kvpK As DictionaryEntry In arrKeyboards

                            iKeyboardNo = kvpK.Key

                            ' Keys are read in page, column and row order, so each keyboard's
                            ' condiment products come out in on-screen order.
                            If objKeyboardDet.Open("Select * From KeyboardDet where KeyboardNo = " & iKeyboardNo & " ORDER BY PageNo,KeyCol,KeyRow", False) Then

                                If objKeyboardDet.EOF = False Then

                                    Dim objData As cKeyboardData
                                    objData = Nothing

                                    Do Until objKeyboardDet.EOF

                                        objKeyboardData = New cKeyboardDetRec
                                        objKeyboardData.InitFromDatabase(objKeyboardDet)
                                        ' Only popup-menu keys with a positive offset become
                                        ' condiment products; the offset is taken as a PLU number,
                                        ' and missing or disabled PLUs are skipped.
                                        If objKeyboardData.m_KeyOffset > 0 Then
                                            If objKeyboardData.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ecmdPopupMenuKey Then
                                                Dim objPLU As cPluRec
                                                objPLU = objPLUTable.FindCache(objKeyboardData.m_KeyOffset)
                                                If objPLU IsNot Nothing Then
                                                    If objPLU.m_bDisabled = False Then
                                                        Dim iMod As Integer = 1

                                                        ' The key's own modifier is used only when it exists
                                                        ' in the modifier list; otherwise modifier 1 is
                                                        ' used, which keeps the product ID consistent with
                                                        ' the main product list.
                                                        If objKeyboardData.m_iModifier > 0 Then
                                                            If arrModifiers.ContainsKey(objKeyboardData.m_iModifier) Then
                                                                iMod = objKeyboardData.m_iModifier
                                                            End If
                                                        End If

                                                        szItem = String.Empty
                                                        szItem &= "<Product"
                                                        OutPutXMLAttribute(szItem, "ID", MakePLUNO(iMod, objKeyboardData.m_KeyOffset), True)
                                                        OutPutXMLAttribute(szItem, "DefQty", "0", True)
                                                        OutPutXMLAttribute(szItem, "MinQty", "0", True)
                                                        OutPutXMLAttribute(szItem, "MaxQty", "1", True)

                                                        ' Condiment prices come from the same eat-in and
                                                        ' take-out price levels as the main products, but
                                                        ' through CondimentPrice for the chosen modifier.
                                                        objPrice = objPluPricesTable.FindCache(objKeyboardData.m_KeyOffset, m_iEatInPriceLevel, True)
                                                        OutPutXMLAttribute(szItem, "PriceTakeIN", FormatNumber(objPrice.CondimentPrice(iMod), 2), True)
                                                        objPrice = objPluPricesTable.FindCache(objKeyboardData.m_KeyOffset, m_iTakeOutPriceLevel, True)
                                                        OutPutXMLAttribute(szItem, "PriceTakeOUT", FormatNumber(objPrice.CondimentPrice(iMod), 2), True)
                                                        szItem &= "/>"

                                                        ' A keyboard gets a cKeyboardData entry only once it
                                                        ' yields at least one product, so keyboards with no
                                                        ' usable keys are absent from arrKeyboardData.
                                                        If arrKeyboardData.ContainsKey(kvpK.Key) Then
                                                            objData = arrKeyboardData(kvpK.Key)
                                                        Else
                                                            objData = New cKeyboardData
                                                            objData.m_iKeyboardNo = kvpK.Key
                                                            arrKeyboardData.Add(kvpK.Key, objData)
                                                        End If

                                                        objData.AddPLU(iMod, objKeyboardData.m_KeyOffset)
                                                        objData.m_arrLines.Add(szItem)

                                                    End If
                                                End If
                                            End If
                                        End If

                                        objKeyboardDet.MoveNext()

                                    Loop

                                End If

                                objKeyboardDet.Close()

                            End If

                        Next

                    End If

                    ' The XML header and every later element are written only once the enabled-PLU
                    ' query opens; if it fails, the error is recorded and the real file is left
                    ' alone.
                    If objPLUTable.Open("Select * From PLUS where PluDisabled=0", False) Then

                        Dim szSig As String = CreateDateTimeString(DateTime.Now, True)

                        WriteLine(fs, "<?xml version=""1.0"" encoding=""UTF-8""?>")
                        WriteLine(fs, "<Data Sig=""" & szSig & """>")
                        WriteLine(fs, "<Products>")

                        Dim objPLURec As cPluRec

                        Do Until objPLUTable.EOF
                            objPLURec = New cPluRec

                            objPLURec.InitFromDatabase(objPLUTable)

                            ' Records are checked again after loading, so only enabled PLUs reach
                            ' OutPutProductLine.
                            If objPLURec.m_bDisabled = False Then
                                OutPutProductLine(objPLURec, fs, arrModifiers, arrKeyboardData)
                            End If
                            objPLUTable.MoveNext()

                        Loop
                        WriteLine(fs, "</Products>")

                        ' Each condiment keyboard becomes a Modifier element whose ID is the
                        ' keyboard number, which is the same number products use in their own
                        ' Modifier references.
                        If arrKeyboardData.Count > 0 Then
                            WriteLine(fs, "<Modifiers>")
                            For Each kvpK As DictionaryEntry In arrKeyboardData
                                Dim objKeyData As cKeyboardData
                                objKeyData = kvpK.Value
                                Dim lNo As Long = kvpK.Key
                                If objKeyData.m_arrLines.Count > 0 Then
                                    WriteLine(fs, "<Modifier ID=""" & lNo & """>")
                                    WriteLine(fs, "<Products>")
                                    For Each szLine As String In objKeyData.m_arrLines
                                        WriteLine(fs, szLine)
                                    Next
                                    WriteLine(fs, "</Products>")
                                    WriteLine(fs, "</Modifier>")
                                End If
                            Next
                            WriteLine(fs, "</Modifiers>")
                        End If

                        ' The Menus element is always written empty.
                        WriteLine(fs, "<Menus/>")
                        WriteLine(fs, "</Data>")

                    Else
                        m_objExportRet.m_bError = True
                        m_objExportRet.m_szError = "Failed To Open PLU File: " & objPLUTable.GetLastError.Description
                    End If

                    ' The stream is closed before the rename so the whole temporary file is on
                    ' disk when it becomes AcrelecData.xml.
                    objPLUTable.Close()
                    CloseStreamWriter(fs)
                    If m_objExportRet.m_bError Then
                        ' The menu file there stays: the new one is not whole.
                    ElseIf FileExists(szDataFile) Then
                        ' The old file is deleted before the move so the move is not blocked by an
                        ' existing target; a failed move is reported in the result.
                        DeleteFile(szRealFile)
                        If MoveFileEx(szDataFile, szRealFile) = False Then
                            m_objExportRet.m_bError = True
                            m_objExportRet.m_szError = "Failed To Move File: " & szDataFile & " To: " & szRealFile
                        End If
                    Else
                        m_objExportRet.m_bError = True
                        m_objExportRet.m_szError = "File: " & szDataFile & " Does Not Exist"
                    End If
                Else
                    m_objExportRet.m_bError = True
                    m_objExportRet.m_szError = "Failed To Open File: " & szDataFile
                End If

                ' Cleared on every path that reaches here, success or failure.
                m_bExportingMenu = False

                If m_objExportRet.m_bError Then
                    Log(m_szAppPath, cLog.eLogType.eException, "Out ExportMenuProc Error: " & m_objExportRet.m_szError)
                Else
                    Log(m_szAppPath, cLog.eLogType.eException, "Out ExportMenuProc OK")
                End If

            Catch ex As Exception
                Log(m_szAppPath, cLog.eLogType.eException, "In ExportMenuProc ex: " & ex.Message, cLog.SeverityLevel.eError)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Empty means the export goes to the application path.
    ''' </summary>
    Private m_szExportFolder As String = String.Empty

    ''' <summary>
    ''' Always returns a folder ending in a backslash, falling back to the application path when
    ''' none is set, so file names can be appended directly.
    ''' </summary>
    Public Property ExportFolder As String
        Get
            If m_szExportFolder Is Nothing Then m_szExportFolder = String.Empty
            Dim szFolder As String = m_szExportFolder
            If szFolder.Length = 0 Then szFolder = m_szAppPath
            If szFolder.EndsWith("\") = False Then szFolder &= "\"
            Return szFolder
        End Get
        Set(value As String)
            m_szExportFolder = value
        End Set
    End Property

    Public Property EatInPriceLevel As Integer
        Get
            Return m_iEatInPriceLevel
        End Get
        Set(value As Integer)
            m_iEatInPriceLevel = value
        End Set
    End Property

    Public Property TakeOutPriceLevel As Integer
        Get
            Return m_iTakeOutPriceLevel
        End Get
        Set(value As Integer)
            m_iTakeOutPriceLevel = value
        End Set
    End Property

    Public Property AppPath As String
        Get
            If m_szAppPath Is Nothing Then Return String.Empty
            Return m_szAppPath
        End Get
        Set(value As String)
            m_szAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' Set and cleared inside ExportMenuProc and read without the lock by WaitForExportMenu.
    ''' </summary>
    Private m_bExportingMenu As Boolean
    ''' <summary>
    ''' One shared instance for all exports; ExportMenu returns this same object each time, and each
    ''' run overwrites its fields.
    ''' </summary>
    Private m_objExportRet As New cExportMenuResult
    Public Class cExportMenuResult
        Public m_bError As Boolean
        Public m_szError As String
        Public Sub New()
            m_szError = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' When bOnThread is False the export has finished and the returned result is final. When it is
    ''' True, the returned object is the shared one that the background thread fills in later.
    ''' </summary>
    Public Function ExportMenu(bOnThread As Boolean, dtBusDate As DateTime) As cExportMenuResult

        If bOnThread Then
            Dim objThread As New System.Threading.Thread(AddressOf ExportMenuProc)
            objThread.Start()
        Else
            ExportMenuProc()
        End If

        Return m_objExportRet

    End Function

    ''' <summary>
    ''' Set by Init; OnData compares request credentials with these only when the SSL name is
    ''' non-empty.
    ''' </summary>
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_sslFriendlyname As String = String.Empty

    ''' <summary>
    ''' Runs an export for each stamp found in the watched .ACC file. If the stamp changed during
    ''' the export, another request arrived, so it exports again. For example, stamp A is read,
    ''' CreateFile writes B during the export, the re-read gives B, and a second export runs for B.
    ''' </summary>
    Private Sub m_objFileListener_GotFile(sender As Object, e As cTextFileListener.TextFileEventArgs) Handles m_objFileListener.GotFile

        ' The file may already be gone, for example removed by Close or by an earlier GotFile, in
        ' which case there is nothing to do.
        If FileExists(e.FileName) = False Then
            Exit Sub
        End If

        ' Each pass exports synchronously on the listener's thread, so no new export starts until
        ' the previous one has returned.
        Do
            Dim szFirstStamp As String
            szFirstStamp = ReadFile(e.FileName)
            If szFirstStamp.Length <= 0 Then
                Exit Sub
            End If

            ' Waits for the export here, so the stamp is re-read only after the new menu file has
            ' been written.
            ExportMenu(False, m_dtNewBusDate)
            Dim szExportStamp As String
            szExportStamp = cUtilities.ReadFile(e.FileName)
            If szExportStamp.Length <= 0 Then
                Exit Do
            End If

            ' An unchanged stamp means no request came in during the export, so the stamp is
            ' removed and the handler ends.
            If szExportStamp = szFirstStamp Then
                DeleteFile(e.FileName)
                Exit Sub
            End If

            ' Yields the thread briefly before the next export pass.
            System.Threading.Thread.Sleep(0)

        Loop

        ' Reached only when the stamp file went empty after an export; the file is removed so no
        ' further pass runs.
        DeleteFile(e.FileName)

    End Sub

End Class
