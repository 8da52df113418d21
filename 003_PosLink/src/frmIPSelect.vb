' A dialog that searches the local IPv4 subnets for hosts that accept a socket connection on a
' given port, lists each host that answers, and lets the user pick one or send it a test print. On
' load, a background thread runs StartScan. StartScan takes the first three octets of each local
' IPv4 address and builds 255 cScanIP workers, one per last octet; each worker runs on its own
' thread and tests that octet under every prefix. Workers add hits to the list through Invoke and
' raise ScanComplete, which counts down m_lPending under a lock and updates the title. OK or
' Cancel goes through EndScanThread, which clears the run flags and stops every worker before the
' dialog closes. A double-click either test prints to the address, as raw text over a socket or as
' a cKVDocument, or copies the address into the caller's control, depending on the print type.
Imports System.Net
Imports EposDatabase
Imports EposComms
Imports System.Net.Sockets

Public Class frmIPSelect
    Private m_SelectedOffset As Long
    Private m_iHeaderHeight As Integer = 50
    ''' <summary>
    ''' Control whose Text receives the chosen address, on OK or on a double-click when the print
    ''' type has no test print. It may be Nothing, and then nothing is written.
    ''' </summary>
    Private m_Control As System.Windows.Forms.Control
    Private m_iPortNo As Integer
    Private m_eTestPrintType As eTestPrintType
    ''' <summary>
    ''' Item last double-clicked or confirmed with OK, exposed through SelectedItem; it is Nothing
    ''' until then.
    ''' </summary>
    Private m_objSelItem As CustomControl.RoundedListview.RoundedListViewItem = Nothing
    Private m_ThemeColour As Color
    Private m_ScanThread As System.Threading.Thread = Nothing
    Private Shared m_objLock As New Object
    ''' <summary>
    ''' Address tests still outstanding; StartScan sets it and OnScanComplete lowers it.
    ''' </summary>
    Private m_lPending As Integer = 0
    ''' <summary>
    ''' cScanIP workers made by StartScan, one per last octet; EndScanThread stops each one and then
    ''' empties the list.
    ''' </summary>
    Private m_arrScanInstances As New ArrayList
    ''' <summary>
    ''' True only while StartScan is creating workers; EndScanThread polls it so it does not walk
    ''' m_arrScanInstances while that list is still being filled.
    ''' </summary>
    Private m_bScanProcessing As Boolean = False

    Private Sub RoundedListview1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RoundedListview1.MouseDown

    End Sub
    Public Property ThemeColour() As Color
        Get
            Return m_ThemeColour
        End Get
        Set(ByVal value As Color)
            m_ThemeColour = value
        End Set
    End Property
    ''' <summary>
    ''' Form-level run flag. StartScan sets it and checks it between steps, and each worker gets a
    ''' copy of its value at construction, so clearing it later does not reach a worker and StopScan
    ''' must be called on each.
    ''' </summary>
    Private m_bScanThreadRunning As Boolean = False
    ''' <summary>
    ''' Both delegates let worker and scan threads hand list and title updates to the UI thread
    ''' through Invoke.
    ''' </summary>
    Public Delegate Sub AddListBoxItemDelegate(ByVal szIP As String)
    Public Delegate Sub UpDateTitleDelegate(ByVal szText As String)
    ''' <summary>
    ''' The scan runs on its own thread so the dialog can show and respond while connections are
    ''' attempted.
    ''' </summary>
    Private Sub frmEnquiry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.DialogResult = System.Windows.Forms.DialogResult.None
        m_ScanThread = New System.Threading.Thread(AddressOf Me.StartScan)
        m_ScanThread.Start()
    End Sub
    ''' <summary>
    ''' One scan worker tests a single last octet under every prefix in turn, on a thread of its
    ''' own, so the 255 workers together cover last octets 1 to 255 of each subnet.
    ''' </summary>
    Private Class cScanIP
        ''' <summary>
        ''' Field initializers run before the constructor body, so the thread object exists from
        ''' construction but only runs once Start is called.
        ''' </summary>
        Private m_objThread As System.Threading.Thread = New System.Threading.Thread(AddressOf DoScan)
        Private m_arrIPs As ArrayList
        Private m_iLastBit As Integer
        Private m_bScanThreadRunning As Boolean
        Private m_iPortNo As Integer
        Private m_objListControl As CustomControl.RoundedListview
        ''' <summary>
        ''' Socket for the connection in progress; ScanIp reads it after Connect, and CloseSocket
        ''' sets it back to Nothing after each address.
        ''' </summary>
        Private m_objSocket As Socket = Nothing
        ''' <summary>
        ''' Kept so StopScan can call AbortConnection on the attempt in progress.
        ''' </summary>
        Private m_objConnect As cTCPTimeoutConnect = Nothing
        ''' <summary>
        ''' Called on the worker thread, so it re-enters itself on the list's UI thread through
        ''' Invoke. An Invoke failure, such as after the dialog's handle is gone, is swallowed so
        ''' the worker keeps going.
        ''' </summary>
        Public Sub AddListBoxItem(ByVal szIP As String)
            If m_objListControl.InvokeRequired Then
                Dim MyDelegate As New AddListBoxItemDelegate(AddressOf AddListBoxItem)
                Try
                    m_objListControl.Invoke(MyDelegate, New Object() {szIP})
                Catch ex As Exception

                End Try
                Exit Sub
            End If
            Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
            ' The address goes into column 1, row 1, the cell the OK and double-click handlers
            ' read back with Item(1, 1).
            objItem.SetItem(1, 1, szIP)
            objItem.ItemData = szIP
            m_objListControl.AddItem(objItem)
            m_objListControl.SafeInvalidate()
        End Sub

        ''' <summary>
        ''' ByRef so the caller's variable ends up Nothing. Shutdown is tried only on a connected
        ''' socket and Close always runs; every error is ignored, so cleanup cannot throw into the
        ''' scan loop.
        ''' </summary>
        Private Sub CloseSocket(ByRef objSocket As Socket)
            If objSocket IsNot Nothing Then
                Dim bConnected As Boolean = False
                Try
                    bConnected = objSocket.Connected
                Catch ex As Exception
                    bConnected = False
                End Try
                If bConnected Then
                    Try
                        objSocket.Shutdown(SocketShutdown.Both)
                    Catch ex As Exception

                    End Try
                End If
                Try
                    objSocket.Close()
                Catch ex As Exception

                End Try
                objSocket = Nothing
            End If
        End Sub
        Public Event ScanComplete(ByVal sender As Object, ByVal szIP As String, ByVal bOK As Boolean)
        ''' <summary>
        ''' szIP is a three-octet prefix with a trailing dot, and appending m_iLastBit gives the
        ''' host: prefix "w.x.y." with last bit 42 tests "w.x.y.42". Success is judged only by
        ''' m_objSocket being non-null and Connected after Connect returns.
        ''' </summary>
        Private Function ScanIp(ByVal szIP As String) As Boolean
            Dim bWorked As Boolean = False
            Dim szTestIP As String
            szTestIP = szIP & m_iLastBit
            m_objConnect = New cTCPTimeoutConnect(m_objSocket, 3, szTestIP, m_iPortNo)
            m_objConnect.Connect()



            If m_objSocket IsNot Nothing Then
                Try
                    bWorked = m_objSocket.Connected
                Catch ex As Exception
                    bWorked = False
                End Try
            Else
                bWorked = False
            End If
            ' The hit is added to the list before the event. ScanComplete is raised whether or not
            ' the host answered, so each finished test lowers the form's countdown.
            If bWorked Then AddListBoxItem(szTestIP)
            CloseSocket(m_objSocket)
            RaiseEvent ScanComplete(Me, szTestIP, bWorked)
            Return bWorked

        End Function
        ''' <summary>
        ''' Checks the run flag before each prefix, so a cleared flag ends the loop after the
        ''' address in progress. A failure on one prefix is swallowed, and the loop goes on to the
        ''' next.
        ''' </summary>
        Private Sub DoScan()
            Try
                If m_bScanThreadRunning Then
                    For Each szIP As String In m_arrIPs
                        If m_bScanThreadRunning Then
                            Try
                                ScanIp(szIP)
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                End If

            Catch ex As Exception

            End Try
        End Sub
        Public Sub Start()
            m_objThread.Start()
        End Sub
        ''' <summary>
        ''' Does nothing once the flag is already clear, so a second call has no effect. With
        ''' bFromCancel False it also aborts the pending connection and the thread and drops the
        ''' thread reference. With True it only clears the flag, and DoScan finishes the current
        ''' address and then leaves.
        ''' </summary>
        Public Sub StopScan(ByVal bFromCancel As Boolean)
            If m_bScanThreadRunning Then
                m_bScanThreadRunning = False
                If bFromCancel = False Then
                    If m_objConnect IsNot Nothing Then
                        m_objConnect.AbortConnection()
                    End If
                    If m_objThread IsNot Nothing Then
                        EposDatabase.cUtilities.ThreadAbort(m_objThread)
                        m_objThread = Nothing
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' bScanThreadRunning is ByRef, but only its value is copied into the field, so from here
        ''' on the worker's flag is independent of the caller's.
        ''' </summary>
        Public Sub New(ByVal arrIPs As ArrayList, ByVal iPortNo As Integer, _
                        ByVal objListControl As CustomControl.RoundedListview, _
                        ByRef bScanThreadRunning As Boolean, ByVal iLastBit As Integer)
            m_arrIPs = arrIPs
            m_bScanThreadRunning = bScanThreadRunning
            m_iPortNo = iPortNo
            m_objListControl = objListControl
            m_iLastBit = iLastBit
        End Sub
    End Class


    ''' <summary>
    ''' Runs on m_ScanThread. Prefixes are not de-duplicated, so two local addresses in one subnet
    ''' make that subnet be tested twice, and the countdown counts both.
    ''' </summary>
    Private Sub StartScan()
        Dim iCtr As Integer
        m_bScanThreadRunning = True
        Dim arrIPs As IPAddress() = Dns.GetHostEntry(Dns.GetHostName()).AddressList

        Dim szPartIP As String = ""
        Dim arrIPToScan As New ArrayList

        For iCtr = 0 To arrIPs.GetUpperBound(0)
            ' An address "w.x.y.z" splits into four parts and yields the prefix "w.x.y.". IPv6
            ' addresses have no dots, split into one part and are skipped.
            Dim arrSplit() As String = arrIPs(iCtr).ToString.Split(New Char() {"."c})
            If arrSplit.Length = 4 Then
                szPartIP = String.Empty
                szPartIP &= arrSplit(0) & "."
                szPartIP &= arrSplit(1) & "."
                szPartIP &= arrSplit(2) & "."
                arrIPToScan.Add(szPartIP)
            End If
        Next


        ' With no IPv4 address found, nothing is scanned and the title is left as it was.
        If arrIPToScan.Count <> 0 Then
            UpDateTitle("Scanning")
            ' The countdown starts at 255 per subnet, one per address tested by the instances
            ' created below for last octets 1 to 255. OnScanComplete lowers it once for each
            ' tested address.
            m_lPending = 255 * arrIPToScan.Count
            Dim lLoop As Integer
            ' For example, with two prefixes the 255 workers each test two addresses, 510 tests in
            ' all, which matches the countdown set above.
            m_arrScanInstances.Clear()
            m_bScanProcessing = True
            ' m_bScanProcessing marks this creation loop, and the loop ends early once Cancel has
            ' cleared the run flag.
            For lLoop = 1 To 255
                If m_bScanThreadRunning = False Then Exit For
                Dim szIP As String = szPartIP & CStr(lLoop)
                ' Every worker gets the whole prefix list and its own last octet, plus the run
                ' flag's current value, which is True unless Cancel has already cleared it.
                Dim objScanIP As New cScanIP(arrIPToScan, m_iPortNo, Me.RoundedListview1, m_bScanThreadRunning, lLoop)
                AddHandler objScanIP.ScanComplete, AddressOf Me.OnScanComplete
                m_arrScanInstances.Add(objScanIP)
            Next
            m_bScanProcessing = False
            ' Workers start only after all have been created, and each Start is skipped once the
            ' flag has been cleared.
            If m_bScanThreadRunning Then
                Try
                    For Each objIp As cScanIP In m_arrScanInstances
                        If m_bScanThreadRunning Then objIp.Start()
                    Next
                Catch ex As Exception

                End Try
            End If
            UpDateTitle("Wait...")
        End If


    End Sub

    Public Sub OnScanComplete(ByVal sender As Object, ByVal szIP As String, ByVal bOK As Boolean)
        ' Each instance raises one event per subnet it tests, and every event lowers the count.
        ' Events arrive on up to 255 scan threads at once, so the decrement and the title choice
        ' are done under one lock. The lock object is Shared, so every open instance of this
        ' dialog uses the same lock.
        SyncLock m_objLock
            ' With two prefixes, the title shows "Waiting For: 509" after the first event and
            ' "Scan Complete" after the 510th.
            m_lPending -= 1
            If m_lPending = 0 Then
                UpDateTitle("Scan Complete")
            Else
                UpDateTitle("Waiting For: " & CStr(m_lPending))
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Used by TestPrint to drop a failed or finished connection; it behaves the same as
    ''' cScanIP.CloseSocket.
    ''' </summary>
    Private Sub CloseSocket(ByRef objSocket As Socket)
        If objSocket IsNot Nothing Then
            Dim bConnected As Boolean = False
            Try
                bConnected = objSocket.Connected
            Catch ex As Exception
                bConnected = False
            End Try
            If bConnected Then
                Try
                    objSocket.Shutdown(SocketShutdown.Both)
                Catch ex As Exception

                End Try
            End If
            Try
                objSocket.Close()
            Catch ex As Exception

            End Try
            objSocket = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Form-level twin of the worker's AddListBoxItem, marshalling to the list's UI thread in the
    ''' same way.
    ''' </summary>
    Public Sub AddListBoxItem(ByVal szIP As String)
        If Me.RoundedListview1.InvokeRequired Then
            Dim MyDelegate As New AddListBoxItemDelegate(AddressOf AddListBoxItem)
            Try
                Me.RoundedListview1.Invoke(MyDelegate, New Object() {szIP})
            Catch ex As Exception

            End Try
            Exit Sub
        End If
        Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
        objItem.SetItem(1, 1, szIP)
        objItem.ItemData = szIP
        Me.RoundedListview1.AddItem(objItem)
        Me.RoundedListview1.SafeInvalidate()
    End Sub

    ''' <summary>
    ''' Called from the scan and worker threads as well as the UI thread. Off the UI thread it
    ''' re-enters itself through Invoke, and an Invoke failure is ignored.
    ''' </summary>
    Public Sub UpDateTitle(ByVal szText As String)
        If Me.InvokeRequired Then
            Dim MyDelegate As New UpDateTitleDelegate(AddressOf UpDateTitle)
            Try
                Me.Invoke(MyDelegate, New Object() {szText})
            Catch ex As Exception

            End Try
            Exit Sub
        End If

        Me.Title = szText
    End Sub
    Public ReadOnly Property SelectedItem() As CustomControl.RoundedListview.RoundedListViewItem
        Get
            Return m_objSelItem
        End Get
    End Property
    ''' <summary>
    ''' The scan is not started here but in the Load handler. szControl may be Nothing, and the beep
    ''' setting is copied only when gblOptions.cThisECR is set.
    ''' </summary>
    Public Sub New(ByVal szControl As System.Windows.Forms.Control, ByVal iPortNo As Integer, ByVal ePrintType As eTestPrintType)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        SetControlFonts()
        m_iPortNo = iPortNo
        m_eTestPrintType = ePrintType
        m_Control = szControl

        Me.RoundedListview1.AddCol(1, 1, 220, StringAlignment.Near, "")
        Me.RoundedListview1.ItemPadding = 10


        If gblOptions.cThisECR IsNot Nothing Then Me.RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.ebDisableTouchScreenBeeps)
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub
    Public ReadOnly Property SelectedOffset() As Long
        Get
            Return m_SelectedOffset
        End Get
    End Property
    ''' <summary>
    ''' Returns whether the test reached the device. For ePrinter that means the connection
    ''' succeeded, whatever the sends did; for eKV it is m_bOK from SendToKV; every other type
    ''' returns False.
    ''' </summary>
    Private Function TestPrint(ByVal szIP As String) As Boolean
        Dim bWorked As Boolean = False
        Select Case m_eTestPrintType
            Case eTestPrintType.ePrinter
                Dim objSocket As Socket = Nothing
                Dim lTickcount As Long
                lTickcount = Threading.Thread.CurrentThread.ManagedThreadId
                Dim iLoop As Integer
                ' Up to three connection attempts, each with a fresh cTCPTimeoutConnect. A failed
                ' attempt's socket is closed before the next one, and the loop stops at the first
                ' connected socket.
                For iLoop = 1 To 3
                    Dim objConnect As New cTCPTimeoutConnect(objSocket, 4, szIP, m_iPortNo)
                    objConnect.Connect()
                    If objSocket IsNot Nothing Then
                        Try
                            bWorked = objSocket.Connected
                        Catch ex As Exception
                            bWorked = False
                        End Try
                    Else
                        bWorked = False
                    End If
                    If bWorked Then Exit For
                    CloseSocket(objSocket)
                Next
                If bWorked Then
                    If objSocket IsNot Nothing Then
                        ' Text lines go first and FeedAndCut's bytes last. Send results are not
                        ' checked, and the socket is closed afterwards.
                        SendTCPData(vbLf, objSocket)
                        SendTCPData(vbLf, objSocket)
                        SendTCPData(vbLf, objSocket)
                        SendTCPData(vbLf, objSocket)
                        SendTCPData("******************************" & vbLf, objSocket)
                        SendTCPData("****** TEST PRINT BEGIN ******" & vbLf, objSocket)
                        SendTCPData(" For IP Address: " & szIP & vbLf, objSocket)
                        SendTCPData("******* TEST PRINT END *******" & vbLf, objSocket)
                        SendTCPData("******************************" & vbLf, objSocket)
                        SendTCPData(vbLf, objSocket)
                        SendTCPData(vbLf, objSocket)
                        SendTCPData(vbLf, objSocket)
                        SendTCPData(FeedAndCut, objSocket)
                    End If
                    CloseSocket(objSocket)
                End If
            Case eTestPrintType.eKV
                ' Builds a document marked as training and engineer, addressed to a single
                ' cKitchenVideoRec of model eNumModelSTK using TCP at szIP, and sends it.
                Dim lDOCID As Long = cKVDocument.GetDOCID(gblOptions.cThisECR)
                Dim objDOC As New cKVDocument(lDOCID, Now, gblOptions.cThisECR.PosLinkVersion, gblOptions.cThisECR.BusinessDate)
                With objDOC
                    .KVNo = 1
                    .TransType = cTransaction.eTrackType.eTrackSaveCheck
                    .TransOffset = 1
                    .TrackName = "TEST"
                    .IsTraining = True
                    .IsEngineer = True
                    Dim eModel As cKitchenVideo.eNumKVModels = cKitchenVideo.eNumKVModels.eNumModelSTK
                    Dim objKV As cKitchenVideoRec = New cKitchenVideoRec
                    With objKV
                        .m_lKVNo = 1
                        .m_eModelNo = eModel
                        .m_eCommsType = cKitchenVideo.eNumCommsType.eNumTCP
                        .IPAddress = szIP
                    End With
                    .AddTestPrintLines(gblOptions.cThisECR, objKV)
                    Dim objRetVal As cKVDocument.cSendToKVResult = .SendToKV(gblOptions.szAppPath, gblOptions.cThisECR, False, False, False)
                    If objRetVal.m_bOK Then bWorked = True
                End With
        End Select
        Return bWorked
    End Function
    ''' <summary>
    ''' Returned as System.Array so the call in TestPrint binds to the array overload of
    ''' SendTCPData; an Array does not convert to String, so the string overload cannot be chosen.
    ''' </summary>
    Function FeedAndCut() As System.Array
        Return New Byte() {10, 10, 29, 86, &H42, &H0, 10, 10, 10, 10}
    End Function
    ''' <summary>
    ''' True only when Send reports the whole buffer sent. A send error, or a buffer that is not a
    ''' Byte array (DirectCast throws inside the Try), gives -1 and so False. With no socket the
    ''' count stays 0, so only an empty buffer returns True.
    ''' </summary>
    Private Function SendTCPData(ByVal arrSendBuff As System.Array, ByVal objSocket As Net.Sockets.Socket) As Boolean
        Dim lBytesSent As Integer = 0
        If objSocket IsNot Nothing Then
            Try
                lBytesSent = objSocket.Send(DirectCast(arrSendBuff, Byte()), 0, arrSendBuff.Length, SocketFlags.None)
            Catch ex As Exception
                lBytesSent = -1
            End Try
        End If
        If lBytesSent = arrSendBuff.Length Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same result rule as the array overload, applied after cTCPServer2.ConvertStringToByteArray
    ''' turns the text into bytes.
    ''' </summary>
    Private Function SendTCPData(ByVal szData As String, ByVal objSocket As Net.Sockets.Socket) As Boolean
        Dim lBytesSent As Integer = 0
        Dim arrSendBuff As Byte() = cTCPServer2.ConvertStringToByteArray(szData)
        If objSocket IsNot Nothing Then
            Try
                lBytesSent = objSocket.Send(arrSendBuff, 0, arrSendBuff.Length, SocketFlags.None)
            Catch ex As Exception
                lBytesSent = -1
            End Try
        End If
        If lBytesSent = arrSendBuff.Length Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' On this path EndScanThread only clears flags, so workers finish their current address rather
    ''' than being aborted.
    ''' </summary>
    Private Sub RoundedListview1_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnCancelPressed
        EndScanThread(True)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Runs on the UI thread and sleeps there in 100 ms steps until worker creation has ended.
    ''' </summary>
    Private Sub EndScanThread(ByVal bFromCancel As Boolean)
        UpDateTitle("Scan Stopped")
        If bFromCancel = False Then
            ' With an OK, wait until instance creation has finished before stopping. With Cancel,
            ' clear the flag first, so the creation loop and the start loop in StartScan stop
            ' early, then wait for the creation loop to finish.
            Do Until m_bScanProcessing = False
                System.Threading.Thread.Sleep(100)
            Loop
        Else
            m_bScanThreadRunning = False
            Do Until m_bScanProcessing = False
                System.Threading.Thread.Sleep(100)
            Loop
        End If
        UpDateTitle("Ending Scan")
        ' Cleared for both paths so StartScan's start loop stops. The workers hold their own
        ' copies, so each one is told through StopScan.
        m_bScanThreadRunning = False
        For Each objIp As cScanIP In m_arrScanInstances
            objIp.StopScan(bFromCancel)
        Next
        m_arrScanInstances.Clear()
    End Sub
    ''' <summary>
    ''' For ePrinter and eKV, a confirmed double-click sends a test print and returns without
    ''' touching m_Control. For the other types the address is copied to m_Control instead. Either
    ''' way the scan keeps running.
    ''' </summary>
    Private Sub RoundedListview1_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemDoubleClicked
        If e.Item IsNot Nothing Then
            m_objSelItem = e.Item
            Select Case m_eTestPrintType
                Case eTestPrintType.ePrinter
                    Dim szIP As String = e.Item.Item(1, 1)
                    Dim objInput As New frmMsgBox("Test Print", "Do You Want To Test Print" & vbNewLine & "To: " & szIP & " ?")
                    objInput.initOKCancel()
                    objInput.ShowDialog()
                    If objInput.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                        TestPrint(szIP)
                    End If
                    objInput.Dispose()
                    Exit Sub
                Case eTestPrintType.eKV
                    Dim szIP As String = e.Item.Item(1, 1)
                    Dim objInput As New frmMsgBox("Test Print", "Do You Want To Test KV" & vbNewLine & "To: " & szIP & " ?")
                    objInput.initOKCancel()
                    objInput.ShowDialog()
                    If objInput.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                        TestPrint(szIP)
                    End If
                    objInput.Dispose()
                    Exit Sub
            End Select
            If m_Control IsNot Nothing Then
                m_Control.Text = e.Item.Item(1, 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignored when no item is chosen. Otherwise the scan is stopped on the abort path, then the
    ''' address is written out and the dialog closes with OK.
    ''' </summary>
    Private Sub RoundedListview1_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnOkPressed
        If e.Item IsNot Nothing Then
            m_objSelItem = e.Item
            EndScanThread(False)
            If m_Control IsNot Nothing Then
                m_Control.Text = e.Item.Item(1, 1)
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub RoundedListview1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RoundedListview1.Click

    End Sub
    ''' <summary>
    ''' Only ePrinter and eKV have test-print handling in TestPrint and the double-click handler;
    ''' with eNone or ePagers, a double-click fills m_Control.
    ''' </summary>
    Public Enum eTestPrintType
        eNone
        ePrinter
        eKV
        ePagers
    End Enum
End Class
