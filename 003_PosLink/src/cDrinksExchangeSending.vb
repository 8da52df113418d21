' Keeps a table of live drinks-exchange prices and posts sales to the drinks-exchange service from
' a background worker. StartThread launches the worker, which first loads all prices over REST,
' then keeps a websocket open, checks the socket's status with the server each minute, and polls
' prices over REST every five minutes while the socket is down. Price pushes arrive through the
' socket message handler and replace the whole table, which GetPrice reads; within this class
' every access to the table goes through one shared lock. SendDrinksExchangeItems queues sales as
' text files, and the worker posts them oldest first, deleting each one only after the service
' accepts it.
Imports EposDatabase
Imports System.Threading
Imports System.IO
Imports System.Text
Imports EposWebComms
Imports EposWebComms.cWebRequest

Public Class cDrinksExchangeSending
    Private m_objDrinksExchangeThread As Thread
    Private m_bRunning As Boolean
    Private m_szAppPath As String = ""
    Private m_szSendPath As String = ""
    Private m_rstInterfaces As New cInterfaces
    Private m_objInterface As cInterfaces.cDrinkExchangeInterface
    Private m_objWsConnResult As cWebSocket.cResult

    ''' <summary>
    ''' Declared WithEvents so onMsg stays bound, including after the worker replaces this object
    ''' following a failed connect.
    ''' </summary>
    Private WithEvents m_objWebSocket As New cWebSocket("DrinksExchange")
    Public Class Prices
        Public m_lPluNo As Long
        Public m_dPrice As Decimal
        Public m_dInitIalPrice As Decimal
        Public m_iPriceLevel As Integer
        ''' <summary>
        ''' The stamped price level and the update time are set by UpdatePrice.
        ''' </summary>
        Public m_dtLastUpdate As DateTime
    End Class

    ''' <summary>
    ''' Shared by every instance and keyed by PLU number; it holds only prices that differ from the
    ''' stored standard price at the configured level.
    ''' </summary>
    Public Shared m_arrPrices As New Dictionary(Of Long, Prices)
    ''' <summary>
    ''' SyncLock is re-entrant on the same thread, so UpdatePrice and ResetPrices can take this lock
    ''' again while a caller already holds it.
    ''' </summary>
    Private Shared _PriceLock As New Object
    ''' <summary>
    ''' Status text for display, refreshed on each worker pass and by StopThread.
    ''' </summary>
    Public Shared SocketError As String = ""

    Private Sub ResetPrices()
        SyncLock _PriceLock
            If m_arrPrices.Count > 0 Then
                cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "ResetPrices")
                m_arrPrices.Clear()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Time of the next REST price poll, which only happens while the socket is disconnected.
    ''' </summary>
    Private m_dtNextPoll As DateTime = Date.Now
    Private m_bGotPrices As Boolean = False

    Private m_iPriceLevel As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Check if this priceLevel is in the current configured price level
    ''' </summary>
    Public Function InPriceLevel(ByVal iPriceLevel As Integer) As Boolean
        ' Returns False only when both the requested and the configured level are positive and
        ' they differ. For example, configured 2 and asked 3 gives False, while asked 0 or
        ' configured 0 gives True.
        If iPriceLevel > 0 Then
            If m_iPriceLevel > 0 Then
                If m_iPriceLevel = iPriceLevel Then
                    Return True
                Else
                    Return False
                End If
            End If
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the PLU has no live price, including after a reset. Otherwise it
    ''' returns the stored Prices object itself, which later updates change in place.
    ''' </summary>
    Public Function GetPrice(ByVal lPLu As Long) As Prices
        Dim objReturn As Prices = Nothing

        SyncLock _PriceLock
            If m_arrPrices.ContainsKey(lPLu) Then
                objReturn = m_arrPrices.Item(lPLu)
            End If
        End SyncLock

        Return objReturn
    End Function

    Private Sub UpdatePrice(ByVal lPlu As Long, ByVal dPrice As Decimal)
        ' PLU numbers of zero or less are ignored.
        If lPlu > 0 Then
            SyncLock _PriceLock
                Dim objPrice As Prices
                If m_arrPrices.ContainsKey(lPlu) Then
                    objPrice = m_arrPrices.Item(lPlu)
                Else
                    objPrice = New Prices
                    objPrice.m_lPluNo = lPlu
                    ' A new entry is stamped with the price level in force when it is first
                    ' created.
                    objPrice.m_iPriceLevel = m_iPriceLevel
                    m_arrPrices.Add(lPlu, objPrice)
                End If
                objPrice.m_dPrice = dPrice
                objPrice.m_dtLastUpdate = Date.Now
                cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "UpdatePrice For PLU: " & lPlu & " Price: " & dPrice)

                ' An entry whose price equals the stored level-one price for that level is removed
                ' again. For example, if the stored price is 3.50, an update to 3.50 drops the
                ' PLU, while 3.20 keeps it, so GetPrice then returns Nothing for an unchanged
                ' price.
                If m_iPriceLevel > 0 Then
                    Dim objPluPrice As cPluPricesRec = (New cPluPrices()).FindCache(objPrice.m_lPluNo, m_iPriceLevel, False)
                    If objPluPrice IsNot Nothing AndAlso objPluPrice.Price(cPluPricesRec.ePriceNumbered.One) = objPrice.m_dPrice Then
                        cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "UpdatePrice For PLU: " & lPlu & " Removing as price is same: " & dPrice)
                        m_arrPrices.Remove(objPrice.m_lPluNo)
                    End If
                End If
            End SyncLock

        End If
    End Sub

    Private Function SocketURL(ByVal bWss As Boolean, ByVal sessiondId As String) As String
        Dim szReturn As String = String.Empty
        Dim szProt As String = ""

        ' The wss scheme opens the socket; https addresses the same endpoint for the status check.
        If bWss Then
            szProt = "wss"
        Else
            szProt = "https"
        End If
        Dim szToken As String = cUtilities.CreateSHA1Hash(cGlobalOptions.GetOption.WebServiceUserName & ":" & cGlobalOptions.GetOption.WebServicePassword, "<token-salt>")

        Dim objRestIntf As cInterfaces.cStockLinkInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.RestApi, gblOptions.szAppPath)
        ' The session id passed in ties the status check to the socket opened with that id.
        Return objRestIntf.MakeUrl(cInterfaces.cStockLinkInterface.UrlType.Service,
                                       szProt,
                                       "api/DrinksExchange/ws?" & cWebSocket.CreateTokenParams(szToken, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.EcrLocation, gblOptions.cThisECR.PosLinkVersion, gblOptions.cThisECR.Description, gblOptions.cThisECR.IsMaster, gblOptions.cThisECR.IPAddress, "", sessiondId),
                                       cGlobalOptions.GetOption.FileImportServiceURL
                                       )

    End Function

    Public ReadOnly Property Running As Boolean
        Get
            Return m_bRunning
        End Get
    End Property

    Public Sub StartThread(ByVal szAppPath As String)

        m_szAppPath = szAppPath
        m_szSendPath = m_szAppPath & "DrinksExchange\ToSend"
        m_bGotPrices = False

        m_objInterface = m_rstInterfaces.GetInterFace(cInterfaces.eInterfaceType.DrinksExchange)
        ' When no valid interface is configured, any running worker is stopped and the prices are
        ' cleared.
        If m_objInterface.InterfaceValid Then

            m_iPriceLevel = m_objInterface.DefaultPriceLevel

            If m_bRunning = False Then
                ' Wait for a previous worker to finish its pass before starting another.
                If m_objDrinksExchangeThread IsNot Nothing AndAlso m_objDrinksExchangeThread.IsAlive Then
                    ' The old worker leaves its loop only after finishing its current pass, so
                    ' this wait can last up to the one-second sleep plus any network calls it is
                    ' making.
                    m_objDrinksExchangeThread.Join()
                End If
                Try
                    m_objDrinksExchangeThread = New Thread(AddressOf SendDrinksExhangeData)
                    m_objDrinksExchangeThread.Priority = ThreadPriority.BelowNormal
                    m_objDrinksExchangeThread.Name = "DrinksExchange"
                    ' Set before Start so the worker's While condition is already true when it
                    ' begins.
                    m_bRunning = True
                    cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "Starting Thread")
                    m_objDrinksExchangeThread.Start()
                Catch ex As Exception
                    'Error starting thread, 
                    StopThread()
                End Try
            End If
        Else
            StopThread()
        End If

    End Sub

    Private Function GetInitialPrices() As Boolean
        Dim bReturn As Boolean = False

        If m_objInterface IsNot Nothing Then
            cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "In GetInitialPrices")

            Try
                Dim objDrinks As New cDrinksExchange(m_szAppPath, m_objInterface.URL, m_objInterface.TimeOut, m_objInterface.Token, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szVersionString)
                Dim objResult As cDrinksExchange.cGetPricesResult = objDrinks.GetPrices
                ' Success depends only on the service's error flag, so an empty price list still
                ' counts as loaded.
                If objResult.m_bError = False Then
                    SyncLock _PriceLock
                        ' Prices are applied if the worker is still running or if another thread
                        ' (such as EndOfDay) made the call. This stops a worker that is shutting
                        ' down from refilling a table that StopThread has just cleared.
                        If m_bRunning OrElse Thread.CurrentThread IsNot m_objDrinksExchangeThread Then
                            ' Applying prices is a full replacement, not a merge.
                            ResetPrices()
                            If objResult.m_arrPrices IsNot Nothing AndAlso objResult.m_arrPrices.Count > 0 Then

                                For Each objPrice As cDrinksExchange.PriceRec In objResult.m_arrPrices
                                    UpdatePrice(objPrice.m_ItemNr, objPrice.m_dItemPrice)
                                Next
                            End If
                        End If
                    End SyncLock

                    bReturn = True
                End If

            Catch ex As Exception
                cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "GetInitialPrices EX: " & ex.Message, cLog.SeverityLevel.Fatal)
            End Try
            cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "Out GetInitialPrices Got: " & bReturn)
        End If
        Return bReturn
    End Function

    Private Sub SendDrinksExhangeData()
        'First Get initial Prices
        m_bGotPrices = GetInitialPrices()
        ' After the first load, the REST poll waits five minutes.
        m_dtNextPoll = Date.Now.AddMinutes(5)
        Dim dtNextConn As DateTime = Date.Now
        Dim szSocketSessionId As String = ""
        ' Interval in minutes between socket status checks.
        Dim iPollMinutes As Integer = 1

        While m_bRunning
            If m_objWebSocket.Connected Then
                'Connected So need to make sure that all ok print every 1 minute
                If DateTime.Now > dtNextConn Then
                    'Make Sure That we send keep alive
                    Dim szSocketURL As String = SocketURL(False, szSocketSessionId)
                    Dim obj As New cWebRequest(m_szAppPath, "")
                    obj.TimeOutSeconds = 30
                    Dim objResult As cWebRequestResult = obj.DoGETRequest(szSocketURL, Nothing, "application/json", "application/json")
                    If objResult.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
                        Dim objSocketStatus As cWebSocket.SocketStatus = cSimpleJSONRead.DeserializeJsonObject(Of cWebSocket.SocketStatus)(objResult.m_szData)
                        ' The socket is closed only when the server answers and explicitly reports
                        ' it as not connected. A failed request or an empty reply leaves the
                        ' socket open until the next check.
                        If objSocketStatus IsNot Nothing AndAlso objSocketStatus.IsConnected = False Then
                            cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "Server Not Reporting as connected so closing socket")
                            m_objWebSocket.Close()
                            m_dtNextPoll = Date.Now.AddMinutes(5)
                        End If

                    End If
                    ' The next check is rescheduled whether or not this one succeeded.
                    dtNextConn = DateTime.Now.AddMinutes(iPollMinutes)
                End If
            Else
                'Let's try and re-open the socket   
                szSocketSessionId = Guid.NewGuid().ToString()
                Dim szSocketURL As String = SocketURL(True, szSocketSessionId)
                If szSocketURL.Length > 0 Then
                    m_objWebSocket.ConnectionString = szSocketURL
                    m_objWebSocket.TimeOut = 30
                    ' Only the part before "?" is logged, so the token parameters stay out of the
                    ' log.
                    cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "Connecting To Socket: " & szSocketURL.Split("?"c)(0))
                    m_objWsConnResult = m_objWebSocket.Connect(m_szAppPath, cLog.eLogType.DrinksExchangeSending)
                    ' After a failed connect, the socket object is discarded and a fresh one is
                    ' created; the next attempt comes on the following pass, about one second
                    ' later.
                    If m_objWsConnResult.m_bError Then
                        m_objWebSocket.Close()
                        m_objWebSocket = Nothing
                        m_objWebSocket = New cWebSocket("DrinksExchange")
                    End If
                    If m_objWebSocket.Connected Then
                        dtNextConn = DateTime.Now.AddMinutes(iPollMinutes)
                    End If
                End If
            End If
            ' SocketError shows the last connect error, "Not Yet Connected" before any attempt, or
            ' "Not Connected" when the last attempt reported no error but the socket is down.
            If m_objWsConnResult IsNot Nothing Then
                SocketError = m_objWsConnResult.m_szError
            Else
                SocketError = "Not Yet Connected"
            End If
            If SocketError.Length = 0 AndAlso m_objWebSocket.Connected = False Then
                SocketError = "Not Connected"
            End If
            ' Until one load succeeds, the REST call is retried on every pass. After that, the
            ' poll runs only while the socket is down and only when the five-minute time has
            ' passed.
            If Not m_bGotPrices Then
                'No Prices So Keep trying
                m_bGotPrices = GetInitialPrices()
            Else
                'Prices So check the mins
                If Not m_objWebSocket.Connected AndAlso DateTime.Now >= m_dtNextPoll Then
                    'Just Update
                    If GetInitialPrices() Then
                        m_dtNextPoll = Date.Now.AddMinutes(5)
                    End If
                End If
            End If

            'Periodically Send Stuff
            Dim arrFiles As ArrayList = cUtilities.GetFiles(m_szSendPath, "*.txt", clsCompareFileInfo.eSortOrder.AgeOldestToNewest)
            ' Files are taken oldest first, so sales reach the service in the order they were
            ' written.
            If arrFiles.Count > 0 Then
                For Each szFile As String In arrFiles
                    If m_bRunning Then

                        ' Stopping at the first failed file keeps the order; that file and all
                        ' newer ones are retried on the next pass.
                        If ProcessFile(szFile) = False Then
                            Exit For
                        End If
                        'Gor a file do it and then delete it
                        cUtilities.DeleteFile(szFile)
                    Else
                        'Closed Flush The files so just Quit
                        Exit While
                    End If
                Next
            End If
            ' One-second pause between passes, which also spaces out reconnect attempts.
            Thread.Sleep(1000)
        End While

    End Sub

    ''' <summary>
    ''' Deletes every queued sales file before it is sent, then reloads prices. Because EndOfDay
    ''' runs outside the worker thread, the reload is applied even when the worker is not running.
    ''' </summary>
    Public Sub EndOfDay(ByVal dtBusDate As Date)
        'DEl all files waiting to go

        cUtilities.DeleteFilesFromFolder(m_szSendPath, "*.*", 0)

        'Get New Prices
        GetInitialPrices()

    End Sub

    ''' <summary>
    ''' Writes List of Transitems into files to get posted to Sales
    ''' </summary>
    Public Sub SendDrinksExchangeItems(ByVal arrPlus As ArrayList)
        ' Nothing is queued while the worker is stopped or the list is empty.
        If m_bRunning AndAlso arrPlus.Count > 0 AndAlso m_objInterface.InterfaceValid Then
            'Write the files to a file
            Dim szPath As String = m_szSendPath
            Dim szfilename As String = Guid.NewGuid().ToString
            ' The file is written under a temporary extension and renamed to .txt only after it is
            ' closed, so the worker's "*.txt" scan never picks up a half-written file.
            Dim szTempFile As String = szPath & "\" & szfilename & ".{d}"

            Dim Str As StreamWriter = cUtilities.OpenStreamWriter(szTempFile, Encoding.UTF8)

            If Str IsNot Nothing Then
                Dim szLine As String
                For Each objPlu As cTransItem In arrPlus
                    ' Each line holds offset, quantity and error-corrected flag separated by "|",
                    ' in the order ProcessFile reads them.
                    szLine = objPlu.Offset & "|" & objPlu.Quantity & "|" & objPlu.ErrorCorrected
                    Str.WriteLine(szLine)
                Next

                cUtilities.CloseStreamWriter(Str)
                cUtilities.MoveFileEx(szPath & "\" & szfilename & ".{d}", szPath & "\" & szfilename & ".txt")

            End If
        End If
    End Sub

    Private Function ProcessFile(ByVal szFile As String) As Boolean
        'Flush Sales Items
        'first read the file and get the items and pre post them
        'If this is successfull then post it
        Dim objSales As New cDrinksExchange.Sales
        ' True tells the worker the file can be deleted.
        Dim bResult As Boolean = False
        Dim arrLines As ArrayList = cUtilities.ReadFileLines(szFile)
        If arrLines.Count > 0 Then

            For Each szLine As String In arrLines
                Dim szItems As String() = szLine.Split("|")
                Dim lPlu As Long
                Dim dAmnt As Double
                Dim bErrCorrect As Boolean
                For iItemPntr As Integer = 0 To szItems.Length - 1
                    ' Fields are read by position; any field after the third is ignored.
                    Select Case iItemPntr
                        Case 0
                            lPlu = cUtilities.StringToLong(szItems(iItemPntr))
                        Case 1
                            dAmnt = cUtilities.StringToDouble(szItems(iItemPntr))
                        Case 2
                            bErrCorrect = cUtilities.StringToBool(szItems(iItemPntr))
                    End Select
                Next
                ' Lines with a zero quantity are not sent.
                If dAmnt <> 0.0 Then
                    objSales.AddSales(lPlu, dAmnt, bErrCorrect)
                End If
            Next

            If objSales.m_arrSales.Count > 0 Then
                'Call the service
                Dim objDrinks As New cDrinksExchange(m_szAppPath, m_objInterface.URL, m_objInterface.TimeOut, m_objInterface.Token, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szVersionString)
                Dim objResult As cDrinksExchange.cResult = objDrinks.SendSales(objSales)
                If objResult.m_bError = False Then
                    bResult = True
                End If
            Else
                'No sales so just remove
                bResult = True
            End If
        Else
            'No Lines so assume dealt with so delete file ok
            bResult = True
        End If

        Return bResult
    End Function

    Public Sub StopThread()
        If m_bRunning Then
            cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "Stopping Thread")
            ' The worker notices this at its next loop check or file step; StopThread does not
            ' wait for it.
            m_bRunning = False
        End If
        If m_objWebSocket IsNot Nothing Then
            m_objWebSocket.Close()
            SocketError = "Not Yet Connected"
        End If
        m_bGotPrices = False
        ' Clearing the table makes GetPrice return Nothing for every PLU until prices are loaded
        ' again.
        ResetPrices()
    End Sub

    Public Delegate Sub onPricesChangesEventHandler(sender As Object, arrPrices As ArrayList)

    Public Event onPricesChanges As onPricesChangesEventHandler

    Public Class PricesRec
        Public PluNo As Long
        Public Price As Decimal
    End Class

    Private Sub m_objWebSocket_onMsg(sender As Object, e As cWebSocket.WebStocketEventArgs) Handles m_objWebSocket.onMsg
        Dim szTextString As String
        ' Messages raised from an error get no handling and no reply.
        If e.m_bFromError = False Then
            'No Error So OK
            szTextString = "OK"

            cLog.Log(m_szAppPath, cLog.eLogType.DrinksExchangeSending, "Got WebSocket Msg: " & e.m_szData)
            'Try and get the interesting infor from the jsno
            Dim objSimpleJson As cSimpleJSONRead = e.m_objReader
            If objSimpleJson IsNot Nothing Then
                ' The method name is lower-cased, so matching ignores case.
                Dim szMethod As String = objSimpleJson.GetString("method").ToLower()
                Select Case szMethod
                    Case "updateprices"
                        Dim arrPrices As New ArrayList
                        Dim objNode As cSimpleJSONRead.cFieldRec = objSimpleJson.GetValue("prices")
                        SyncLock _PriceLock
                        If objNode IsNot Nothing Then
                            ' A push replaces the whole table, and a message with no prices node
                            ' clears it. For example, two records reset the table and re-add both
                            ' (or fewer, if UpdatePrice drops one) and produce the reply "2 Prices
                            ' Updated".
                            ResetPrices()
                            If objNode.ArrayFields.Count > 0 Then

                                For Each szThisRec As String In objNode.ArrayFields
                                    Dim objPriceRec As New PricesRec
                                    objPriceRec.PluNo = objSimpleJson.GetLong(szThisRec & ".pluno")
                                    objPriceRec.Price = objSimpleJson.GetDecimal(szThisRec & ".price")
                                    UpdatePrice(objPriceRec.PluNo, objPriceRec.Price)
                                    arrPrices.Add(objPriceRec)
                                Next

                                szTextString = objNode.ArrayFields.Count & " Prices Updated"
                            Else
                                'Reset Prices
                                szTextString = "All Prices Reset"
                            End If

                        Else
                            ResetPrices()
                            'No prices So reset all 
                            szTextString = "All Prices Reset"
                        End If
                        End SyncLock
                        ' Raised after the lock is released. The list holds every received record,
                        ' including any that UpdatePrice dropped, and is empty on a reset.
                        RaiseEvent onPricesChanges(Me, arrPrices)

                    Case Else
                        szTextString = "Invalid Method"
                End Select

            End If
            ' The server gets a status reply for each message that did not come from an error.
            m_objWebSocket.SendMessage(szTextString)
        End If


    End Sub

End Class
