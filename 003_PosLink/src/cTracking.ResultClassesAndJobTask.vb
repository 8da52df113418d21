' Collects the open tracks held on every online terminal, defines the result classes that tracking
' operations return, and runs single remote requests on background threads. GetAllOpenTracks goes
' through the online terminal list, asks each terminal for a report file, deserialises it and
' keeps the journal lines that decode as valid open tracks. cDoJobTask is bound to one target
' terminal when it is built; the caller calls one Start_ method, waits for m_bComplete to turn
' True, then reads the public result field that job fills. DeductStock sends stock deductions to
' the master terminal on its own thread, and a shared lock lets only one deduction run at a time.
' The delegate types and fields at the end wrap the message box, clerk security and
' master-connection calls in a form that can be invoked through a delegate.
Imports System.Threading
Imports System.Windows.Forms
Imports EposDatabase
Imports EposDatabase.cUtilities
Imports EposComms.cTCPClient2

Partial Public Class cTracking

    ''' <summary>
    ''' Managed id of the thread that constructed this instance; it is set once in New and not
    ''' changed in this file.
    ''' </summary>
    Private m_lThreadid As Long = 0

    ''' <summary>
    ''' Holds the current master-terminal connection state; Disconnect below closes and clears the
    ''' client stored in it.
    ''' </summary>
    Private m_eTrackMasterResult As cTrackMasterResult = New cTrackMasterResult

    Public Sub New()
        m_lThreadid = Thread.CurrentThread.ManagedThreadId
    End Sub

    ''' <summary>
    ''' Returns a Collection of decoded cTrackMasterRec objects that pass ValidOpenTrack, gathered
    ''' from every online terminal. A terminal that fails to connect, returns a failed report or
    ''' gives a file that will not deserialise is skipped without an error. The result is empty, not
    ''' Nothing, when no terminals are online.
    ''' </summary>
    Public Function GetAllOpenTracks(ByVal objThisEcr As cECRRec) As Collection
        Dim objIRC As New cIRCFile
        Dim objEcr As New cECRRec
        ' One client serves every terminal: it connects to each in turn and disconnects at the end
        ' of each loop pass.
        Dim objTCPClient As New EposComms.cTCPClient2(gblOptions.szAppPath, objThisEcr)
        Dim objSummary As cReportSummary
        Dim szParams As String = String.Empty
        Dim objSummaryRec As cReportSummaryRec
        Dim objTotalsRec As cReportTotalsRec
        Dim objTrack As cTrackMasterRec
        Dim colTracks As New Collection

        ' The report parameters are eight positional values, each followed by ChrW(2), with
        ' ChrW(3) closing the block. Reordering, adding or dropping a field shifts every later
        ' value the terminal reads.
        szParams &= "1" & ChrW(2)
        szParams &= "1" & ChrW(2)
        szParams &= "False" & ChrW(2)
        szParams &= "1" & ChrW(2)
        ' CStr(81) gives "81", so this append has the same form as its neighbours.
        szParams = szParams & CStr(81) & ChrW(2)
        szParams &= "-1" & ChrW(2)
        szParams &= "-1" & ChrW(2)
        szParams &= "-1" & ChrW(2)
        szParams &= ChrW(3)

        Dim objRes As EposComms.cTCPClient2.cGetReportFileResult
        Dim szError As String

        ' When FindOnlineEcrs returns False the loop is skipped, but objIRC.Close below still
        ' runs.
        If objIRC.FindOnlineEcrs(-1, True) Then
            Do While Not objIRC.EOF
                ' Loads the current row into the one objEcr instance, so objEcr is refilled on
                ' each pass.
                objIRC.InitEcrRec(objEcr)
                If objTCPClient.Connect(objEcr, 16000) Then
                    ' Asks for report number 1 using the calling terminal's business date, not the
                    ' remote terminal's.
                    objRes = objTCPClient.GetReportFile(objEcr.EcrNo, 1, szParams, objThisEcr.BusinessDate)
                    If objRes.m_bOK Then
                        ' Cleared before each DeSerialize call so that text from a previous
                        ' terminal is not carried into this one.
                        szError = Nothing
                        objSummary = cReportSummary.DeSerialize(objRes.m_szFileName, szError)
                        ' The downloaded file is deleted as soon as it has been read, whether or
                        ' not DeSerialize produced a summary.
                        cUtilities.DeleteFile(objRes.m_szFileName)
                        If objSummary IsNot Nothing Then
                            For Each objSummaryRec In objSummary.Reports.Items()
                                For Each objTotalsRec In objSummaryRec.ReportLines.Items()
                                    objTrack = New cTrackMasterRec
                                    ' Each totals line's JournalText is decoded into a new record,
                                    ' and lines that fail ValidOpenTrack are dropped. For example,
                                    ' 2 summaries with 3 lines each give at most 6 tracks from
                                    ' that terminal.
                                    objTrack.DecodeString(objTotalsRec.JournalText)
                                    If objTrack.ValidOpenTrack Then
                                        colTracks.Add(objTrack)
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
                ' Disconnect runs on every pass, including passes where Connect returned False,
                ' before moving to the next terminal.
                objTCPClient.Disconnect()
                objIRC.MoveNext()
            Loop
        End If
        ' Closes the terminal list on both paths, including when no terminals were online.
        objIRC.Close()
        Return colTracks
    End Function

    ''' <summary>
    ''' Closes the client held in m_eTrackMasterResult and sets it to Nothing. A second call finds
    ''' Nothing and does nothing.
    ''' </summary>
    Public Sub Disconnect()
        If m_eTrackMasterResult.TcpTrackMaster IsNot Nothing Then
            m_eTrackMasterResult.TcpTrackMaster.Disconnect()
            m_eTrackMasterResult.TcpTrackMaster = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Outcome of trying to reach the master terminal: fall back to local mode, abort, or success.
    ''' </summary>
    Public Enum eTrackMasterResponse
        eLocalMode
        eAbort
        eSucess
    End Enum

    ''' <summary>
    ''' Carries the outcome of a master-terminal connection attempt: the open client, the response,
    ''' the IP address and terminal number used, whether the master came back online, a result
    ''' collection and an error text.
    ''' </summary>
    Public Class cTrackMasterResult

        Private m_objTcpTrackMaster As EposComms.cTCPClient2
        Private m_eResult As eTrackMasterResponse
        Private m_szIPUsed As String
        Private m_iMasterECRUsed As Integer
        Private m_bMasterCameBackOnLine As Boolean
        Private m_objCollectionResult As Collection
        Private m_szError As String = String.Empty

        ''' <summary>
        ''' The getter returns String.Empty when the stored text is Nothing, so callers can compare
        ''' or concatenate it without checking for null.
        ''' </summary>
        Public Property ErrorDescription As String
            Get
                If m_szError Is Nothing Then
                    Return String.Empty
                End If
                Return m_szError
            End Get
            Set(value As String)
                m_szError = value
            End Set
        End Property

        ''' <summary>
        ''' The live client. cTracking.Disconnect closes it and sets this property to Nothing.
        ''' </summary>
        Public Property TcpTrackMaster As EposComms.cTCPClient2
            Get
                Return m_objTcpTrackMaster
            End Get
            Set(value As EposComms.cTCPClient2)
                m_objTcpTrackMaster = value
            End Set
        End Property

        Public Property CollectionResult As Collection
            Get
                Return m_objCollectionResult
            End Get
            Set(value As Collection)
                m_objCollectionResult = value
            End Set
        End Property

        Public Property MasterCameBackOnLine As Boolean
            Get
                Return m_bMasterCameBackOnLine
            End Get
            Set(value As Boolean)
                m_bMasterCameBackOnLine = value
            End Set
        End Property

        Public Property MasterECRUsed As Integer
            Get
                Return m_iMasterECRUsed
            End Get
            Set(value As Integer)
                m_iMasterECRUsed = value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same rule as ErrorDescription: a Nothing value is read back as String.Empty.
        ''' </summary>
        Public Property IPUsed As String
            Get
                If m_szIPUsed Is Nothing Then
                    Return String.Empty
                End If
                Return m_szIPUsed
            End Get
            Set(value As String)
                m_szIPUsed = value
            End Set
        End Property

        Public Property Result As eTrackMasterResponse
            Get
                Return m_eResult
            End Get
            Set(value As eTrackMasterResponse)
                m_eResult = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Plain result bag. m_eStatus starts as eOK, the enum's first member, until code sets it to
    ''' eError.
    ''' </summary>
    Public Class cStoreTrackResult
        Enum eStoreTrackStatus
            eOK
            eError
        End Enum
        Public m_eStatus As eStoreTrackStatus
        Public m_szError As String = String.Empty
        Public m_lLongValue As Long = 0
        Public m_objWriteSalesRes As cTransaction.cWritePendingSalesResult
    End Class

    ''' <summary>
    ''' Returned when a track is fetched. The error message starts empty, and the transaction and
    ''' seating area start as Nothing until they are filled.
    ''' </summary>
    Public Class cGetTrackResult
        Public m_szErrorMessage As String = String.Empty
        Public m_objTrans As cTransaction = Nothing
        Public m_objSeatAreaRec As cSeatingAreasRec = Nothing
    End Class

    Public Class cInitPriceLevelResult
        Public m_objSeatAreaRec As cSeatingAreasRec
    End Class

    ''' <summary>
    ''' This class and the list classes below share one pattern: m_bError starts False, m_szError
    ''' starts empty, and the array or transaction field stays Nothing unless the request fills it.
    ''' </summary>
    Public Class cResyncResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    Public Class cGetWastageBookResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrWastageRecords() As cWasteageTillRec
    End Class

    Public Class cGetWaitingListResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords() As cWaitingListTillRec
    End Class

    Public Class cGetPlayLinkGuestsResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords() As cPlayLinkCheckinRec
    End Class

    Public Class cGetSteltronicOrdersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords() As cSteltronicOrdersTillRec
    End Class

    Public Class cGetKioskOrdersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords() As cKioskOrdersTillRec
    End Class

    Public Class cGetInStoreOrdersResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrRecords() As cInStoreOrdersTillRec
    End Class

    Public Class cGetKioskOrderResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objTransaction As cTransaction
    End Class

    Public Class cGetInStoreOrderResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objTransaction As cTransaction
    End Class

    ''' <summary>
    ''' Runs one remote request against m_objConnectToEcr on a new thread. Each Start_ method stores
    ''' its inputs in fields, creates a result object where needed and starts the thread. Each
    ''' DoWork_ method makes a new TCP client, connects, then either calls the matching client
    ''' method or marks the result with an error. It always disconnects and then sets m_bComplete.
    ''' m_bComplete is only ever set to True here, so after one job finishes it stays True for any
    ''' later Start_ call on the same instance.
    ''' </summary>
    Public Class cDoJobTask

        Private m_objConnectToEcr As EposDatabase.cECRRec
        Private m_objTCPCLient As EposComms.cTCPClient2
        Private m_objThread As Thread
        Private m_szAppPath As String
        Private m_objThisEcr As cECRRec
        Private m_iAreaNO As Integer
        Private m_szGUID As String
        Private m_objKioskOrderRec As cKioskOrders.cKioskOrdersRec
        Private m_objInStoreOrderRec As cInstoreOrders.cInStoreOrdersRec
        Private m_objWaitingListRec As cWaitingList.cWaitingListRec

        ''' <summary>
        ''' Every DoWork_ method sets this last, after Disconnect, so once it reads True the
        ''' matching result field has been written.
        ''' </summary>
        Public m_bComplete As Boolean = False

        ''' <summary>
        ''' Public result objects: each Start_ method's worker writes into one of these, and the
        ''' caller reads it after m_bComplete is True.
        ''' </summary>
        Public m_objGetWaitingRec As cWaitingListTillRec
        Public m_objGetSteltronicgRec As cSteltronicOrdersTillRec
        Public m_objRemoveWaitingRec As cRemoveWaitingListResult
        Public m_objKioskOrdersRec As cKioskOrdersTillRec
        Public m_objInStoreOrdersRec As cInStoreOrdersTillRec
        Public m_objPlayLinkCheckinRec As cPlayLinkCheckinRec
        Public m_objUpdateKioskOrderRec As cUpdateKioskOrderResult
        Public m_objUpdateInStoreOrderRec As cUpdateInStoreOrderResult
        ''' <summary>
        ''' Steltronic query inputs. Start_GetSteltronicOrders copies them here so the worker thread
        ''' can read them.
        ''' </summary>
        Private m_lOffset As Long
        Private m_eLineType As cSteltronicOrdersDet.cSteltronicOrdersDetRec.eLineType
        Private m_eStatusCode As cSteltronicOrdersHead.cSteltronicOrdersHeadRec.eStatusCode
        Private m_szOrderNo As String

        ''' <summary>
        ''' Creates a new result record on every call, so results from an earlier Steltronic request
        ''' on this instance are not returned again.
        ''' </summary>
        Public Sub Start_GetSteltronicOrders(ByVal lOffset As Long,
                                            ByVal eLineType As cSteltronicOrdersDet.cSteltronicOrdersDetRec.eLineType,
                 ByVal eStatusCode As cSteltronicOrdersHead.cSteltronicOrdersHeadRec.eStatusCode,
                                            ByVal szOrderNo As String)
            m_lOffset = lOffset
            m_eLineType = eLineType
            m_eStatusCode = eStatusCode
            m_szOrderNo = szOrderNo
            m_objGetSteltronicgRec = New EposComms.cTCPClient2.cSteltronicOrdersTillRec()
            m_objThread = New Thread(AddressOf DoWork_GetSteltronicOrders)
            m_objThread.Start()
        End Sub

        ''' <summary>
        ''' Does not create a result object. The worker writes into m_objGetWaitingRec, which the
        ''' constructor already created with the target terminal number.
        ''' </summary>
        Public Sub Start_GetWaitingList(ByVal iAreaNo As Integer)
            m_iAreaNO = iAreaNo
            m_objThread = New Thread(AddressOf DoWork_GetWaitingList)
            m_objThread.Start()
        End Sub

        ''' <summary>
        ''' The new record gets the target terminal's number before the worker sends it.
        ''' </summary>
        Public Sub Start_GetKioskOrders()
            m_objKioskOrdersRec = New EposComms.cTCPClient2.cKioskOrdersTillRec()
            m_objKioskOrdersRec.m_iTerminalNo = m_objConnectToEcr.EcrNo
            m_objThread = New Thread(AddressOf DoWork_GetKioskOrders)
            m_objThread.Start()
        End Sub

        Public Sub Start_GetInStoreOrders()
            m_objInStoreOrdersRec = New EposComms.cTCPClient2.cInStoreOrdersTillRec()
            m_objInStoreOrdersRec.m_iTerminalNo = m_objConnectToEcr.EcrNo
            m_objThread = New Thread(AddressOf DoWork_GetInStoreOrders)
            m_objThread.Start()
        End Sub

        ''' <summary>
        ''' The status passed in goes into the request record as the filter sent with the check-in
        ''' request.
        ''' </summary>
        Public Sub Start_GetPlayLinkCheckins(ByVal eStatus As cPlayLinkBookingsHead.eStatus)
            m_objPlayLinkCheckinRec = New EposComms.cTCPClient2.cPlayLinkCheckinRec()
            m_objPlayLinkCheckinRec.m_iTerminalNo = m_objConnectToEcr.EcrNo
            m_objPlayLinkCheckinRec.m_eStatus = eStatus
            m_objThread = New Thread(AddressOf DoWork_GetPlayLinkCheckins)
            m_objThread.Start()
        End Sub

        ''' <summary>
        ''' The result goes into m_objRemoveWaitingRec, which was created in the constructor, not
        ''' here.
        ''' </summary>
        Public Sub Start_RemoveWaitingList(ByVal szGUID As String)
            m_szGUID = szGUID
            m_objThread = New Thread(AddressOf DoWork_RemoveWaitingList)
            m_objThread.Start()
        End Sub

        ''' <summary>
        ''' The order to update is stored for the worker, and a new result object receives the reply
        ''' or the connect error.
        ''' </summary>
        Public Sub Start_UpdateKioskOrder(ByVal objKioskOrderRec As cKioskOrders.cKioskOrdersRec)
            m_objKioskOrderRec = objKioskOrderRec
            m_objUpdateKioskOrderRec = New EposComms.cTCPClient2.cUpdateKioskOrderResult()
            m_objThread = New Thread(AddressOf DoWork_UpdateKioskOrder)
            m_objThread.Start()
        End Sub

        Public Sub Start_UpdateInStoreOrder(ByVal objKioskOrderRec As cInstoreOrders.cInStoreOrdersRec)
            m_objInStoreOrderRec = objKioskOrderRec
            m_objUpdateInStoreOrderRec = New EposComms.cTCPClient2.cUpdateInStoreOrderResult()
            m_objThread = New Thread(AddressOf DoWork_UpdateInStoreOrder)
            m_objThread.Start()
        End Sub

        ''' <summary>
        ''' Like removal, the update writes its outcome into m_objRemoveWaitingRec. Running both
        ''' jobs on one instance makes them share that one result object.
        ''' </summary>
        Public Sub Start_UpdateWaitingList(ByVal objWaitingListRec As cWaitingList.cWaitingListRec)
            m_objWaitingListRec = objWaitingListRec
            m_objThread = New Thread(AddressOf DoWork_UpdateWaitingList)
            m_objThread.Start()
        End Sub

        ''' <summary>
        ''' Sends the stored kiosk order update and logs whether the connect succeeded under the
        ''' kiosk-orders log type.
        ''' </summary>
        Private Sub DoWork_UpdateKioskOrder()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            ' Every worker in this class uses the same 16000 value when it connects.
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.UpdateKioskOrder(m_objKioskOrderRec, m_objUpdateKioskOrderRec)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In DoWork_UpdateKioskOrder Connect OK To: " & m_objConnectToEcr.IPAddress)
            Else
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In DoWork_UpdateKioskOrder Connect FAIL To: " & m_objConnectToEcr.IPAddress)
                m_objUpdateKioskOrderRec.m_bError = True
                ' The target terminal's description with IP is passed for the template's #1 slot.
                m_objUpdateKioskOrderRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            ' Disconnect runs on both branches before completion is flagged, so no connection is
            ' still open once the caller sees m_bComplete.
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Has the same shape as the kiosk update but sends an in-store order, and still logs under
        ''' the kiosk-orders log type.
        ''' </summary>
        Private Sub DoWork_UpdateInStoreOrder()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.UpdateInStoreOrder(m_objInStoreOrderRec, m_objUpdateInStoreOrderRec)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In DoWork_UpdateInStoreOrder Connect OK To: " & m_objConnectToEcr.IPAddress)
            Else
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In DoWork_UpdateInStoreOrder Connect FAIL To: " & m_objConnectToEcr.IPAddress)
                m_objUpdateInStoreOrderRec.m_bError = True
                m_objUpdateInStoreOrderRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' The log text says "GetWaiting List" even though this worker sends an update, so search
        ''' the log for that text when tracing updates.
        ''' </summary>
        Private Sub DoWork_UpdateWaitingList()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.UpdateWaitingList(m_objWaitingListRec, m_objRemoveWaitingRec)
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingWaitingList, "In GetWaiting List Connect OK To: " & m_objConnectToEcr.IPAddress)
            Else
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingWaitingList, "In GetWaiting List Connect FAIL To: " & m_objConnectToEcr.IPAddress)
                m_objRemoveWaitingRec.m_bError = True
                m_objRemoveWaitingRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Sends the stored GUID for removal. The result and connect errors go into
        ''' m_objRemoveWaitingRec.
        ''' </summary>
        Private Sub DoWork_RemoveWaitingList()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.RemoveWaitingList(m_szGUID, m_objRemoveWaitingRec)
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingWaitingList, "In GetWaiting List Connect OK To: " & m_objConnectToEcr.IPAddress)
            Else
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingWaitingList, "In GetWaiting List Connect FAIL To: " & m_objConnectToEcr.IPAddress)
                m_objRemoveWaitingRec.m_bError = True
                m_objRemoveWaitingRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Unlike the other workers, this one writes no log lines on either branch.
        ''' </summary>
        Private Sub DoWork_GetSteltronicOrders()

            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.GetSteltronicOrders(m_objGetSteltronicgRec, m_lOffset, m_eLineType, m_eStatusCode, m_szOrderNo)
            Else
                m_objGetSteltronicgRec.m_bError = True
                m_objGetSteltronicgRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Fills m_objGetWaitingRec for the stored area number.
        ''' </summary>
        Private Sub DoWork_GetWaitingList()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.GetWaitingList(m_objGetWaitingRec, m_iAreaNO)
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingWaitingList, "In GetWaiting List Connect OK To: " & m_objConnectToEcr.IPAddress)
            Else
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingWaitingList, "In GetWaiting List Connect FAIL To: " & m_objConnectToEcr.IPAddress)
                m_objGetWaitingRec.m_bError = True
                m_objGetWaitingRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Fills the record created by Start_GetKioskOrders, which already carries the target
        ''' terminal number.
        ''' </summary>
        Private Sub DoWork_GetKioskOrders()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.GetKioskOrders(m_objKioskOrdersRec)
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In KioskOrders List Connect OK To: " & m_objConnectToEcr.IPAddress)
            Else
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In KioskOrders List Connect FAIL To: " & m_objConnectToEcr.IPAddress)
                m_objKioskOrdersRec.m_bError = True
                m_objKioskOrdersRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Has the same flow as the kiosk list worker, but for in-store orders, and logs under the
        ''' kiosk-orders type.
        ''' </summary>
        Private Sub DoWork_GetInStoreOrders()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.GetInStoreOrders(m_objInStoreOrdersRec)
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In InStoreOrders List Connect OK To: " & m_objConnectToEcr.IPAddress)
            Else
                EposDatabase.cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGettingKioskOrders, "In InStoreOrders List Connect FAIL To: " & m_objConnectToEcr.IPAddress)
                m_objInStoreOrdersRec.m_bError = True
                m_objInStoreOrdersRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Passes the target terminal record to GetPlayLinkCheckins along with the request record.
        ''' </summary>
        Private Sub DoWork_GetPlayLinkCheckins()
            m_objTCPCLient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
            If m_objTCPCLient.Connect(m_objConnectToEcr, 16000) Then
                m_objTCPCLient.GetPlayLinkCheckins(m_objPlayLinkCheckinRec, m_objConnectToEcr)
            Else
                m_objPlayLinkCheckinRec.m_bError = True
                m_objPlayLinkCheckinRec.m_szError = cUsrTxt.Txt("Failed To Connect To #1", m_objConnectToEcr.FormattedDescriptionWithIP)
            End If
            m_objTCPCLient.Disconnect()
            m_bComplete = True
        End Sub

        ''' <summary>
        ''' Stores the app path and both terminals. It also creates the waiting-list and
        ''' remove-waiting result objects with the target terminal number, because their Start_
        ''' methods do not create them. The other result records are created by their own Start_
        ''' methods.
        ''' </summary>
        Public Sub New(ByVal szAppPath As String, ByVal objThisEcr As cECRRec, ByVal objConnectToEcr As cECRRec)
            m_szAppPath = szAppPath
            m_objThisEcr = objThisEcr
            m_objConnectToEcr = objConnectToEcr
            m_objGetWaitingRec = New EposComms.cTCPClient2.cWaitingListTillRec()
            m_objGetWaitingRec.m_iTerminalNo = objConnectToEcr.EcrNo
            m_objRemoveWaitingRec = New EposComms.cTCPClient2.cRemoveWaitingListResult()
            m_objRemoveWaitingRec.m_iTerminalNo = objConnectToEcr.EcrNo
        End Sub

    End Class


    ''' <summary>
    ''' m_bConnectError is a separate flag from m_bError, so a caller can tell a connection failure
    ''' apart from other errors.
    ''' </summary>
    Public Class GetTracksListResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_arrTracks As Collection
        Public m_bConnectError As Boolean
    End Class

    Public Class cGetReceiptResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_szFileName As String
        ''' <summary>
        ''' Sets both strings to "" so they start as empty text rather than Nothing.
        ''' </summary>
        Public Sub New()
            m_szError = ""
            m_szFileName = ""
        End Sub
    End Class

    ''' <summary>
    ''' Sends one batch of stock deductions to the master terminal on a thread that the caller does
    ''' not wait for. Outcomes are only written to the stock log.
    ''' </summary>
    Public Class DeductStock

        Private m_objData As EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData
        Private m_objThisEcr As cECRRec
        Private m_szAppPath As String

        ''' <summary>
        ''' Shared by all instances, so deductions from different instances run one after another.
        ''' Their order follows lock acquisition, not the order Start was called.
        ''' </summary>
        Private Shared m_objLock As Object = New Object

        Public Sub New(objData As EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData, objThisEcr As cECRRec, ByVal szAppPath As String)
            m_objData = objData
            m_objThisEcr = objThisEcr
            m_szAppPath = szAppPath
        End Sub

        ''' <summary>
        ''' The thread object is not kept, so the caller cannot join it or read its outcome.
        ''' </summary>
        Public Sub Start()
            Dim oMyThread As Thread
            oMyThread = New Thread(AddressOf DoWork)
            oMyThread.Start()
        End Sub

        Private Sub DoWork()
            ' The lock covers connect, send, logging and disconnect, so only one master connection
            ' for deductions is open at a time.
            SyncLock m_objLock

                ' With no data, the thread takes the lock and exits without connecting.
                If m_objData IsNot Nothing Then
                    Dim objTCPClient As EposComms.cTCPClient2

                    objTCPClient = New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
                    ' If this connect fails, nothing is sent and nothing is logged.
                    If objTCPClient.ConnectWithTimeout(cTracking.MasterTerminal, 10, 16000) Then

                        Dim objBalances As ArrayList
                        objBalances = objTCPClient.DeductStockQtyAdvanced(m_objData)
                        ' Logs each returned balance with its error flag, error text and total
                        ' balance.
                        For Each objBal As EposDatabase.cPluStockQtyBalance.cEngine.cBalanceRec In objBalances
                            cLog.Log(m_szAppPath, cLog.eLogType.eStockQty, "DeductThread Result IsError: " & objBal.m_bError & " " & objBal.m_szError & " Bal: " & objBal.TotalBalance)
                        Next
                        ' Disconnect runs only on the path where the connect succeeded.
                        objTCPClient.Disconnect()
                    End If
                End If
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' Signature for connecting to the master terminal. The current clerk is passed ByRef, so the
    ''' callee can replace the caller's clerk record.
    ''' </summary>
    Private Delegate Function DelegateConnectToMasterTerminal(bErrorWhenCantConnect As Boolean,
                                                             bShowAbortButton As Boolean,
                                                             bAllowedToSelectLocalMode As Boolean,
                                                             objBaseForm As frmBase,
                                                             eLog As cLog.eLogType,
                                                             ByRef objCurrentClerk As cClerkRec,
                                                             ByVal objThisEcr As cECRRec,
                                                             ByVal bUnattended As Boolean,
                                                             ByVal szAppPath As String) As EposComms.cTCPClient2

    ''' <summary>
    ''' Signature for a clerk security prompt. The clerk id used comes back through the ByRef
    ''' argument.
    ''' </summary>
    Private Delegate Function DelegateShowClerkSecurity(
        ByVal objBaseForm As System.Windows.Forms.Form,
        ByVal szDialogPrompt As String,
        ByRef lClerkIDUsed As Long,
        ByVal iTimeoutSeconds As Integer,
        ByVal objThisEcr As cECRRec,
        ByVal bUnattended As Boolean) As cClerkSecurityRec


    ''' <summary>
    ''' Signature for a timed message box that returns which popup button was chosen.
    ''' </summary>
    Private Delegate Function DelegateShowMsgBox(ByVal szTitle As String,
                                                 ByVal szMessage As String,
                                                 ByVal iTimeOut As Integer,
                                                 ByVal objBaseForm As Form, ByVal bUnattended As Boolean) As frmPopupBase.eButtonSelected

    ''' <summary>
    ''' Variant of the master connection signature that also takes the journal control ByRef and
    ''' returns nothing.
    ''' </summary>
    Private Delegate Sub DelegateConnectToMasterTerminalWithJournal(ByRef objJournal As CustomControl.CustomJournal,
                                                           ByVal bErrorWhenCantConnect As Boolean,
                                                            ByVal bShowAbortButton As Boolean,
                                                           ByVal bAllowedToSelectLocalMode As Boolean,
                                                             objBaseForm As frmBase,
                                                             ByRef objCurrentClerk As cClerkRec,
                                                            ByVal objThisEcr As cECRRec,
                                                                            ByVal bUnattended As Boolean,
                                                            ByVal szAppPath As String)

    Private m_bDontAllowLocalMode As Boolean = False

    Public Enum eErrorSelection
        eNone
        eShowRemoteLogoff
        eShowUnLockEFT
        eShowLocalMode
        eShowLocalModeAndRetry
    End Enum

    ''' <summary>
    ''' Delegate instances are created per cTracking instance and bound to SafeShowMsgBox and
    ''' ClerkSecurityOverride.
    ''' </summary>
    Private InvokeShowMsgBox As New DelegateShowMsgBox(AddressOf SafeShowMsgBox)

    Private InvokeShowClerkSecurity As New DelegateShowClerkSecurity(AddressOf ClerkSecurityOverride)

End Class
