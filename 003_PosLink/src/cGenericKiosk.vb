' Hosts an HTTP listener for kiosk clients, sends each recognised path and method to one of this
' class's events, and copies the handler's status code and JSON back into the listener's request
' args. Init stores the settings, looks up the kiosk clerk, calls Close to reset any earlier
' listener, and then starts the listener on the given port. Close stops the listener. Shared
' helpers build the JSON bodies that handlers and the router send back. EndOfDay removes
' KioskOrders rows and their .Bin files dated before the new business date, except authorised
' ones. Each handler gets a KioskEventArgs with the posted body and the parsed query pairs, and
' must set StatusCode and ResponseJson on it.
Imports EposComms
Imports EposDatabase
Imports EposComms.cHTTPListener
Imports EposDatabase.cECRRec
Imports EposDatabase.cLog
Imports EposDatabase.cUtilities
Imports EposDatabase.cKioskOrders
Imports EposDatabase.cKioskOrders.cKioskOrdersRec

Public Class cGenericKiosk

    ''' <summary>
    ''' Declared WithEvents so that m_objHTTPServer_OnData is wired to this listener. The object is
    ''' kept across Close and Init calls and created only once.
    ''' </summary>
    Private WithEvents m_objHTTPServer As cHTTPListener
    Private m_szAppPath As String = String.Empty                            ' Storage for Application Path
    Private m_objEposEngine As cEposEngine
    Private m_szCurrSymbol As String = String.Empty
    Private m_szBaseCurrency As String = String.Empty
    Private m_objThisEcr As cECRRec                                         ' Master EcrRec record
    Private m_objKioskClerk As cClerkRec                                    ' Clerk object for the Kiosk User
    ''' <summary>
    ''' Set True only when StartServer reports no error, and cleared by every Close.
    ''' </summary>
    Private m_bOpen As Boolean = False
    ''' <summary>
    ''' Starts as the terminal's business date in Init and is replaced by the date passed to each
    ''' EndOfDay.
    ''' </summary>
    Private m_dtNewBusDate As Date
    ''' <summary>
    ''' Log type used for every Log call made by this class.
    ''' </summary>
    Private m_eLogID As eLogType = eLogType.CustomerKiosk
    ''' <summary>
    ''' The user name and password are checked against the request only when an SSL friendly name is
    ''' set and this user name is non-empty.
    ''' </summary>
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_sslFriendlyname As String = String.Empty

    Public Event OnAddVouchers(ByVal sender As Object, ByRef e As KioskEventArgs)
    Public Event OnGetVouchers(ByVal sender As Object, ByRef e As KioskEventArgs)
    Public Event OnOrderSend(ByVal sender As Object, ByRef e As KioskEventArgs)
    Public Event OnOrderGet(ByVal sender As Object, ByRef e As KioskEventArgs)
    Public Event OnOrderCancel(ByVal sender As Object, ByRef e As KioskEventArgs)
    Public Event OnValidateClerk(ByVal sender As Object, ByRef e As KioskEventArgs)
    Public Event OnStatus(ByVal sender As Object, ByRef e As KioskEventArgs)
    Public Event OnOrderCalc(ByVal sender As Object, ByRef e As KioskEventArgs)

    ''' <summary>
    ''' Reads every old order first and deletes only after the read recordset is closed, so the
    ''' deletes never run while the rows are still being read. With new business date D, an
    ''' unauthorised order from D-1 is deleted and so is its file. An authorised order from D-1 is
    ''' kept, and an order dated D is kept whatever its status.
    ''' </summary>
    Public Sub EndOfDay(ByVal szAppPath As String, ByVal dtNewBusDate As Date)

        m_dtNewBusDate = dtNewBusDate

        Dim objKioskRS As New cKioskOrders
        Dim objRemove As New ArrayList
        Dim rec As cKioskOrdersRec
        Dim iter As System.Collections.IEnumerator

        ' remove any records before current business date...
        If (objKioskRS.Open("Select * From KioskOrders Where BusinessDate < " & cRecordset.MakeSqlDate(dtNewBusDate, True), False)) Then
            While (Not objKioskRS.EOF)
                rec = New cKioskOrders.cKioskOrdersRec
                rec.InitFromDataBase(objKioskRS)
                ' Authorised orders survive end of day however old they are; every other status is
                ' queued for removal.
                If (rec.m_eKPStatus <> cKioskOrdersRec.eKPSendStatus.eAuthorised) Then
                    objRemove.Add(rec)
                End If
                objKioskRS.MoveNext()
            End While
        End If
        objKioskRS.Close()

        If (objRemove.Count > 0) Then
            iter = objRemove.GetEnumerator
            While iter.MoveNext
                rec = CType(iter.Current, cKioskOrdersRec)
                ' Each row is deleted by its ID and then its tracking file is deleted by GUID.
                ' szAppPath is joined directly to "KioskOrders\", so it must already end with a
                ' path separator.
                objKioskRS.Execute("Delete From KioskOrders WHERE ID = " & rec.m_lID, True)
                DeleteFile(szAppPath & "KioskOrders\" & rec.m_szTrackGUID & ".Bin")
            End While
        End If

    End Sub

    ''' <summary>
    ''' Builds {"Order":...,"Result":{...},"Totals":{...}} by string concatenation. In each object,
    ''' the last field is the only call passed False as the fourth argument to AddJSONField.
    ''' szOrderJSON and szError are read with .Length, so callers must pass strings that are not
    ''' Nothing.
    ''' </summary>
    Public Shared Function CreateResponseJSON(ByVal szOrderJSON As String, ByVal szError As String, ByVal bOrderComplete As Boolean, ByVal szBillText As String, ByVal dAmountPaid As Double, ByVal dAmountDue As Double, ByVal iStatus As cKioskOrdersRec.eStatusCode) As String

        CreateResponseJSON = String.Empty
        CreateResponseJSON &= "{"
        CreateResponseJSON &= AddJSONField("Order", "", False, False)
        ' The order text is inserted raw, so it must already be valid JSON. An empty string
        ' becomes {}, so "Order" is always present.
        If (szOrderJSON.Length > 0) Then
            CreateResponseJSON &= szOrderJSON
        Else
            CreateResponseJSON &= "{}"
        End If
        CreateResponseJSON &= ","

        ' Result...
        CreateResponseJSON &= AddJSONField("Result", "", False, False)
        ' Both branches pass the same message and differ only in the error flag. An empty szError
        ' therefore yields error false with an empty message.
        If (szError.Length > 0) Then
            CreateResponseJSON &= FormatErrorResponse(True, szError)          ' bError...
        Else
            CreateResponseJSON &= FormatErrorResponse(False, szError)
        End If
        CreateResponseJSON &= ","

        ' TOTALS...
        CreateResponseJSON &= AddJSONField("Totals", "{", False, False)
        CreateResponseJSON &= AddJSONField("complete", bOrderComplete, False, True)
        CreateResponseJSON &= AddJSONField("receipttext", szBillText, True, True)
        CreateResponseJSON &= AddJSONField("status", iStatus, False, True)                 ' Payment Status ("1" = Paid , "0" = Unpaid, "2" = Part Paid)...
        CreateResponseJSON &= AddJSONField("amountpaid", dAmountPaid, False, True)         ' Amount Paid So Far...
        ' A negative amount due, as when a payment exceeds the total, is reported as 0. For
        ' example, a due of -2.50 is sent as 0.
        If (dAmountDue < 0.0#) Then
            CreateResponseJSON &= AddJSONField("amountdue", 0, False, False)                   ' Amount Still To Pay...
        Else
            CreateResponseJSON &= AddJSONField("amountdue", dAmountDue, False, False)          ' Amount Still To Pay...
        End If

        ' The first brace closes Totals and the second closes the outer object, so Totals must
        ' stay the last section.
        CreateResponseJSON &= "}"
        ' END FO TOTALS
        CreateResponseJSON &= "}"

    End Function

    ''' <summary>
    ''' Same layout as CreateResponseJSON but with only a "Vouchers" section and a "Result" section,
    ''' and no totals. An empty voucher string becomes {}.
    ''' </summary>
    Public Shared Function CreateVoucherResponseJSON(ByVal szOrderJSON As String, ByVal szError As String) As String

        CreateVoucherResponseJSON = String.Empty
        CreateVoucherResponseJSON &= "{"
        CreateVoucherResponseJSON &= AddJSONField("Vouchers", "", False, False)
        If (szOrderJSON.Length > 0) Then
            CreateVoucherResponseJSON &= szOrderJSON
        Else
            CreateVoucherResponseJSON &= "{}"
        End If
        CreateVoucherResponseJSON &= ","

        ' Result...
        CreateVoucherResponseJSON &= AddJSONField("Result", "", False, False)
        ' The error flag is true only when a message is supplied.
        If (szError.Length > 0) Then
            CreateVoucherResponseJSON &= FormatErrorResponse(True, szError)          ' bError...
        Else
            CreateVoucherResponseJSON &= FormatErrorResponse(False, szError)
        End If

        CreateVoucherResponseJSON &= "}"

    End Function

    ''' <summary>
    ''' Stores every setting before any check, so the fields are filled even when Init then fails.
    ''' The result reports "No Kiosk Clerk", "No Port", or whatever StartServer returned. The base
    ''' state is reached through Close, so re-calling Init stops any running listener first.
    ''' </summary>
    Public Function Init(ByVal iPort As Integer, ByVal szAppPath As String, ByVal szCurrSymbol As String, ByVal objThisEcr As cECRRec, ByVal szBaseCurrency As String, _
                         ByVal szUserName As String, ByVal szPassWord As String, sslFriendlyname As String, ByVal objEposEngine As cEposEngine) As cResult
        Dim objResult As New cResult

        m_szAppPath = szAppPath
        m_objEposEngine = objEposEngine
        m_szCurrSymbol = szCurrSymbol
        m_szBaseCurrency = szBaseCurrency
        m_objThisEcr = objThisEcr
        m_szUserName = szUserName
        m_szPassword = szPassWord
        m_sslFriendlyname = sslFriendlyname
        m_dtNewBusDate = objThisEcr.BusinessDate

        Dim objClerk As New cClerk
        ' The clerk comes from the clerk cache by a fixed id. A Nothing result makes Init fail
        ' after Close has already run, which leaves the listener stopped.
        m_objKioskClerk = objClerk.FindCache(999999998)

        ' get us to a base state...
        Close()

        If (m_objKioskClerk Is Nothing) Then
            objResult.m_bError = True
            objResult.m_szError = "No Kiosk Clerk"
            Init = objResult
            Exit Function
        End If

        ' A port of zero or less is rejected with "No Port" and no listener is started.
        If (iPort > 0) Then
            ' Create New Server Object
            If (m_objHTTPServer Is Nothing) Then
                m_objHTTPServer = New cHTTPListener
            End If

            ' Start server...
            Dim objStart As cStartResult
            objStart = m_objHTTPServer.StartServer(iPort, sslFriendlyname)

            ' m_bOpen is raised only on a clean start, while the start error and message are
            ' passed back unchanged through cResult.
            If (Not objStart.m_bError) Then
                m_bOpen = True
            End If

            objResult.m_bError = objStart.m_bError
            objResult.m_szError = objStart.m_szError

        Else
            objResult.m_bError = True
            objResult.m_szError = "No Port"
            Init = objResult
            Exit Function
        End If

        Init = objResult

    End Function

    ''' <summary>
    ''' Safe to call before any listener exists. It stops the listener but keeps the object so Init
    ''' can restart it.
    ''' </summary>
    Public Sub Close()

        m_bOpen = False

        ' Stop server...
        If (m_objHTTPServer IsNot Nothing) Then
            m_objHTTPServer.StopServer()
        End If

    End Sub

    ''' <summary>
    ''' Message-only form {"message":...}, which the router uses for unsupported calls, bad URLs and
    ''' failed authorisation.
    ''' </summary>
    Public Shared Function FormatErrorResponse(ByVal szError As String) As String
        FormatErrorResponse = String.Empty
        FormatErrorResponse &= "{"
        FormatErrorResponse &= AddJSONField("message", szError, True, False)
        FormatErrorResponse &= "}"
    End Function
    ''' <summary>
    ''' Form {"error":true/false,"message":...}, which is the "Result" section of both response
    ''' builders.
    ''' </summary>
    Public Shared Function FormatErrorResponse(ByVal bError As Boolean, ByVal szError As String) As String
        FormatErrorResponse = String.Empty
        FormatErrorResponse &= "{"
        FormatErrorResponse &= AddJSONField("error", bError, False, True)
        FormatErrorResponse &= AddJSONField("message", szError, True, False)
        FormatErrorResponse &= "}"
    End Function


    ''' <summary>
    ''' HTTP data received...
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_objHTTPServer_OnData(ByVal sender As Object, ByRef e As EposComms.cHTTPListener.HttpListenerEventArgs) Handles m_objHTTPServer.OnData
        ' Runs for every request the listener raises. It parses the URL, checks credentials, picks
        ' an event by upper-cased path and HTTP method, and copies the handler's StatusCode and
        ' ResponseJson into e. Every branch sets e.DataBits, except a /VOUCHERS request with a
        ' method other than GET or POST, and the final line logs whatever body is being sent.
        Dim url As Uri = Nothing
        ' e.URL is joined to a dummy host so that Uri can split the path from the query. For
        ' example, "/order?id=5" gives AbsolutePath "/order" and Query "?id=5".
        Dim s As String = "http://localhost" & e.URL
        Dim bAuthorised As Boolean
        Dim args As KioskEventArgs
        Dim arrQueryData() As cQueryData = Nothing

        Log(m_szAppPath, m_eLogID, "In HTTPServer_OnData")

        ' A URL that cannot be parsed leaves url as Nothing, and the request is then answered with
        ' "Cannot Construct URL" instead of an exception.
        Try
            url = New Uri(s)
        Catch ex As Exception
        End Try

        ' Credentials are enforced only in SSL mode with a configured user name; in every other
        ' case the request is authorised. Both user name and password must match exactly, and
        ' either mismatch denies the request.
        If (m_sslFriendlyname.Length > 0) Then
            ' SSL Mode
            If (m_szUserName.Length > 0) Then
                bAuthorised = True
                If e.UserName <> m_szUserName Then
                    bAuthorised = False
                End If
                If e.Password <> m_szPassword Then
                    bAuthorised = False
                End If
            Else
                bAuthorised = True
            End If
        Else
            bAuthorised = True
        End If

        If (bAuthorised) Then

            If Not (url Is Nothing) Then
                arrQueryData = cQueryData.GetQueryData(url.Query)
                ' The path is upper-cased, so "/order" and "/ORDER" route the same way. The match
                ' is on the whole path, so "/ORDER/CALC" never reaches the "/ORDER" case.
                Select Case url.AbsolutePath.ToUpper
                    Case Is = "/CLERK"

                        Select Case e.Method
                            Case Is = "GET"
                                ' Handlers receive the raw request body and the parsed query
                                ' pairs.
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                ' This 200 is always overwritten by args.StatusCode after the
                                ' event. That value starts at 0, so a handler must set it, and
                                ' with no subscriber ResponseJson stays empty.
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnValidateClerk(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                            ' A wrong HTTP method still gets status 200; the problem is reported
                            ' only in the JSON message, which echoes the URL and caller IP.
                            Case Else
                                ' invalid call...
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = FormatErrorResponse("Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP)
                        End Select

                    Case Is = "/CANCELORDER"

                        Select Case e.Method
                            Case Is = "GET"
                                ' A cancel request arrives as a GET, with the order identified
                                ' through the query or body the handler reads.
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnOrderCancel(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                            Case Else
                                ' invalid call...
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = FormatErrorResponse("Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP)
                        End Select

                    Case Is = "/STATUS"

                        Select Case e.Method
                            Case Is = "GET"
                                ' Status requests follow the same GET-only pattern as /CLERK.
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnStatus(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                            Case Else
                                ' invalid call...
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = FormatErrorResponse("Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP)
                        End Select

                    Case Is = "/VOUCHERS"

                        ' GET raises OnGetVouchers and POST raises OnAddVouchers. There is no Case
                        ' Else here, so any other method sets nothing on e.
                        Select Case e.Method
                            Case Is = "GET"
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnGetVouchers(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                            Case Is = "POST"
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnAddVouchers(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                        End Select

                    Case Is = "/ORDER/CALC"

                        Select Case e.Method
                            ' Order calculation accepts only POST, so the order body is in
                            ' e.DataString.
                            Case Is = "POST"
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnOrderCalc(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                            Case Else
                                ' invalid call...
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = FormatErrorResponse("Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP)
                        End Select

                    Case Is = "/ORDER"

                        Select Case e.Method
                            ' On the same path, GET raises OnOrderGet and POST raises OnOrderSend.
                            Case Is = "GET"
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnOrderGet(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                            Case Is = "POST"
                                args = New KioskEventArgs(e.DataString, arrQueryData)
                                e.StatusCode = 200
                                ' Note: Events, automatically invoke the handler for each subscriber
                                '       You can also check how many subscribers there are before calling this Event
                                RaiseEvent OnOrderSend(Me, args)
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = args.StatusCode
                                e.DataBits = args.ResponseJson
                            Case Else
                                ' invalid call...
                                e.ContentType = "application/json;charset=UTF-8"
                                e.StatusCode = 200
                                e.DataBits = FormatErrorResponse("Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP)
                        End Select

                    ' Unknown paths are answered with status 200 and an error message naming the
                    ' URL and IP.
                    Case Else

                        ' invalid call...
                        e.ContentType = "application/json;charset=UTF-8"
                        e.StatusCode = 200
                        e.DataBits = FormatErrorResponse("Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP)
                End Select

            Else

                e.ContentType = "application/json;charset=UTF-8"
                e.StatusCode = 200
                e.DataBits = FormatErrorResponse("Cannot Construct URL (" & e.URL & ") IP = " & e.IP)

            End If

        Else

            ' A failed credential check is also answered with status 200, with the message
            ' "unauthorized" in the body.
            e.ContentType = "application/json;charset=UTF-8"
            e.StatusCode = 200
            e.DataBits = FormatErrorResponse("unauthorized")

        End If

        ' Logs the body being returned for every request, including error replies.
        Log(m_szAppPath, m_eLogID, "SENT: " & e.DataBits)

    End Sub

    ''' <summary>
    ''' Carries one request to the event handlers and their answer back. It is passed ByRef, and
    ''' OnData reads StatusCode and ResponseJson from it once the event returns.
    ''' </summary>
    Public Class KioskEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Looks up a query parameter by name, ignoring case, and returns the first match. For
        ''' example, "?ID=5" is found by GetQueryData("id"). It returns Nothing when no array was
        ''' given or no name matches.
        ''' </summary>
        Public Function GetQueryData(ByVal szParam As String) As cQueryData
            If Not (m_arrQueryData Is Nothing) Then
                For Each q As cQueryData In m_arrQueryData
                    If q.Param.ToLower = szParam.ToLower Then
                        GetQueryData = q
                        Exit Function
                    End If
                Next
            End If
            GetQueryData = Nothing
        End Function
        Private m_arrQueryData() As cQueryData = Nothing

        Private m_szPostJson As String
        Public ReadOnly Property PostJson() As String
            Get
                Return m_szPostJson
            End Get
        End Property

        Private m_szResponseJson As String
        ''' <summary>
        ''' Starts at 0 until a handler sets it, and OnData sends this value as the HTTP status.
        ''' </summary>
        Private m_iStatusCode As Integer
        Public Property StatusCode() As Integer
            Get
                Return m_iStatusCode
            End Get
            Set(ByVal value As Integer)
                m_iStatusCode = value
            End Set
        End Property
        Public Property ResponseJson() As String
            Get
                ' Never returns Nothing, so an unset response becomes an empty body.
                If (m_szResponseJson Is Nothing) Then Return String.Empty
                Return m_szResponseJson
            End Get
            Set(ByVal value As String)
                m_szResponseJson = value
            End Set
        End Property

        ''' <summary>
        ''' The query array may be Nothing, which GetQueryData handles by returning Nothing.
        ''' </summary>
        Public Sub New(ByVal szPostJson As String, ByVal arrQueryData() As cQueryData)
            m_szPostJson = szPostJson
            m_arrQueryData = arrQueryData
        End Sub


    End Class

    ''' <summary>
    ''' Outcome of Init, where m_bError is False and m_szError is empty unless a step fails.
    ''' </summary>
    Public Class cResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

End Class
