' Runs an HTTP listener that accepts orders and status queries, and answers every request with a
' JSON body written back into the event arguments. Init stores the settings, stops any running
' listener and starts it on the given port. The OnData handler then checks credentials, routes on
' the path and HTTP method, and fills in the content type, status code and body. A posted order is
' decoded, stored through AddOrder, and announced with OnOrderSend before its reply is built.
' EndOfDay clears the stored order head and detail tables.
Imports EposDatabase

Public Class cSteltronicInterface

    ''' <summary>
    ''' WithEvents lets m_objHTTPServer_OnData handle the listener's OnData. The instance is created
    ''' on the first Init and reused by later Init calls.
    ''' </summary>
    WithEvents m_objHTTPServer As EposComms.cHTTPListener = Nothing

    Private m_szAppPath As String = String.Empty
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szUserName As String = String.Empty
    Private m_szPassword As String = String.Empty
    Private m_szSSLFriendlyName As String = String.Empty

    ''' <summary>
    ''' Set only when StartServer reports no error, and cleared by Close. IsOpen reports it.
    ''' </summary>
    Private m_bOpen As Boolean = False

    Public Class cResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' The settings are stored before the port is checked, so they are replaced even when this call
    ''' fails. A port of zero or less returns "No Port" without starting a listener, but any
    ''' listener that was running has already been stopped by Close.
    ''' </summary>
    Public Function Init(ByVal iPort As Integer, ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, szUserName As String, szPassWord As String, sslFriendlyname As String) As cResult
        Dim objResult As New cResult
        m_szAppPath = szAppPath

        m_objThisEcr = objThisEcr
        m_szUserName = szUserName
        m_szPassword = szPassWord
        m_szSSLFriendlyName = sslFriendlyname


        ' Stopping first means calling Init again on a running interface restarts the listener
        ' with the new port and certificate, rather than starting a second one.
        Close()

        If iPort > 0 Then

            If m_objHTTPServer Is Nothing Then
                m_objHTTPServer = New EposComms.cHTTPListener
            End If

            Dim objStartResult As EposComms.cHTTPListener.cStartResult = m_objHTTPServer.StartServer(iPort, sslFriendlyname)
            If objStartResult.m_bError = False Then
                m_bOpen = True
            End If
            objResult.m_bError = objStartResult.m_bError
            objResult.m_szError = objStartResult.m_szError

        Else
            objResult.m_bError = True
            objResult.m_szError = "No Port"
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' When Init has never created a listener, this only clears the open flag. The listener object
    ''' is kept for reuse by the next Init.
    ''' </summary>
    Public Sub Close()
        m_bOpen = False

        If m_objHTTPServer IsNot Nothing Then
            m_objHTTPServer.StopServer()
        End If

    End Sub


    ''' <summary>
    ''' The reply goes back to the caller only through the ContentType, StatusCode and DataBits set
    ''' on e. Every branch below sets all three.
    ''' </summary>
    Private Sub m_objHTTPServer_OnData(sender As Object, ByRef e As EposComms.cHTTPListener.HttpListenerEventArgs) Handles m_objHTTPServer.OnData
        Dim objURI As Uri = Nothing
        Dim szURI As String

        ' e.URL holds the path and query only, so a placeholder host is added to let Uri parse it.
        ' A parse failure leaves objURI as Nothing, and the request falls into the "Cannot
        ' Construct URL" reply.
        szURI = "http://localhost" & e.URL
        Try
            objURI = New Uri(szURI)
        Catch ex As Exception
        End Try
        Dim bValid As Boolean
        ' Credentials are compared only when both an SSL friendly name and a user name were given
        ' to Init. Otherwise every request is accepted.
        If m_szSSLFriendlyName.Length > 0 Then
            If m_szUserName.Length > 0 Then
                bValid = True
                If e.UserName <> m_szUserName Then bValid = False
                If e.Password <> m_szPassword Then bValid = False
            Else
                bValid = True
            End If
        Else
            bValid = True
        End If

        If bValid Then

            If objURI IsNot Nothing Then
                cQueryData.GetQueryData(objURI.Query)

                cLog.Log(m_szAppPath, cLog.eLogType.eMisc_General2, "Msg: " & objURI.AbsolutePath.ToUpper & " Method: " & e.Method)
                cLog.Log(m_szAppPath, cLog.eLogType.eMisc_General2, "Data: " & e.DataString)

                ' The path is upper-cased before matching, so "/order" and "/ORDER" take the same
                ' branch. The method is matched as received.
                Select Case objURI.AbsolutePath.ToUpper
                    Case "/ORDER"
                        Select Case e.Method
                            Case "POST"
                                Dim szData As String = e.DataString
                                Dim objSteltronicOrder As New EposDatabase.cSteltronicOrdersHead.cSteltronicOrdersHeadRec
                                objSteltronicOrder.DecodeJson(szData)

                                Dim objResult As EposDatabase.cSteltronicOrdersHead.cAddOrderResult

                                ' The decoded record is passed to AddOrder, which returns the
                                ' error flag and reason that are echoed in the reply.
                                objResult = New EposDatabase.cSteltronicOrdersHead().AddOrder(m_szAppPath, objSteltronicOrder)

                                Dim szJson As String = String.Empty

                                Dim objOrderEvent As New OrderEventArgs(objSteltronicOrder, objResult)

                                ' Handlers receive the same order instance that is used to build
                                ' the reply. Because senderRef is read after the event returns,
                                ' any change a handler makes to OrderRef shows up in the response.
                                RaiseEvent OnOrderSend(Me, objOrderEvent)

                                szJson &= "{"
                                szJson &= EposDatabase.cUtilities.AddJSONField("senderRef", objSteltronicOrder.OrderRef, True, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("error", CStr(objResult.m_bError), False, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("reason", objResult.m_szError, True, False)
                                szJson &= "}"

                                e.ContentType = "application/json;charset=UTF-8"

                                ' The status is 201 whether or not AddOrder reported an error, so
                                ' clients must read the "error" field to learn the outcome.
                                e.StatusCode = 201
                                e.DataBits = szJson


                            ' Any method other than POST on /ORDER gets status 200 with an error
                            ' body naming the method.
                            Case Else
                                Dim szJson As String = String.Empty
                                szJson &= "{"
                                szJson &= EposDatabase.cUtilities.AddJSONField("error", CStr(True), False, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("reason", e.Method & " Not Supported", True, False)
                                szJson &= "}"

                                e.ContentType = "application/json;charset=UTF-8"

                                e.StatusCode = 200
                                e.DataBits = szJson
                        End Select
                    ' A GET here returns a fixed set of literal field values; nothing in the reply
                    ' is read from application state.
                    Case "/POS/STATUS"

                        Select Case e.Method
                            Case "GET"
                                Dim szJson As String = String.Empty
                                szJson &= "{"
                                szJson &= EposDatabase.cUtilities.AddJSONField("Status", "OK", True, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("BusinessDay", "20170522", True, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("CustomerReason", "", True, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("TechnicalReason", "", True, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("DataVersion", "2017-05-22 10:15:44", True, False)
                                szJson &= "}"

                                e.ContentType = "application/json;charset=UTF-8"

                                e.StatusCode = 200
                                e.DataBits = szJson


                            Case Else
                                Dim szJson As String = String.Empty
                                szJson &= "{"
                                szJson &= EposDatabase.cUtilities.AddJSONField("error", CStr(True), False, True)
                                szJson &= EposDatabase.cUtilities.AddJSONField("reason", e.Method & " Not Supported", True, False)
                                szJson &= "}"

                                e.ContentType = "application/json;charset=UTF-8"

                                e.StatusCode = 200
                                e.DataBits = szJson
                        End Select
                    ' An unknown path gets status 200 with an error that echoes the requested URL
                    ' and the caller's IP.
                    Case Else
                        Dim szJson As String = String.Empty
                        szJson &= "{"
                        szJson &= EposDatabase.cUtilities.AddJSONField("error", CStr(True), False, True)
                        szJson &= EposDatabase.cUtilities.AddJSONField("reason", "Server Does Not Support This Call (" & e.URL & ") IP = " & e.IP, True, False)
                        szJson &= "}"

                        e.ContentType = "application/json;charset=UTF-8"

                        e.StatusCode = 200
                        e.DataBits = szJson
                End Select
            Else
                Dim szJson As String = String.Empty
                szJson &= "{"
                szJson &= EposDatabase.cUtilities.AddJSONField("error", CStr(True), False, True)
                szJson &= EposDatabase.cUtilities.AddJSONField("reason", "Cannot Construct URL (" & e.URL & ") IP = " & e.IP, True, False)
                szJson &= "}"

                e.ContentType = "application/json;charset=UTF-8"

                e.StatusCode = 200
                e.DataBits = szJson
            End If
        Else
            ' Failed credentials get status 200 with the reason "unauthorized", and no route is
            ' processed.
            Dim szJson As String = String.Empty
            szJson &= "{"
            szJson &= EposDatabase.cUtilities.AddJSONField("error", CStr(True), False, True)
            szJson &= EposDatabase.cUtilities.AddJSONField("reason", "unauthorized", True, False)
            szJson &= "}"

            e.ContentType = "application/json;charset=UTF-8"

            e.StatusCode = 200
            e.DataBits = szJson
        End If

    End Sub

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return m_bOpen
        End Get
    End Property

    ''' <summary>
    ''' Builds year, month, day, hour and minute with no separators, each part after the year
    ''' zero-padded to two digits. With bShortYear set, 2000 is subtracted from the year, which is
    ''' not padded.
    ''' </summary>
    Private Function CreateDateTimeString(ByVal dtDate As Date, ByVal bShortYear As Boolean) As String
        Dim iYear As Integer = dtDate.Year

        If bShortYear Then iYear -= 2000

        Return CStr(iYear) & _
                                 dtDate.Month.ToString.PadLeft(2, "0"c) & _
                                 dtDate.Day.ToString.PadLeft(2, "0"c) & _
                                 dtDate.Hour.ToString.PadLeft(2, "0"c) & _
                                 dtDate.Minute.ToString.PadLeft(2, "0"c)
    End Function

    ''' <summary>
    ''' The module number is left-padded to two digits and placed between a leading "1" and the PLU
    ''' number. For example, module 5 and PLU 123 give "105123". PadLeft never truncates, so a
    ''' module number of 100 or more makes the result longer.
    ''' </summary>
    Private Function MakePLUNO(ByVal iModNo As Integer, ByVal lPLUNO As Long) As String
        Dim szModNo As String = CStr(iModNo)
        szModNo = szModNo.PadLeft(2, "0"c)
        Return "1" & szModNo & lPLUNO.ToString
    End Function

    ''' <summary>
    ''' Init also overwrites this path, so a value set here lasts only until the next Init.
    ''' </summary>
    Public Property AppPath() As String
        Get
            If m_szAppPath Is Nothing Then
                Return String.Empty
            Else
                Return m_szAppPath
            End If
        End Get
        Set(ByVal Value As String)
            m_szAppPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Heads are cleared before details, in separate calls, so a failure in the second call leaves
    ''' the detail rows in place.
    ''' </summary>
    Public Sub EndOfDay(dtBusDate As Date)
        Dim objTable As New EposDatabase.cSteltronicOrdersHead
        objTable.DeleteALL("")

        Dim objTables As New EposDatabase.cSteltronicOrdersDet
        objTables.DeleteALL("")
    End Sub


    ''' <summary>
    ''' Raised once for each POST to /ORDER, after AddOrder has returned and before the reply is
    ''' written.
    ''' </summary>
    Public Event OnOrderSend(sender As Object, ByRef e As OrderEventArgs)

    Public Class OrderEventArgs : Inherits EventArgs
        Public m_objOrder As EposDatabase.cSteltronicOrdersHead.cSteltronicOrdersHeadRec
        Public m_bError As Boolean
        Public m_szError As String

        Public m_objOrderResult As EposDatabase.cSteltronicOrdersHead.cAddOrderResult

        Private m_szBillText As String
        Private m_lBillNo As Long

        ''' <summary>
        ''' The constructor sets only the order and its AddOrder result, so m_bError starts as False
        ''' and m_szError as Nothing.
        ''' </summary>
        Public Sub New(ByVal objOrder As EposDatabase.cSteltronicOrdersHead.cSteltronicOrdersHeadRec, ByVal objOrderResult As EposDatabase.cSteltronicOrdersHead.cAddOrderResult)
            m_objOrder = objOrder
            m_objOrderResult = objOrderResult
        End Sub

    End Class

End Class
