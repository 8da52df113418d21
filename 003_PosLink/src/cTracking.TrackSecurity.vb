' Fetches a track (a tab, table or clerk transaction) for editing. It tries the caller's in-memory
' transaction first, then the local tracking master row and its serialized .Bin file. Only when
' neither gives a transaction, and this terminal's security flag for that track type allows it,
' does it ask the track master over TCP, reading m_eTrackMasterResult right after
' ConnectToTrackMaster. Helpers show a clerk override dialog (marshalled onto the UI thread when
' needed), write journal messages and send a UDP clerk-logoff job to another terminal; unattended
' mode suppresses all UI.
Partial Public Class cTracking

#Region "Track Security Routines"

    ''' <summary>
    ''' Gives OK with objTrans set on a local hit; FAIL on an EFT lock or lookup error; UNKNOWN when
    ''' the file cannot be deserialized. When the track is not found locally and changing tracks is
    ''' not allowed, it gives OK with objTrans still Nothing, so callers must check objTrans as well
    ''' as eReturn.
    ''' </summary>
    Public Function GetTrackForUpdate(ByVal eTrackType As EposDatabase.cTransaction.eTrackType, ByVal szTrackGUID As String, _
                                    ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                    ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                    ByVal objThisEcr As EposDatabase.cECRRec, _
                                    ByVal bUnattended As Boolean, _
                                    ByVal szAppPath As String) As EposComms.cTCPClient2.TrackResult

        Dim objTracking As New EposDatabase.cTrackingMaster
        Dim tTrackResult As New EposComms.cTCPClient2.TrackResult
        Dim bAllowedToChangeTracks As Boolean = True
        Dim lClerkID As Long
        Dim bAllowLocalMode As Boolean
        Dim objClerkSecurity As EposDatabase.cClerkSecurityRec
        Dim cSec As New EposDatabase.cClerkSecurity
        Dim fndRes As EposDatabase.cTrackingMaster.cFindTrackResult

        ' These defaults are what a caller receives when nothing is found and the remote path is
        ' skipped.
        tTrackResult.szError = String.Empty
        tTrackResult.szFileName = String.Empty
        tTrackResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.OK

        ' Track types other than Tab, Table and Clerk keep the default True and are not restricted
        ' by a terminal flag.
        Select Case eTrackType
            Case EposDatabase.cTransaction.eTrackType.Tab
                bAllowedToChangeTracks = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.SecTabChange)
            Case EposDatabase.cTransaction.eTrackType.Table
                bAllowedToChangeTracks = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.SecTableChange)
            Case EposDatabase.cTransaction.eTrackType.Clerk
                bAllowedToChangeTracks = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.SecClerkChange)
        End Select

        If Not objCurrentClerk Is Nothing Then
            lClerkID = objCurrentClerk.ClerkID
            If objCurrentClerk.SecurityLevel(objThisEcr) > 0 Then
                'Retreive this security level from the cache
                objClerkSecurity = cSec.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
                If Not objClerkSecurity Is Nothing Then
                    bAllowLocalMode = objClerkSecurity.m_bAllowedToSelectLocalMode
                End If
            End If
        End If
        '
        ' Check if we already have a copy of this transaction.
        ' If we have the right one then only need to re-calc its stock.
        ' But only if we are not required to lock the track.
        ' In which case carry on and get the latest copy.
        If Not objCurrentTransaction Is Nothing Then
            ' Upper-casing both GUIDs makes the match case-insensitive. A match returns at once,
            ' skipping the tracking lookup and the EFT lock check.
            If objCurrentTransaction.TransactionGUID.ToUpper() = szTrackGUID.ToUpper() Then
                tTrackResult.objTrans = objCurrentTransaction
                tTrackResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.OK
                Return tTrackResult
            Else
            End If
        Else
        End If
        '
        fndRes = objTracking.FindTrack(True, szTrackGUID, False, False)
        If Not fndRes.m_bError Then
            ' Not found without an error leaves eReturn OK and objTrans Nothing, which sends
            ' control to the remote path further down.
            If fndRes.m_bFound Then
                Dim eFoundTrackType As EposDatabase.cTransaction.eTrackType
                Dim lOffset As Long
                Dim szTrackName As String
                '
                eFoundTrackType = CType(objTracking.Fields("TrackType"), EposDatabase.cTransaction.eTrackType)
                lOffset = objTracking.LongValue("Offset")
                '
                Select Case eFoundTrackType
                    Case EposDatabase.cTransaction.eTrackType.Tab
                        szTrackName = EposDatabase.cUsrTxt.Txt("Tab #1", lOffset)
                    Case EposDatabase.cTransaction.eTrackType.Clerk
                        szTrackName = EposDatabase.cUsrTxt.Txt("Clerk #1", lOffset)
                    Case EposDatabase.cTransaction.eTrackType.Table
                        szTrackName = EposDatabase.cUsrTxt.Txt("Table #1", lOffset)
                    Case Else
                        szTrackName = EposDatabase.cUsrTxt.Txt("Track #1", lOffset)
                End Select
                tTrackResult.lItemsOnTrack = objTracking.Fields("ItemCount")
                tTrackResult.EFTLockedOnECR = objTracking.Fields("EFTLockedByECR")
                tTrackResult.szFileName = objTracking.Fields("TrackFileName")
                tTrackResult.bLocalTrack = True
                ' Any EFTLockedByECR value above zero blocks the track. The message depends on
                ' whether this terminal has a bill manager EFT media number.
                If tTrackResult.EFTLockedOnECR > 0 Then
                    If objThisEcr.BillManagerEFTMediaNo > 0 Then
                        tTrackResult.szError = szTrackName & EposDatabase.cUsrTxt.Txt(" Is EFT Locked On PED")
                    Else
                        tTrackResult.szError = tTrackResult.TrackDescription & " is locked by a PDQ payment device." & vbNewLine & _
                                               "To continue, please cancel or complete the transaction on the payment device"
                    End If
                    tTrackResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.FAIL
                Else
                    'deserialize the file and return the object
                    Dim szError As String = ""
                    ' The path is built from gblOptions.szAppPath, not the szAppPath parameter, as
                    ' TRACKS\<TrackFileName>.Bin. Deserialize fills szError, which is appended to
                    ' the message on failure.
                    tTrackResult.objTrans = EposDatabase.cTransaction.Deserialize(gblOptions.szAppPath & "TRACKS\" & tTrackResult.szFileName & ".Bin", False, szError)
                    If tTrackResult.objTrans Is Nothing Then
                        tTrackResult.szError = EposDatabase.cUsrTxt.Txt("Failed To De-Serialize Track") & vbNewLine & szError
                        tTrackResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.UNKNOWN
                    End If
                End If
            End If
        Else
            tTrackResult.szError = fndRes.m_szError
            tTrackResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.FAIL
        End If
        ' The tracking master is closed on every path after FindTrack and before any remote
        ' connection is opened.
        objTracking.Close()

        ' Any failure, or a transaction already obtained, returns here. Only an OK result with no
        ' transaction reaches the track master.
        If tTrackResult.eReturn <> EposComms.cTCPClient2.eNumTrackResultReturnCodes.OK OrElse Not tTrackResult.objTrans Is Nothing Then
            Return tTrackResult
        ElseIf bAllowedToChangeTracks Then
            ConnectToTrackMaster(False, True, True, Nothing, _
                                 EposDatabase.cLog.eLogType.NETWORK, objCurrentClerk _
                                 , objThisEcr, bUnattended, szAppPath)

            If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                ' The remote result replaces tTrackResult entirely, including szError and
                ' szFileName.
                tTrackResult = m_eTrackMasterResult.TcpTrackMaster.GetTrackForUpdate(szTrackGUID, objCurrentClerk)
            Else
                ' No connection gives FAIL with szError left as it was, normally empty.
                tTrackResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.FAIL
            End If
        End If

        Return tTrackResult
    End Function

    ''' <summary>
    ''' Returns the security record of the clerk who authorises an override. It returns Nothing when
    ''' unattended, on cancel, on any Invoke failure, or when no clerk is entered.
    ''' </summary>
    Private Function ClerkSecurityOverride(ByVal objBaseForm As System.Windows.Forms.Form, _
                                           ByVal szDialogPrompt As String, _
                                           ByRef lClerkIDUsed As Long, _
                                           ByVal iTimeoutSeconds As Integer, _
                                           ByVal objThisEcr As EposDatabase.cECRRec, _
                                           ByVal bUnattended As Boolean) As EposDatabase.cClerkSecurityRec
        Dim objReturn As EposDatabase.cClerkSecurityRec = Nothing
        '
        If bUnattended Then Return objReturn
        '
        Dim bInvokeRequired As Boolean = False

        ' With no form, InvokeRequired stays False and the dialog is shown directly with no owner.
        If Not objBaseForm Is Nothing Then bInvokeRequired = objBaseForm.InvokeRequired
        If bInvokeRequired Then
            ' Then use Invoke to show the dialog.
            Dim objResults As Object = Nothing
            Try
                ' The arguments travel in an object array, so lClerkIDUsed is assigned only on the
                ' direct path below. Exceptions from the marshalled call are swallowed, leaving
                ' objResults Nothing.
                objResults = objBaseForm.Invoke(InvokeShowClerkSecurity, _
                    New Object() {objBaseForm, szDialogPrompt, lClerkIDUsed, iTimeoutSeconds, objThisEcr, bUnattended})
            Catch ex As Exception

            End Try
            ' If the user/delegate cancels then we get nothing.
            If Not objResults Is Nothing Then
                ' A result of any other type is ignored and Nothing is returned.
                If TypeOf objResults Is EposDatabase.cClerkSecurityRec Then
                    objReturn = DirectCast(objResults, EposDatabase.cClerkSecurityRec)
                End If
            End If
        Else
            ' Do it normal way if the caller is on the main form UI thread.
            If bUnattended = False Then
                Dim frmOvdCC As New frmClerkOverideEntry
                Dim objClerkEntered As EposDatabase.cClerkRec
                Dim objClrSecCache As New EposDatabase.cClerkSecurity
                '
                frmOvdCC.MessageText = EposDatabase.cUsrTxt.Txt(szDialogPrompt)
                frmOvdCC.Title = EposDatabase.cUsrTxt.Txt("Security Error")
                frmOvdCC.AutoCloseTimeOut = iTimeoutSeconds
                frmOvdCC.ShowDialog(objBaseForm)
                ' Only an OK result with a clerk entered yields a record. The security level is
                ' resolved for this terminal and looked up in the cache, which may itself return
                ' Nothing.
                If frmOvdCC.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    objClerkEntered = frmOvdCC.ClerkEntered
                    If Not objClerkEntered Is Nothing Then
                        lClerkIDUsed = objClerkEntered.ClerkID
                        objReturn = objClrSecCache.FindCache(objClerkEntered.SecurityLevel(objThisEcr))
                    End If
                End If
                ' ShowDialog does not dispose the form, so it is disposed here on every path.
                frmOvdCC.Dispose()
                frmOvdCC = Nothing
            End If
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Does nothing without a journal or when unattended; otherwise shows the translated text,
    ''' flashing if asked.
    ''' </summary>
    Private Sub SetJournalMessage(ByRef objJournal As CustomControl.CustomJournal, ByVal szText As String, _
                                  ByVal bFlash As Boolean, ByVal bUnattended As Boolean)
        If objJournal Is Nothing Then Exit Sub
        If bUnattended Then Exit Sub
        objJournal.SetMessage(bFlash, EposDatabase.cUsrTxt.Txt(szText))
    End Sub

    Public Property DontAllowLocalMode() As Boolean
        Get
            Return m_bDontAllowLocalMode
        End Get
        Set(ByVal value As Boolean)
            m_bDontAllowLocalMode = value
        End Set
    End Property

#End Region

#Region "Remote Clerk Logon / Logoff"

    ''' <summary>
    ''' Holds the outcome of a remote logoff; m_szError stays Nothing when the job ran.
    ''' </summary>
    Private Class cRemoteLogoffClerkResult
        Public m_bJobRan As Boolean
        Public m_szError As String
    End Class

    ''' <summary>
    ''' Finds the terminal numbered iLockedOnEcr through the IRC file. It sends it a ClerkLogoff job
    ''' whose payload is the offset as text, using the global IRC reply port.
    ''' </summary>
    Private Function RemoteLogoffClerk(ByVal szAppPath As String, ByVal iLockedOnEcr As Integer, ByVal lOffset As Long, ByVal objThisEcr As EposDatabase.cECRRec) As cRemoteLogoffClerkResult
        Dim rReturn As New cRemoteLogoffClerkResult
        Dim objRemoteEcr As EposDatabase.cECRRec = EposDatabase.cIRCFile.FindTerminal(iLockedOnEcr, objThisEcr)
        If Not objRemoteEcr Is Nothing Then
            Dim objIRC As New EposComms.cUDPSender(szAppPath, EposComms.cUDPSender.eIRCJobTypes.ClerkLogoff, CStr(lOffset), _
                                                   objThisEcr, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.IRC_ReplyPort), 11000, 12000)
            ' When RunJob reports no success, the error names the remote terminal's IP address.
            rReturn.m_bJobRan = objIRC.RunJob(objRemoteEcr)
            If rReturn.m_bJobRan Then
                ' A successful job blocks the calling thread for one second before returning.
                System.Threading.Thread.Sleep(1000)
            Else
                rReturn.m_szError = "No Response From: " & objRemoteEcr.IPAddress
            End If
            ' The socket is closed whether or not the job ran.
            objIRC.CloseSocket()
        Else
            ' An unknown terminal number gives m_bJobRan False and an error naming that number.
            rReturn.m_szError = "Failed To Find Terminal " & iLockedOnEcr
        End If
        Return rReturn
    End Function
#End Region

End Class
