' Runs one payment-terminal session: it starts and stops a worker thread, closes its TCP
' connections, logs on to the terminal, and walks the operator through on-terminal menus to choose
' an open bill. Bill data flows from the tracking table and each track's serialized transaction
' (GetTracks) into BillItemRec objects. These become menu entries sent as JSON INPUT messages
' (DisplayList), and the operator's choice comes back as a BillRec from SelectTransactionProc.
' Logon state lives in m_szUserID and m_szPassword, and m_bAbortSession lets another caller stop
' the selection loop. GetLastTrans and GetLastTransactionResult recover a transaction outcome when
' the terminal did not answer, by reconnecting and asking for the last transaction for up to 30
' seconds.
Imports PosLink.cVerifoneEngageHosp.cSession
Imports System.Net.Sockets
Imports EposDatabase
Imports EposDatabase.cGlobal
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class cVerifoneEngageHosp

    Partial Public Class cSession

        ''' <summary>
        ''' Clears the running flag first, then aborts the worker thread through
        ''' cUtilities.ThreadAbort. The reference is dropped so a later Start builds a new thread.
        ''' With no thread, only the flag is cleared.
        ''' </summary>
        Public Sub Close()
            m_bSessionRunning = False
            If Not m_objDoWorkThread Is Nothing Then
                EposDatabase.cUtilities.ThreadAbort(m_objDoWorkThread)
                m_objDoWorkThread = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Builds a new thread on DoWork at every call. The running flag is set before
        ''' Thread.Start, so it is already True when DoWork begins. If Start throws, the flag is
        ''' reset and the reference cleared, and the Nothing check below turns that into a False
        ''' return.
        ''' </summary>
        Public Function Start() As Boolean
            m_objDoWorkThread = New System.Threading.Thread(AddressOf DoWork)
            m_objDoWorkThread.Name = "TCPSession Start"
            Try
                m_bSessionRunning = True
                m_objDoWorkThread.Start()
            Catch ex As Exception
                m_bSessionRunning = False
                m_objDoWorkThread = Nothing
            End Try
            If m_objDoWorkThread Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Never returns Nothing: an unset address reads as an empty string, so it can be joined
        ''' into log text and PacketArgs without a null check.
        ''' </summary>
        Public Property ClientIP() As String
            Get
                If m_szClientIP Is Nothing Then
                    Return String.Empty
                Else
                    Return m_szClientIP
                End If
            End Get
            Set(ByVal value As String)
                m_szClientIP = value
            End Set
        End Property

        ''' <summary>
        ''' Only raises a flag and stops nothing directly. SelectTransactionProc tests
        ''' m_bAbortSession at the top of each pass of its loop and returns Nothing when it is set.
        ''' </summary>
        Public Sub Abort()
            cLog.Log(m_szAppPath, m_eLogID, ClientIP & " >> Abort Active Session Was Found << ")
            m_bAbortSession = True
        End Sub

        ''' <summary>
        ''' ByRef so the caller's variable is set to Nothing after closing. A second call on the
        ''' same variable then does nothing.
        ''' </summary>
        Private Sub CloseClient(ByRef objClient As EposComms.cSimpleTCPClient)
            If Not objClient Is Nothing Then
                objClient.Close()
                objClient = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The timeout flag only goes into the log line. The progress client is disconnected and
        ''' released first, then the main client is closed through CloseThisClient.
        ''' </summary>
        Private Sub Close(ByVal bWasTimeOut As Boolean)

            cLog.Log(m_szAppPath, m_eLogID, ClientIP & " CloseConnection: Timeout = " & CStr(bWasTimeOut))

            If Not m_objProgressClient Is Nothing Then
                m_objProgressClient.Disconnect()
                m_objProgressClient = Nothing
            End If

            Call CloseThisClient()
        End Sub

        ''' <summary>
        ''' Each of the three shutdown steps has its own Try with an empty Catch, so a failure in
        ''' one (for example a socket already gone) does not skip the rest. The order is: disconnect
        ''' the underlying socket without allowing reuse, close that socket, then close the client
        ''' object.
        ''' </summary>
        Private Sub CloseThisClient()

            ' Close Client
            If Not m_Client Is Nothing Then
                Try
                    m_Client.Client.Disconnect(False)
                Catch ex As Exception

                End Try

                Try
                    m_Client.Client.Close()
                Catch ex As Exception

                End Try

                Try
                    m_Client.Close()
                Catch ex As Exception

                End Try

                ' Cleared even when every close step failed, so later calls see no client and do
                ' nothing.
                m_Client = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Builds a login record from the stored user ID and password (sent as the PIN) and adds
        ''' three main menu options. It sends the record through SendMessage with a 30 timeout. A
        ''' clean packet is decoded with its CR removed. Any transport error skips decoding and sets
        ''' IsError with the fixed text "Error", so the real error text is not passed on.
        ''' DoLogonProc treats the result as a success only when IsError is False and Code is 0.
        ''' </summary>
        Public Function DoLogonCommand() As cSession.LogonResult
            Dim objDecodedRec As New LogonResult
            Dim objLoginRecord As New cOciusLoginRecord

            objLoginRecord.m_szUserID = m_szUserID
            objLoginRecord.m_szPIN = m_szPassword

            objLoginRecord.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eNewTransaction)
            objLoginRecord.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eSelectBill)
            objLoginRecord.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eLogoff)

            Dim objPacket As EposComms.cSimpleTCPClient.cGetPacketResult = SendMessage(objLoginRecord.SendString, 30)
            If objPacket.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.eNOError Then
                objDecodedRec.Decode(objPacket.DataNoCR)
            Else
                objDecodedRec.IsError = True
                objDecodedRec.Message = "Error"
            End If

            Return objDecodedRec
        End Function

        ''' <summary>
        ''' Sends the fixed request "REQINFO,3" with a 5 timeout. Unlike DoLogonCommand, a transport
        ''' failure carries the transport's own ErrorMessage into the result.
        ''' </summary>
        Public Function DoReqInfoCommand() As REQINFOResult
            Dim objDecodedRec As New REQINFOResult
            Dim objPacket As EposComms.cSimpleTCPClient.cGetPacketResult

            objPacket = SendMessage("REQINFO,3", 5)
            If objPacket.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.eNOError Then
                objDecodedRec.Decode(objPacket.DataNoCR)
            Else
                objDecodedRec.IsError = True
                objDecodedRec.Message = objPacket.ErrorMessage
            End If

            Return objDecodedRec
        End Function

        ''' <summary>
        ''' For a clerk track with a positive offset, the clerk cache supplies the clerk's own
        ''' description. The generic TrackTypeDescription is used when the offset is 0 or less, the
        ''' clerk is not found, or its description is empty. SelectTransactionProc passes offset 0
        ''' to get a type-level label, so that path never reaches the cache.
        ''' </summary>
        Private Function GetTrackDescription(ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long) As String
            Dim szDescription As String = String.Empty

            If eType = cTransaction.eTrackType.eClerk Then
                If lOffset > 0 Then
                    Dim objClerk As New cClerk
                    Dim objClerkRec As cClerkRec

                    objClerkRec = objClerk.FindCache(lOffset)

                    If Not objClerkRec Is Nothing Then
                        szDescription = objClerkRec.Description
                    End If
                End If

                If szDescription.Length = 0 Then
                    szDescription = cTransaction.TrackTypeDescription(eType, lOffset)
                End If
            Else
                szDescription = cTransaction.TrackTypeDescription(eType, lOffset)
            End If

            Return szDescription
        End Function

        ''' <summary>
        ''' Scans tracking rows that are not backup, not training and not on an ECR. For each track
        ''' that passes the filters, it deserializes the track file and builds one BillItemRec,
        ''' holding one bill entry per line that is not cashed off and has a non-zero subtotal. A
        ''' filter of eNone accepts every type. A track with no qualifying lines is left out, so an
        ''' empty list means nothing can be offered.
        ''' </summary>
        Private Function GetTracks(ByVal eCurrentTrackFilter As cTransaction.eTrackType) As ArrayList
            Dim objTracking As New cTrackingMaster
            Dim arrTracks As New ArrayList

            Dim objSimpleBill As cSession.BillItemRec

            Dim objTransaction As cTransaction
            Dim objTransactionItems As cTransactionItems
            Dim bShowTrackType As Boolean = False

            cLog.Log(m_szAppPath, m_eLogID, "In GetTracks OnlyShowTracksWithBillPrinted: " & m_bOnlyShowTracksWithBillPrinted & " ShowClerks: " & m_bShowClerks & " ShowTables: " & m_bShowTables & " ShowTabs: " & m_bShowTabs)


            ' Rows come back ordered by Offset, so the returned list, and the track menu built
            ' from it, keep that order.
            If objTracking.Open("Select * From " & objTracking.TableName & " Where IsBackup=0 And Training=0 And OnEcr=0" & " Order By Offset", False) = True Then
                Do While objTracking.EOF = False

                    Dim objTrackMasterRec As New cTrackMasterRec
                    objTrackMasterRec.InitFromDatabase(objTracking)

                    'First check that the track is not the engineer's track
                    If objTrackMasterRec.IsEngineerTrack = False Then

                        ' Tracks locked for EFT by an ECR, or marked as on an ECR, are logged and
                        ' skipped without opening their file.
                        If objTrackMasterRec.m_iEFTLockedByECR = 0 Then

                            If objTrackMasterRec.m_iOnEcr = 0 Then
                                Dim bAddTrack = False

                                ' With this option on, a track is kept only when its bill-printed
                                ' time has a year after 1900. An unset Date (year 1) therefore
                                ' counts as "no bill printed" and the track is dropped.
                                If m_bOnlyShowTracksWithBillPrinted Then 'Checked safe to customer & displayed on screen. 
                                    If objTrackMasterRec.m_dtTimeBillPrinted.Year > 1900 Then
                                        bAddTrack = True
                                        cLog.Log(m_szAppPath, m_eLogID, "Ignore Track " & objTrackMasterRec.TrackDescription & " As Bill Printed Time is: " & EposDatabase.cUtilities.MakeDateTimeString(objTrackMasterRec.m_dtTimeBillPrinted))
                                    End If
                                Else
                                    bAddTrack = True
                                End If

                                If bAddTrack = True Then
                                    ' eNone means no type filter. Otherwise any other type is
                                    ' dropped: a filter of eTable removes clerk and tab tracks.
                                    If eCurrentTrackFilter <> cTransaction.eTrackType.eNone Then
                                        If eCurrentTrackFilter <> objTrackMasterRec.m_Type Then
                                            bAddTrack = False
                                        End If
                                    End If
                                End If

                                If bAddTrack = True Then
                                    Dim szFileName As String = objTrackMasterRec.GetTrackPath(m_szAppPath)
                                    ' A file that cannot be deserialized returns Nothing. That
                                    ' track is logged and skipped, and the scan goes on.
                                    objTransaction = cTransaction.Deserialize(szFileName, False, Nothing)

                                    If Not objTransaction Is Nothing Then
                                        If objTransaction.ValidEFTTrack(False) = True Then
                                            If objTransaction.TrainingTrack = False Then
                                                ' Reset for every track so an earlier track's result
                                                ' cannot carry over. A type is shown only when its
                                                ' own m_bShow flag is on; with all three flags off,
                                                ' no track is listed.
                                                bShowTrackType = False

                                                If m_bShowClerks = True Then
                                                    If objTrackMasterRec.m_Type = cTransaction.eTrackType.eClerk Then
                                                        If objTrackMasterRec.IsEngineerTrack = False Then

                                                            bShowTrackType = True

                                                        End If
                                                    End If
                                                End If

                                                If m_bShowTables = True Then
                                                    If objTrackMasterRec.m_Type = cTransaction.eTrackType.eTable Then

                                                        bShowTrackType = True

                                                    End If
                                                End If

                                                If m_bShowTabs = True Then
                                                    If objTrackMasterRec.m_Type = cTransaction.eTrackType.eTab Then
                                                        bShowTrackType = True
                                                    End If
                                                End If

                                                If bShowTrackType = True Then
                                                    ' The BillItemRec is created lazily on the first
                                                    ' qualifying line, so only tracks with at least one
                                                    ' open non-zero line reach arrTracks.
                                                    objSimpleBill = Nothing

                                                    For Each objTransactionItems In objTransaction.Transactions.Items()

                                                        If objTransactionItems.CashedOff = False Then
                                                            If objTransactionItems.SubTotal <> 0 Then
                                                                If objSimpleBill Is Nothing Then
                                                                    objSimpleBill = New cSession.BillItemRec
                                                                    objSimpleBill.FileName = szFileName
                                                                    objSimpleBill.TrackType = objTrackMasterRec.m_Type
                                                                    objSimpleBill.ID = objTrackMasterRec.m_lID
                                                                    objSimpleBill.TrackDescription = GetTrackDescription(objTrackMasterRec.m_Type, objTrackMasterRec.m_Offset)
                                                                End If

                                                                ' TransactionPos is pointed at the current line
                                                                ' before the event, so the OnPrepareSubTotal
                                                                ' handlers work on that line. RaiseEvent runs the
                                                                ' handlers synchronously, and the subtotal is read
                                                                ' back from m_dSubTotal. With no handler attached,
                                                                ' the bill is added with the starting value 0D.
                                                                ' After the loop, TransactionPos is left at the last
                                                                ' line that qualified.
                                                                objTransaction.TransactionPos = objTransactionItems.TransPos

                                                                Dim objPacketArgs As New cSession.PacketArgs
                                                                objPacketArgs.m_objTransaction = objTransaction
                                                                objPacketArgs.m_objTrackRec = objTrackMasterRec
                                                                objPacketArgs.m_szClientIP = ClientIP
                                                                objPacketArgs.m_dSubTotal = 0D
                                                                objPacketArgs.m_bAfterContinue = False

                                                                RaiseEvent OnPrepareSubTotal(Me, objPacketArgs)

                                                                objSimpleBill.AddBill(objTransactionItems.TransPos, objPacketArgs.m_dSubTotal, objTransactionItems.TrackName, objTransaction.RefundFlags.IsRefund)
                                                            End If
                                                        End If
                                                    Next

                                                    If Not objSimpleBill Is Nothing Then
                                                        arrTracks.Add(objSimpleBill)
                                                    End If

                                                End If
                                            Else
                                                cLog.Log(m_szAppPath, m_eLogID, "Ignore Track " & objTrackMasterRec.TrackDescription & " Training")
                                            End If
                                        Else
                                            cLog.Log(m_szAppPath, m_eLogID, "Ignore Track " & objTrackMasterRec.TrackDescription & " Invalid")
                                        End If
                                    Else
                                        cLog.Log(m_szAppPath, m_eLogID, " DoGetBillList Failed to deserialize in GETBILLLIST " & objTrackMasterRec.GetTrackPath(m_szAppPath))
                                    End If
                                End If
                            Else
                                cLog.Log(m_szAppPath, m_eLogID, "Ignore Track " & objTrackMasterRec.TrackDescription & " Locked On ECR: " & CStr(objTrackMasterRec.m_iOnEcr))
                            End If
                        Else
                            cLog.Log(m_szAppPath, m_eLogID, "Ignore Track " & objTrackMasterRec.TrackDescription & " EFT Locked On ECR: " & CStr(objTrackMasterRec.m_iEFTLockedByECR))
                        End If

                    End If

                    objTracking.MoveNext()
                Loop
            Else
                cLog.Log(m_szAppPath, m_eLogID, " Failed to Open Tracking Table: " & objTracking.GetLastError.Description)
            End If

            ' Runs whether or not Open succeeded, so the table is always closed before returning.
            objTracking.Close()

            Return arrTracks
        End Function

        ''' <summary>
        ''' Sends a text INPUT request with a 60 timeout; iMaxInputTime goes inside the message and
        ''' is separate from that send timeout. The result has three outcomes: an error (with the
        ''' connect-error flag copied), a cancel, or the response string in m_szValue.
        ''' </summary>
        Private Function DisplayInput(ByVal szTitle As String, ByVal iMaxInputTime As Integer) As DisplayInputResult
            Dim objResponse As New DisplayInputResult
            Dim objInputMessage As New cVerifoneInputMessage(szTitle, iMaxInputTime)

            Dim objNpasResponse As cSession.NpasResponse

            objNpasResponse = SendNpasMessage2("INPUT", objInputMessage.JSONString, 60)

            If objNpasResponse.m_bError = False Then
                If objNpasResponse.m_objResponseRec.IsCancel = True Then
                    objResponse.m_bIsCancel = True
                Else
                    objResponse.m_szValue = objNpasResponse.m_objResponseRec.ResponseString
                End If
            Else
                objResponse.m_bError = True
                objResponse.m_szError = objNpasResponse.m_szError
                objResponse.m_bConnectError = objNpasResponse.m_bConnectError
            End If

            Return objResponse
        End Function

        ''' <summary>
        ''' Same flow as DisplayInput, but the message asks for decimal input, and the reply's
        ''' ResponseDecimal is converted with CDec into m_dValue.
        ''' </summary>
        Private Function DisplayInputDecimal(ByVal szTitle As String, ByVal iMaxInputTime As Integer) As DisplayInputDecimalResult
            Dim objResponse As New DisplayInputDecimalResult

            Dim objVerifoneInputMessage As cVerifoneInputMessage
            Dim objNpasResponse As cSession.NpasResponse

            objVerifoneInputMessage = New cVerifoneInputMessage(szTitle, eInputCommand.eDecimalString, iMaxInputTime)

            objNpasResponse = SendNpasMessage2("INPUT", objVerifoneInputMessage.JSONString, 60)

            If objNpasResponse.m_bError = False Then
                If objNpasResponse.m_objResponseRec.IsCancel = True Then
                    objResponse.m_bIsCancel = True
                Else
                    objResponse.m_dValue = CDec(objNpasResponse.m_objResponseRec.ResponseDecimal)
                End If
            Else
                objResponse.m_bConnectError = objNpasResponse.m_bConnectError
                objResponse.m_bError = True
                objResponse.m_szError = objNpasResponse.m_szError
            End If

            Return objResponse
        End Function

        ''' <summary>
        ''' Each entry's text and item data are added to the message. The terminal's menu reply is
        ''' mapped back through GetMenuOption to the original item data, so callers get back their
        ''' own objects (a track type, a BillItemRec or a BillRec). The wait time comes from
        ''' MaxInputTime. A reply that matches no entry is reported as "Menu Item Not Found".
        ''' </summary>
        Private Function DisplayList(ByVal szTitle As String, ByVal arrMenuEntrys As ArrayList) As DisplayListResult
            Dim objResponse As New DisplayListResult

            Dim objVerifoneInputMessage As New cVerifoneInputMessage(szTitle, MaxInputTime)

            Dim objNpasResponse As cSession.NpasResponse

            Dim objMenuOption As cVerifoneInputMessage.MenuEntryOption

            For Each objMenuOption In arrMenuEntrys
                objVerifoneInputMessage.AddMenuEntry(objMenuOption.m_szText, objMenuOption.m_objItemData)
            Next

            objNpasResponse = SendNpasMessage2("INPUT", objVerifoneInputMessage.JSONString, 60)

            If objNpasResponse.m_bError = True Then
                objResponse.m_bError = True
                objResponse.m_szError = objNpasResponse.m_szError
                objResponse.m_bConnectError = objNpasResponse.m_bConnectError

            Else
                If objNpasResponse.m_objResponseRec.IsCancel = True Then
                    objResponse.m_bIsCancel = True

                Else
                    Dim objMenuOptionMatch As cVerifoneInputMessage.MenuEntryOption

                    objMenuOptionMatch = objVerifoneInputMessage.GetMenuOption(objNpasResponse.m_objResponseRec.MenuResponse)

                    If Not objMenuOptionMatch Is Nothing Then

                        objResponse.m_objSelected = objMenuOptionMatch.m_objItemData
                    Else
                        objResponse.m_bError = True
                        objResponse.m_szError = "Menu Item Not Found"
                    End If
                End If
            End If

            Return objResponse
        End Function

        ''' <summary>
        ''' Runs a three-step on-terminal choice: track type, then track, then bill. It returns the
        ''' chosen BillRec, or Nothing on abort, cancel, display error or when no tracks are
        ''' available. The While loop ends only through a Return. A cancelled bill menu, or a track
        ''' with no bills, falls through and restarts from the type step with a fresh read of the
        ''' table.
        ''' </summary>
        Private Function SelectTransactionProc() As cSession.BillItemRec.BillRec
            Dim bContinue As Boolean = True

            Dim objSimpleBillItem As cSession.BillItemRec.BillRec = Nothing


            While bContinue = True
                If m_bAbortSession = True Then
                    Return Nothing
                End If

                Dim arrTracks As ArrayList
                Dim eCurrentTrackFilter As cTransaction.eTrackType = cTransaction.eTrackType.eNone

                arrTracks = GetTracks(eCurrentTrackFilter)

                ' The SortedList keyed by track type keeps one entry per type, in ascending key
                ' order. The type menu therefore has a stable order whatever the order of the
                ' tracks.
                Dim arrTrackTypes As New SortedList

                If arrTracks.Count > 0 Then
                    For Each objSimpleBill As cSession.BillItemRec In arrTracks
                        If arrTrackTypes.ContainsKey(objSimpleBill.TrackType) = False Then
                            arrTrackTypes.Add(objSimpleBill.TrackType, GetTrackDescription(objSimpleBill.TrackType, 0))
                        End If
                    Next
                End If

                If arrTrackTypes.Keys.Count > 0 Then
                    Dim eTrackType As cTransaction.eTrackType = cTransaction.eTrackType.eNone

                    ' A single type is taken without showing a menu; the loop only reads that one
                    ' key. For example, if only table tracks exist, eTrackType becomes eTable
                    ' directly.
                    If arrTrackTypes.Keys.Count = 1 Then
                        For Each objEnum As DictionaryEntry In arrTrackTypes
                            eTrackType = CType(objEnum.Key, cTransaction.eTrackType)
                        Next

                    Else
                        Dim arrDisplayList As New ArrayList

                        For Each objEnum As DictionaryEntry In arrTrackTypes
                            arrDisplayList.Add(New cVerifoneInputMessage.MenuEntryOption(CStr(objEnum.Value), objEnum.Key))
                        Next

                        Dim objDisplayListResult As DisplayListResult = DisplayList("Select Type", arrDisplayList)

                        ' m_objSelected is Nothing for a cancel and for an error alike, and both
                        ' end the selection.
                        If Not objDisplayListResult.m_objSelected Is Nothing Then
                            eTrackType = CType(objDisplayListResult.m_objSelected, cTransaction.eTrackType)

                        Else
                            Return Nothing
                        End If
                    End If

                    If eTrackType <> cTransaction.eTrackType.eNone Then
                        ' Tracks are read again with the chosen type as the filter, so the list
                        ' reflects the table now. It can be empty if bills changed since the first
                        ' read, and then the error is shown.
                        arrTracks = GetTracks(eTrackType)

                        If arrTracks.Count > 0 Then
                            Dim arrDisplayList As New ArrayList

                            For Each objSimpleBill As cSession.BillItemRec In arrTracks
                                arrDisplayList.Add(New cVerifoneInputMessage.MenuEntryOption(objSimpleBill.TrackDescription, objSimpleBill))

                            Next

                            Dim objDisplayListResult As DisplayListResult = DisplayList("Select Transaction", arrDisplayList)

                            Dim objSimpleBillTrans As cSession.BillItemRec = objDisplayListResult.m_objSelected ' Cast

                            If Not objSimpleBillTrans Is Nothing Then
                                If objSimpleBillTrans.m_arrBills.Count > 0 Then
                                    ' One bill is taken directly. Several bills are offered as a
                                    ' "Select Bill" menu using each BillRec's DisplayText. The
                                    ' loop variable reuses objSimpleBillItem, so it holds the last
                                    ' bill until the selection below overwrites it.
                                    If objSimpleBillTrans.m_arrBills.Count = 1 Then
                                        objSimpleBillItem = objSimpleBillTrans.m_arrBills(0) ' Cast

                                    Else
                                        Dim arrDisplayBills As New ArrayList

                                        For Each objSimpleBillItem In objSimpleBillTrans.m_arrBills
                                            arrDisplayBills.Add(New cVerifoneInputMessage.MenuEntryOption(objSimpleBillItem.DisplayText, objSimpleBillItem))
                                        Next

                                        objDisplayListResult = DisplayList("Select Bill", arrDisplayBills)
                                        ' Only an error returns here. A cancel leaves
                                        ' m_objSelected as Nothing, so the check below fails and
                                        ' the loop starts over from the type step.
                                        If objDisplayListResult.m_bError = True Then
                                            Return Nothing
                                        Else
                                            objSimpleBillItem = objDisplayListResult.m_objSelected
                                        End If

                                    End If

                                    If Not objSimpleBillItem Is Nothing Then
                                        Return objSimpleBillItem
                                    End If

                                End If
                            Else
                                Return Nothing
                            End If
                        Else
                            DisplayError("Error", "No Transactions Available")
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If
                Else
                    DisplayError("Error", "No Transactions Available")
                    Return Nothing
                End If
            End While

            Return Nothing
        End Function

        ''' <summary>
        ''' Sends a DISPLAY message with the error qualifier: two lines (title, then text), a
        ''' minimum display time of 3 and a send timeout of 10. It uses SendNpasMessage, not
        ''' SendNpasMessage2. The reply is returned so DoLogonProc can stop when the display itself
        ''' fails.
        ''' </summary>
        Private Function DisplayError(ByVal szTitle As String, ByVal szError As String) As cSession.NpasResponse

            Dim objVerifoneDisplayMessage As New cVerifoneDisplayMessage(3, cVerifoneEngageHosp.DisplayOutput.eInfoQualify.ErrorMsg)
            objVerifoneDisplayMessage.MinimumDisplayTime = 3 'as page 124 of spec

            objVerifoneDisplayMessage.AddMessage(szTitle)
            objVerifoneDisplayMessage.AddMessage(szError)

            Return SendNpasMessage("DISPLAY", objVerifoneDisplayMessage.JSONString, 10)

        End Function

        ''' <summary>
        ''' Same as DisplayError but with the Status qualifier. The szError parameter simply carries
        ''' the second line.
        ''' </summary>
        Private Function DisplayInfo(ByVal szTitle As String, ByVal szError As String) As cSession.NpasResponse

            Dim objVerifoneDisplayMessage As New cVerifoneDisplayMessage(3, cVerifoneEngageHosp.DisplayOutput.eInfoQualify.Status)
            objVerifoneDisplayMessage.MinimumDisplayTime = 3 'as page 124 of spec

            objVerifoneDisplayMessage.AddMessage(szTitle)
            objVerifoneDisplayMessage.AddMessage(szError)

            Return SendNpasMessage("DISPLAY", objVerifoneDisplayMessage.JSONString, 10)

        End Function

        ''' <summary>
        ''' Sends the fixed request "O,0" with a 30 timeout and decodes the reply into a
        ''' LogonResult. Transport errors get the same fixed "Error" text as DoLogonCommand.
        ''' </summary>
        Private Function DoLogoffProc() As cSession.LogonResult
            Dim objLogon As New cSession.LogonResult
            Dim objPacket As EposComms.cSimpleTCPClient.cGetPacketResult

            objPacket = SendMessage("O,0", 30)
            If objPacket.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.eNOError Then
                objLogon.Decode(objPacket.DataNoCR)
            Else
                objLogon.IsError = True
                objLogon.Message = "Error"
            End If

            Return objLogon
        End Function

        ''' <summary>
        ''' Shows "Not Logged In" first. If that display fails, the error is returned and nothing is
        ''' prompted. Credentials from the device record replace the stored ones when a record
        ''' exists. A value that is still empty is asked for on the terminal, and a cancel at either
        ''' prompt sets m_bCancel and skips the logon. The result is logged on only when the logon
        ''' command comes back without a transport error and with Code 0.
        ''' </summary>
        Private Function DoLogonProc() As cSession.DoLogonResult
            Dim objResponse As New cSession.DoLogonResult

            Dim objNpasResponse As cSession.NpasResponse

            objNpasResponse = DisplayError("Not Logged In", "Not Logged In")

            If objNpasResponse.m_bError = False Then
                ' The device record's values are copied even when empty; empty values then cause
                ' the prompts below.
                If Not m_objEFTDeviceRec Is Nothing Then
                    m_szUserID = m_objEFTDeviceRec.UserID
                    m_szPassword = m_objEFTDeviceRec.PIN
                End If

                If m_szUserID.Length = 0 Then

                    Dim objDisplayInputResult As cSession.DisplayInputResult = DisplayInput("Enter User ID", MaxInputTime)

                    If objDisplayInputResult.m_bError = False Then
                        If objDisplayInputResult.m_bIsCancel = False Then
                            m_szUserID = objDisplayInputResult.m_szValue
                        Else
                            objResponse.m_bCancel = True
                        End If
                    Else
                        objResponse.m_bError = True
                        objResponse.m_szError = objDisplayInputResult.m_szError
                    End If
                End If

                If objResponse.m_bCancel = False Then
                    If objNpasResponse.m_bError = False Then


                        If m_szPassword.Length = 0 Then
                            Dim objDisplayInputResult As cSession.DisplayInputResult = DisplayInput("Enter Password", MaxInputTime)

                            If objDisplayInputResult.m_bError = False Then
                                If objDisplayInputResult.m_bIsCancel = False Then
                                    m_szPassword = objDisplayInputResult.m_szValue
                                Else
                                    objResponse.m_bCancel = True
                                End If
                            Else
                                objResponse.m_bError = True
                                objResponse.m_szError = objDisplayInputResult.m_szError
                            End If
                        End If
                    End If

                    If objResponse.m_bCancel = False Then
                        If objNpasResponse.m_bError = False Then
                            ' The logon command is sent only when both user ID and password are
                            ' non-empty. Otherwise the result is "Invalid UserName/Password".
                            If m_szUserID.Length > 0 And m_szPassword.Length > 0 Then

                                Dim objLogonResult As cSession.LogonResult = DoLogonCommand()

                                If objLogonResult.IsError = False Then
                                    ' Code 0 is the only success. Any other code passes the
                                    ' terminal's message text through as the error.
                                    If objLogonResult.Code = 0 Then
                                        objResponse.m_bLoggedon = True
                                    Else
                                        objResponse.m_bError = True
                                        objResponse.m_szError = objLogonResult.Message
                                    End If
                                Else
                                    objResponse.m_bError = True
                                    objResponse.m_szError = objLogonResult.Message
                                End If

                            Else
                                objResponse.m_bError = True
                                objResponse.m_szError = "Invalid UserName/Password"
                            End If
                        Else
                            objResponse.m_bError = True
                            objResponse.m_szError = objNpasResponse.m_szError
                        End If
                    End If
                End If
            Else
                objResponse.m_bError = True
                objResponse.m_szError = objNpasResponse.m_szError
            End If

            Return objResponse
        End Function

        ''' <summary>
        ''' Until 30 seconds after entry, each attempt opens a fresh connection through
        ''' ConnectSocket and sends the record's LastTransactionString ended by CRLF. It then waits
        ''' for one packet and decodes the reply into objTRecordNew. A failed connect, send or
        ''' receive is logged and retried at once, with no pause between attempts. Nothing is
        ''' returned once the deadline passes.
        ''' </summary>
        Private Function GetLastTrans(ByVal objTRecord As cOciusTRecord) As cOciusTRecord
            Dim dtTimeOut As Date = Date.Now.AddSeconds(30)

            Dim objTRecordNew As New cOciusTRecord

            objTRecordNew = objTRecord

            While Date.Now < dtTimeOut
                Dim objClient As New EposComms.cSimpleTCPClient

                Dim objConnect As EposComms.cSimpleTCPClient.ConnectResult = ConnectSocket(objClient)

                If objConnect.m_bError = False Then
                    If objClient.Send(objTRecordNew.LastTransactionString & vbCrLf) > 0 Then
                        Dim objPacket As EposComms.cSimpleTCPClient.cGetPacketResult

                        objPacket = objClient.GetPacket(10, 0, 10)
                        If objPacket.m_eErrorCode = EposComms.cSimpleTCPClient.eErrorCode.eNOError Then
                            cLog.Log(m_szAppPath, m_eLogID, "GOT Last Transaction T Record: " & objPacket.DataNoCR)

                            objTRecordNew.DecodeReply(objPacket.DataNoCR)

                            ' A reply with TransactionResult -90 is not accepted and another
                            ' attempt follows. Any other value returns at once, after the
                            ' connection is closed.
                            If objTRecordNew.TransactionResult <> -90 Then
                                CloseClient(objClient)
                                Return objTRecordNew
                            End If
                        Else
                            cLog.Log(m_szAppPath, m_eLogID, "Failed To Receive GetLastTransaction " & objPacket.m_eErrorCode)
                        End If
                    Else
                        cLog.Log(m_szAppPath, m_eLogID, "Failed To Send For GetLastTransaction To IP: " & m_szClientIP)

                    End If
                Else
                    cLog.Log(m_szAppPath, m_eLogID, "Failed To Connect For GetLastTransaction To IP: " & m_szClientIP)
                End If

                CloseClient(objClient)
            End While

            Return Nothing

        End Function

        ''' <summary>
        ''' Used after a T record got no reply. It updates objResult and calls HandleTRecData only
        ''' when the last transaction is a terminate record that is not suspect, has an OK result
        ''' and matches the original value. Every other outcome is only logged, leaving objResult
        ''' and bContineTrans as the caller passed them.
        ''' </summary>
        Private Sub GetLastTransactionResult(ByVal objTRecord As cOciusTRecord, ByRef objResult As cChipPinResult, ByRef bContineTrans As Boolean)
            cLog.Log(m_szAppPath, m_eLogID, "T Record TimeOut No Reply from T Record From WIFI PED")

            Dim objTRecordLast As cOciusTRecord = GetLastTrans(objTRecord)

            If Not objTRecordLast Is Nothing Then

                If objTRecordLast.IsTerminate = True Then
                    ' Set before the remaining checks, so the record is marked final even if a
                    ' later check rejects it.
                    objTRecordLast.GotFinalResult = True

                    If objTRecordLast.SuspectTRecordResponse = False Then
                        If objTRecordLast.OKTransactionResult = True Then
                            cLog.Log(m_szAppPath, m_eLogID, "Handle Last Trans Response")

                            ' Both sides are compared as numbers after CDbl. For example, an
                            ' original value of 12.50 accepts a last sale value of 12.50, while
                            ' 10.00 is logged as a mismatch and ignored.
                            If CDbl(objTRecordLast.SaleOnlyValue) = objTRecord.TransactionValue Then
                                objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                objResult.ErrorText = String.Empty

                                HandleTRecData(objTRecordLast, objResult, bContineTrans)
                            Else
                                cLog.Log(m_szAppPath, m_eLogID, "GetLastTransaction Value Mis Match " & CStr(objTRecordLast.SaleOnlyValue) & " <> " & CStr(objTRecord.TransactionValue))
                            End If
                        Else
                            cLog.Log(m_szAppPath, m_eLogID, "GetLastTransaction Not OKResult")
                        End If
                    Else
                        cLog.Log(m_szAppPath, m_eLogID, "GetLastTransaction SuspectTRecordResponse")

                    End If
                Else
                    cLog.Log(m_szAppPath, m_eLogID, "GetLastTransaction IsTerminate")
                End If
            Else
                cLog.Log(m_szAppPath, m_eLogID, "GetLastTransaction NULL")
            End If

        End Sub

    End Class
End Class
