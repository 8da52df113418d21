' Finds the master terminal, connects to its job server, forwards tracks saved while it was
' off-line, and removes finished or abandoned tracks either from the local tracking table or
' through the master. ConnectToTrackMaster writes its outcome into m_eTrackMasterResult
' (connection, result code, error text). Callers read that outcome next and call Disconnect when
' done. The shared m_bMasterOffLine flag records the last connection outcome across instances, so
' the first success after a failure is logged and reported as the master coming back on line.
Imports EposDatabase
Imports EposComms.cTCPClient2

Partial Public Class cTracking

    ''' <summary>Lock kinds a track can be held by.</summary>
    Public Class Enums
        ''' <summary>
        ''' MoveTrack passes OpenTrack to TrackLockedToClerk when checking whether the clerk holds
        ''' the track.
        ''' </summary>
        Public Enum LockTypes
            OpenTrack
        End Enum
    End Class

    ''' <summary>The track master was last found off-line (shared by every instance).</summary>
    Private Shared m_bMasterOffLine As Boolean = False

#Region "Master terminal"
    ''' <summary>
    ''' The master terminal (filled into objMasterTerminal) is the one the IRC network marks as
    ''' master; this terminal when it is the master itself or none is marked.
    ''' </summary>
    Private Shared Sub InitMasterTerminal(ByVal objThisEcr As cECRRec, ByVal objMasterTerminal As cECRRec)
        ' Without this terminal there is no location to search, so objMasterTerminal is left as it
        ' was.
        If objThisEcr Is Nothing Then Exit Sub
        Dim objMaster As cECRRec = New cIRCFile().FindMasterTerminal(objThisEcr.EcrLocation)
        ' A marked master found at this terminal's location wins. When none is found and this
        ' terminal is not a master, objMasterTerminal is left untouched.
        If objMaster IsNot Nothing Then
            objMasterTerminal.InitFromEcrRec(objMaster)
        ElseIf objThisEcr.IsMaster Then
            objMasterTerminal.InitFromEcrRec(objThisEcr)
        End If
    End Sub

    ''' <summary>
    ''' Connects to the track master's job server, trying twice when bRetry. When it can't be
    ''' reached the result is local mode if bAllowedLocal (asking the user first when
    ''' bAskLocalMode and someone is there), else abort; TcpTrackMaster is then Nothing.
    ''' </summary>
    Private Sub ConnectToTrackMaster(ByVal bAskLocalMode As Boolean, ByVal bRetry As Boolean, ByVal bAllowedLocal As Boolean, ByVal objBaseForm As Form,
                                     ByVal eLogType As cLog.eLogType, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                                     ByVal bUnattended As Boolean, ByVal szAppPath As String)
        ' Any earlier connection is dropped and the per-call fields are cleared, so error text or
        ' a recovery flag from a previous call is never reported again.
        Disconnect()
        m_eTrackMasterResult.ErrorDescription = String.Empty
        m_eTrackMasterResult.MasterCameBackOnLine = False
        Dim objMaster As cECRRec = MasterTerminal
        m_eTrackMasterResult.MasterECRUsed = objMaster.EcrNo
        m_eTrackMasterResult.IPUsed = objMaster.IPAddress

        ' An EcrNo of 0 or less means no master is known, so no connection is tried and the error
        ' is "No Master Terminal".
        If objMaster.EcrNo > 0 Then
            ' Two attempts with bRetry, else one, each with a fresh client.
            For iTry As Integer = 1 To If(bRetry, 2, 1)
                Dim objClient As New EposComms.cTCPClient2(szAppPath, objThisEcr)
                If objClient.Connect(objMaster) Then
                    m_eTrackMasterResult.TcpTrackMaster = objClient
                    m_eTrackMasterResult.Result = eTrackMasterResponse.eSucess
                    ' This is True only on the first success after a failure. For example, a
                    ' failed call then a good one gives True, and a further good call gives False.
                    m_eTrackMasterResult.MasterCameBackOnLine = m_bMasterOffLine
                    If m_bMasterOffLine Then cLog.Log(szAppPath, eLogType, "Track Master " & objMaster.EcrNo & " Back On Line")
                    m_bMasterOffLine = False
                    Exit Sub
                End If
                ' The failed client is closed before the next attempt or before giving up.
                objClient.Disconnect()
            Next
            m_eTrackMasterResult.ErrorDescription = cUsrTxt.Txt("Master Terminal OFF-LINE") & ": " & objMaster.EcrNo & " " & objMaster.IPAddress
        Else
            m_eTrackMasterResult.ErrorDescription = cUsrTxt.Txt("No Master Terminal")
        End If

        ' Both failure paths reach this point. Setting the flag makes the next successful
        ' connection log "Back On Line".
        m_bMasterOffLine = True
        cLog.Log(szAppPath, eLogType, "ConnectToTrackMaster: " & m_eTrackMasterResult.ErrorDescription)
        m_eTrackMasterResult.Result = eTrackMasterResponse.eAbort
        ' The result stays eAbort unless local mode is allowed both by the caller and by
        ' DontAllowLocalMode. When the user is asked, only the first button gives local mode. With
        ' bUnattended, or without bAskLocalMode, local mode is chosen without asking.
        If bAllowedLocal AndAlso Not DontAllowLocalMode Then
            If bAskLocalMode AndAlso Not bUnattended Then
                If SafeShowMsgBox(cUsrTxt.Txt("Tracking"), m_eTrackMasterResult.ErrorDescription & vbCrLf & cUsrTxt.Txt("Use Local Mode?"),
                                  cGlobalOptions.GetOption.DialogTimeoutSeconds, objBaseForm, bUnattended) = frmPopupBase.eButtonSelected.eButton1 Then
                    m_eTrackMasterResult.Result = eTrackMasterResponse.eLocalMode
                End If
            Else
                m_eTrackMasterResult.Result = eTrackMasterResponse.eLocalMode
            End If
        End If
    End Sub

    ''' <summary>As ConnectToTrackMaster, telling the journal while it connects and when it fails.</summary>
    Private Sub ConnectToTrackMasterWithJournal(ByVal objJournal As CustomControl.CustomJournal, ByVal bAskLocalMode As Boolean, ByVal bRetry As Boolean,
                                                ByVal bAllowedLocal As Boolean, ByVal objBaseForm As Form, ByRef objCurrentClerk As cClerkRec,
                                                ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String)
        SetJournalMessage(objJournal, "Connecting To Master Terminal", False, bUnattended)
        ConnectToTrackMaster(bAskLocalMode, bRetry, bAllowedLocal, objBaseForm, cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
        ' The message follows the connection, not Result, so local mode still shows OFF-LINE.
        If m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            SetJournalMessage(objJournal, "Master Terminal OFF-LINE", True, bUnattended)
        Else
            SetJournalMessage(objJournal, String.Empty, False, bUnattended)
        End If
    End Sub
#End Region

#Region "Failed track comms"
    ''' <summary>
    ''' Sends the tracks kept in FailedTrackComms while the master was off-line to the connected
    ''' master, each file deleted once the master has it.
    ''' </summary>
    Private Sub SendFailedTrackComms(ByVal lblStatus As Label, ByVal eLogType As cLog.eLogType)
        ' Callers must connect first. Without a connection nothing is sent and the count is left
        ' as it is.
        If m_eTrackMasterResult.TcpTrackMaster Is Nothing Then Exit Sub
        ' Callers are serialized on this lock so two of them cannot send the same file.
        SyncLock m_objSendFailedTrackCommsLock
            ' The folder comes from gblOptions.szAppPath, whereas SendAnyFailedTrackFiles checks
            ' the folder under its szAppPath parameter.
            Dim szFolder As String = gblOptions.szAppPath & "FailedTrackComms\"
            If Not IO.Directory.Exists(szFolder) Then
                gblOptions.lFailedTrackCommsCount = 0
                Exit Sub
            End If
            Dim arrFiles() As String = IO.Directory.GetFiles(szFolder)
            ' Sorting by name gives a fixed send order between runs.
            Array.Sort(arrFiles)
            For Each szFile As String In arrFiles
                If lblStatus IsNot Nothing Then UpdateControlText(lblStatus, cUsrTxt.Txt("Sending") & " " & IO.Path.GetFileName(szFile))
                If m_eTrackMasterResult.TcpTrackMaster.SendBackupTrack(szFile) Then
                    cUtilities.DeleteFile(szFile)
                    cLog.Log(gblOptions.szAppPath, eLogType, "Failed Track Sent: " & szFile)
                Else
                    cLog.Log(gblOptions.szAppPath, eLogType, "Failed Track Not Sent: " & szFile)
                    ' Sending stops at the first refusal, so no later file overtakes it. Unsent
                    ' files stay for the next call.
                    Exit For
                End If
            Next
            ' The count is taken from what is left on disk. For example, with 5 files where the
            ' third is refused, 2 are sent and the count becomes 3.
            gblOptions.lFailedTrackCommsCount = IO.Directory.GetFiles(szFolder).Length
        End SyncLock
    End Sub

    ''' <summary>Sends any failed track files, connecting to the master for it.</summary>
    Public Sub SendAnyFailedTrackFiles(ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String)
        ' A master holds tracks itself, so there is nothing to forward.
        If objThisEcr Is Nothing OrElse objThisEcr.IsMaster Then Exit Sub
        Dim szFolder As String = szAppPath & "FailedTrackComms\"
        ' This avoids a network connection when nothing is waiting.
        If Not IO.Directory.Exists(szFolder) OrElse IO.Directory.GetFiles(szFolder).Length = 0 Then Exit Sub
        ' Local mode is not allowed and no prompt is shown. On failure SendFailedTrackComms
        ' returns at once because there is no connection.
        ConnectToTrackMaster(False, False, False, Nothing, cLog.eLogType.Tracking, Nothing, objThisEcr, bUnattended, szAppPath)
        SendFailedTrackComms(Nothing, cLog.eLogType.Tracking)
        Disconnect()
    End Sub
#End Region

#Region "Removing tracks"
    ''' <summary>Whether the track is held by this terminal rather than by the master.</summary>
    Private Function HeldLocally(ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec) As Boolean
        ' For example, LocalMode True with CreatedOnMasterTerminal 0 is held here, while
        ' CreatedOnMasterTerminal 3 goes to the master. On a master every track is local.
        Return objThisEcr.IsMaster OrElse (objTrans.LocalMode AndAlso objTrans.CreatedOnMasterTerminal < 1)
    End Function

    ''' <summary>
    ''' Drops a track without storing its sale (szFrom says why, for the log): from the local
    ''' tracking table when it is held here, else from the master.
    ''' </summary>
    Public Function DeleteTrack(ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec, ByRef objCurrentClerk As cClerkRec, ByVal szFrom As String) As cTrackingMaster.cDeleteTrackResult
        Dim objRes As New cTrackingMaster.cDeleteTrackResult
        If HeldLocally(objTrans, objThisEcr) Then
            objRes = New cTrackingMaster().DeleteTrack(objTrans, gblOptions.szAppPath, cTrackingMaster.eNumTrackingType.ePosLinkTrack, szFrom)
        Else
            ' The call retries but allows no local mode, and passes unattended as True so no
            ' dialog appears.
            ConnectToTrackMaster(False, True, False, Nothing, cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, True, gblOptions.szAppPath)
            If m_eTrackMasterResult.TcpTrackMaster IsNot Nothing Then
                ' Compared with RemoveTrack, this call passes True where RemoveTrack passes False,
                ' with a total of 0 and no pay-at-table reference, since no sale is stored.
                objRes.m_bOK = m_eTrackMasterResult.TcpTrackMaster.RemoveTrackFromMaster(objTrans.TransactionGUID, True, objTrans.LocalMode, 0, String.Empty, True, objTrans.TrackType, objTrans.Offset)
            End If
            ' When the connection worked but the master refused, ErrorDescription was reset on
            ' connect, so the error text is empty.
            If Not objRes.m_bOK Then objRes.m_szError = m_eTrackMasterResult.ErrorDescription
            Disconnect()
        End If
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Tracking, "DeleteTrack " & objTrans.TransactionGUID & " From: " & szFrom & " OK: " & objRes.m_bOK)
        Return objRes
    End Function

    ''' <summary>
    ''' Closes a finished track: its sales are written, then it is removed from the local tracking
    ''' table or from the master.
    ''' </summary>
    Public Function RemoveTrack(ByRef objTrans As cTransaction, ByVal bLogoffClerk As Boolean, ByVal lTransactionNo As Long, ByRef objCurrentClerk As cClerkRec,
                                ByVal bFinal As Boolean, ByVal lFinalMedia As Long, ByVal bUserPressedMedia As Boolean, ByVal objJournal As CustomControl.CustomJournal,
                                ByVal objBillLodge As cBillLodgeProcess, ByRef objPosError As cPosError, ByVal objThisEcr As cECRRec,
                                ByVal objPepperNotifications As cTabNotifications, ByVal szAppPath As String, ByVal bUnattended As Boolean,
                                ByVal iSessionNo As Integer) As cStoreTrackResult
        Dim objRes As New cStoreTrackResult
        If objTrans Is Nothing Then
            objRes.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
            objRes.m_szError = cUsrTxt.NoTransaction
            Return objRes
        End If

        ' Sales are written before removal is tried, so they stay written even if removal fails.
        ' Their outcome is returned separately in m_objWriteSalesRes.
        objRes.m_objWriteSalesRes = objTrans.WritePendingSales(szAppPath, objThisEcr, objThisEcr.BusinessDate, True, Not bUnattended, 0, lTransactionNo, objCurrentClerk,
                                                               False, bFinal, objPosError, cGlobalOptions.GetOption.LocationCode, iSessionNo, False)

        ' bRemoved starts False, so a missing connection counts as a failed removal.
        Dim bRemoved As Boolean
        If HeldLocally(objTrans, objThisEcr) Then
            bRemoved = New cTrackingMaster().DeleteTrack(objTrans, szAppPath, cTrackingMaster.eNumTrackingType.ePosLinkTrack, "RemoveTrack").m_bOK
        Else
            ' The journal shows progress. No local mode is offered because the track lives on the
            ' master.
            ConnectToTrackMasterWithJournal(objJournal, False, True, False, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            If m_eTrackMasterResult.TcpTrackMaster IsNot Nothing Then
                Dim szPayAtTableRef As String = String.Empty
                Dim objMainTrans As cTransactionItems = objTrans.GetTransactionObject()
                ' Without a main transaction object the pay-at-table reference stays empty.
                If objMainTrans IsNot Nothing Then szPayAtTableRef = objMainTrans.PayAtTableRef
                bRemoved = m_eTrackMasterResult.TcpTrackMaster.RemoveTrackFromMaster(objTrans.TransactionGUID, False, objTrans.LocalMode, objTrans.GetTotals(False).m_dSaleTotal,
                                                                                       szPayAtTableRef, bFinal, objTrans.TrackType, objTrans.Offset)
            Else
                objRes.m_szError = m_eTrackMasterResult.ErrorDescription
            End If
            Disconnect()
        End If

        If bRemoved Then
            objRes.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eOK
        Else
            objRes.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
            ' Generic text is used only when nothing more specific was recorded. An example is a
            ' master that was reached but refused the removal.
            If objRes.m_szError.Length = 0 Then objRes.m_szError = cUsrTxt.Txt("Failed To Remove Track")
        End If
        cLog.Log(szAppPath, cLog.eLogType.Tracking, "RemoveTrack " & objTrans.TransactionGUID & " Final: " & bFinal & " Logoff: " & bLogoffClerk & " Media: " & lFinalMedia & " Removed: " & bRemoved)
        Return objRes
    End Function
#End Region

End Class
