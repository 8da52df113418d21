' Sets the starting price level of a transaction and handles track locks, resets and shared
' numbering between terminals. InitPriceLevel picks a base price level from clerk security,
' seating area and timed events, and leaves the default choice to SetBasePriceLevel. Most other
' methods first try to edit a local tracking record and its serialized .Bin file. Otherwise they
' call ConnectToTrackMaster and pass the request on through m_eTrackMasterResult.TcpTrackMaster,
' which must be checked for Nothing after each connect. A few methods open their own cTCPClient2
' connections, either to the local host or to each terminal listed in the IRC table.
Imports EposDatabase
Imports EposComms
Imports CustomControl

Partial Public Class cTracking

    ''' <summary>
    ''' Works out the base price level for objTrans in three stages: an optional default reset, a
    ''' seating-area override for empty seating-area tracks, and a timed-event override. It then
    ''' refreshes the transaction's price display. The returned result only carries a seating-area
    ''' record when that area actually changed, so the caller can use it for prompts.
    ''' </summary>
    Public Shared Function InitPriceLevel(ByRef objCustomJournal As CustomJournal, ByRef objStatusBarBottom As StatusBarControl, ByRef objTrans As cTransaction, ByRef objRearForm As frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As cInitPriceLevelResult

        Dim objResult As New cInitPriceLevelResult
        Dim bNeedToRecalculatePrices As Boolean = False
        Dim ThisPriceLevel As cPricelevels = Nothing

        ' Both counts are taken once, before any price or seating changes, and the later checks
        ' reuse these snapshot values.
        Dim lPluCount As Long = objTrans.PluCount(True, True)
        Dim lItemsCount As Long = objTrans.TotalItemsCount(True, True)

        ' Used in the timed-event stage to confirm that a level number exists before it is
        ' applied.
        ThisPriceLevel = New cPricelevels

        'If no items then reset the price level
        If lPluCount = 0 Then
            bNeedToRecalculatePrices = True
        End If

        'If price level not yet set then force it now
        If objTrans.BasePriceLevel < 1 Then
            bNeedToRecalculatePrices = True
        End If

        'If must check for timed event then do it now
        If objTrans.BasePriceLevelIsTimed = False Then
            bNeedToRecalculatePrices = True
        End If

        'If price level has been set already by the user, dont override it
        If objTrans.PriceLevelSetByUser = True Then
            ' A price level chosen by the user overrides all three triggers above. For example, an
            ' empty track with PriceLevelSetByUser True keeps its level even though lPluCount is
            ' 0.
            bNeedToRecalculatePrices = False
        End If

        ' Example: a track with 5 PLUs, BasePriceLevel 2 and BasePriceLevelIsTimed True hits none
        ' of the triggers, so it keeps level 2 here.
        If bNeedToRecalculatePrices Then
            SetBasePriceLevel(objTrans, objStatusBarBottom, objCurrentClerk, objThisEcr)
        End If

        'Check if setting the seating area, if so default to what ever the start button sets up
        Dim aSeatingAreaRec As cSeatingAreas = New cSeatingAreas
        Dim objSeatingAreaRec As cSeatingAreasRec = Nothing
        ' Only an empty seating-area track can take its seating area from the table zone. Once
        ' items are present, the area is left as it is.
        If objTrans.TrackType = cTransaction.eTrackType.SeatingArea And lItemsCount = 0 Then
            Dim objTableZones As cSeatingAreaTableZones = New cSeatingAreaTableZones
            Dim aCurrencySetting As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.Currency)
            ' Kept so the code can tell below whether ChangeSeatingArea really moved the track to
            ' another area.
            Dim lSeatingAreaBeforeChanging As Long = objTrans.SeatingArea
            ' The zone is looked up from the track's Offset. A result of 0 or less means no zone,
            ' and the seating area is not changed.
            Dim iZone As Integer = CInt(objTableZones.FindZone(objTrans.Offset))
            If iZone > 0 Then
                Dim objLocationsRestrict As cLocationsRestrict = New cLocationsRestrict
                ' The zone's seating area is used only when the restriction cache has no entry for
                ' this terminal location and zone. A found entry blocks the automatic switch.
                If objLocationsRestrict.FindCache(objThisEcr.EcrLocation, cLocationsRestrict.eRestrictType.SeatingAreaZones, iZone) Is Nothing Then
                    objSeatingAreaRec = aSeatingAreaRec.FindCache(iZone)
                End If
            End If

            If objSeatingAreaRec IsNot Nothing Then
                objTrans.ChangeSeatingArea(objCustomJournal, objSeatingAreaRec, aCurrencySetting.CurrencySymbol, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, False, objRearForm, False)
                If objTrans.SeatingArea > 0 Then
                    ' The prompt record, keyboards and price level are applied only when a journal
                    ' is present and the area number really changed. Without a journal, the area
                    ' is changed but these defaults are not taken.
                    If objCustomJournal IsNot Nothing AndAlso lSeatingAreaBeforeChanging <> objTrans.SeatingArea Then
                        'Set Values For Prompts
                        objResult.m_objSeatAreaRec = objSeatingAreaRec
                        If objSeatingAreaRec.MainKeyboardNo > 0 Then objTrans.BaseMainKeyboard = objSeatingAreaRec.MainKeyboardNo
                        If objSeatingAreaRec.QuickServiceKeyboardNo > 0 Then objTrans.BaseQuickServiceKeyboard = objSeatingAreaRec.QuickServiceKeyboardNo
                        ' A seating-area price level counts as non-timed. That means a later timed
                        ' event may replace it, and on the next call the not-timed trigger will
                        ' apply again.
                        If objSeatingAreaRec.PriceLevel > 0 Then
                            objTrans.BasePriceLevel = objSeatingAreaRec.PriceLevel
                            objTrans.BasePriceLevelIsTimed = False
                            objTrans.SetPriceLevel(objStatusBarBottom, False, objTrans.BasePriceLevel, objTrans.BasePriceLevelIsTimed, objThisEcr, False)
                        End If
                    End If
                End If
            End If

        End If

        ' Refreshes the journal's seating-area caption for every call that has a journal. If the
        ' area record cannot be found in the cache, the area number is shown after a fixed label;
        ' if there is no area, the caption is empty.
        If Not objCustomJournal Is Nothing Then
            If objTrans.SeatingArea > 0 Then
                objSeatingAreaRec = aSeatingAreaRec.FindCache(objTrans.SeatingArea)
                If Not objSeatingAreaRec Is Nothing Then
                    objCustomJournal.SeatingArea = objSeatingAreaRec.Description
                Else
                    objCustomJournal.SeatingArea = "Seating Area: " & objTrans.SeatingArea
                End If
            Else
                objCustomJournal.SeatingArea = String.Empty
            End If
        End If

        'Check for timed event
        Dim bCheckTimedDefaults As Boolean = False

        ' Till tracks only check timed events while they have no PLUs, so prices do not change
        ' partway through a sale. All other track types check every time.
        If objTrans.TrackType = cTransaction.eTrackType.Till Then
            If lPluCount = 0 Then
                bCheckTimedDefaults = True
            End If
        Else
            bCheckTimedDefaults = True
        End If

        If bCheckTimedDefaults Then
            Dim clsTimedEvent As New cTimedEvent
            Dim iNewPriceLevel As Integer = 0

            Dim oTimedEventRec As cTimedEventRec = clsTimedEvent.InEvent(cTimedEventRec.eEventTypes.SelectPriceLevel, objThisEcr.EcrLocation, objThisEcr.BusinessDate)
            If Not oTimedEventRec Is Nothing Then
                iNewPriceLevel = CInt(oTimedEventRec.m_Offset1)
            End If

            ' If both event types are active, this one wins because it is checked second. Example:
            ' DefaultPriceLevel 2 and m_Offset1 1 give level 3.
            oTimedEventRec = clsTimedEvent.InEvent(cTimedEventRec.eEventTypes.SetPriceByDefault, objThisEcr.EcrLocation, objThisEcr.BusinessDate)
            If Not oTimedEventRec Is Nothing Then
                'Set To Default + Offset
                iNewPriceLevel = CInt(objThisEcr.DefaultPriceLevel + oTimedEventRec.m_Offset1)
            End If

            'Init it
            If iNewPriceLevel > 0 Then
                ' A timed level is used only if the price-level cache knows it. If it is unknown,
                ' or no event applies, a level set by an earlier timed event falls back to the
                ' default through SetBasePriceLevel. A level that was not timed is left alone.
                If ThisPriceLevel.FindCache(iNewPriceLevel) IsNot Nothing Then
                    objTrans.BasePriceLevel = iNewPriceLevel
                    objTrans.BasePriceLevelIsTimed = True
                    objTrans.SetPriceLevel(objStatusBarBottom, False, objTrans.BasePriceLevel, objTrans.BasePriceLevelIsTimed, objThisEcr, False)
                ElseIf objTrans.BasePriceLevelIsTimed Then
                    SetBasePriceLevel(objTrans, objStatusBarBottom, objCurrentClerk, objThisEcr)
                End If
            ElseIf objTrans.BasePriceLevelIsTimed Then
                'If we have set the Timed price
                SetBasePriceLevel(objTrans, objStatusBarBottom, objCurrentClerk, objThisEcr)
            End If
        End If

        ' Runs on every path, including when nothing changed above, so the displayed price level
        ' always matches the transaction.
        objTrans.UpdatePriceLevel(objStatusBarBottom, objThisEcr)

        Return objResult

    End Function

    ''' <summary>
    ''' Resets the base level to the terminal default, marked as not timed. A level from a security
    ''' record replaces it only when the terminal does not use user-defined price levels, the
    ''' record's level is above 0, and that level exists in the price-level cache.
    ''' </summary>
    Private Shared Sub SetBasePriceLevel(ByRef cTrans As cTransaction, ByVal objStatusBarBottom As StatusBarControl, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec)

        If cTrans Is Nothing Then Exit Sub

        Dim ThisPriceLevel As New cPricelevels
        Dim ThisClerkSecurity As New cClerkSecurity

        Dim eTransType As cTransaction.eTrackType = cTrans.TrackType
        ' Offset is only used on the Pass branch below, where it is looked up as a clerk ID.
        Dim lSeatID As Long = cTrans.Offset
        cTrans.BasePriceLevel = objThisEcr.DefaultPriceLevel
        cTrans.BasePriceLevelIsTimed = False

        Dim objClerkSecurityRec As cClerkSecurityRec = Nothing

        If Not objCurrentClerk Is Nothing Then
            'Normal or Pass
            objClerkSecurityRec = ThisClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If

        If Not objClerkSecurityRec Is Nothing Then
            If objThisEcr.GetFlag1(cECRRec.eFlags1.UserDefinedPriceLevels) = False Then
                If objClerkSecurityRec.m_lPriceLevel > 0 Then
                    If ThisPriceLevel.FindCache(objClerkSecurityRec.m_lPriceLevel) IsNot Nothing Then
                        cTrans.BasePriceLevel = objClerkSecurityRec.m_lPriceLevel
                    End If
                End If
            End If
        ElseIf eTransType = cTransaction.eTrackType.Pass Then
            Dim objData As cClerk = New cClerk
            Dim objThisSeat As cClerkRec = objData.FindCache(lSeatID)

            If Not objThisSeat Is Nothing Then
                Dim objThisSeatSecurity As cClerkSecurityRec = ThisClerkSecurity.FindCache(objThisSeat.SecurityLevel(objThisEcr))
                If Not objThisSeatSecurity Is Nothing Then
                    If objThisEcr.GetFlag1(cECRRec.eFlags1.UserDefinedPriceLevels) = False Then
                        If objThisSeatSecurity.m_lPriceLevel > 0 Then
                            If ThisPriceLevel.FindCache(objThisSeatSecurity.m_lPriceLevel) IsNot Nothing Then
                                cTrans.BasePriceLevel = objThisSeatSecurity.m_lPriceLevel
                            End If
                        End If
                    End If

                End If
            End If
        End If

        ' Ensures the level is at least 1, even if the terminal default is 0 or negative.
        If cTrans.BasePriceLevel < 1 Then cTrans.BasePriceLevel = 1

        cTrans.SetPriceLevel(objStatusBarBottom, False, cTrans.BasePriceLevel, cTrans.BasePriceLevelIsTimed, objThisEcr, False)

    End Sub

    ''' <summary>
    ''' Sets LockedToClerk on one track. A local track (m_bLocal) is updated in the tracking table
    ''' and also inside its serialized .Bin file under TRACKS. Any other track is changed by the
    ''' master over TCP.
    ''' </summary>
    Public Function EditClerkLock(ByVal obj As cTrackMasterRec, ByVal lClerkToLock As Long, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean

        Dim bResult As Boolean = False
        If obj.m_bLocal Then
            'Do Local
            Dim tblTrack As New cTrackingMaster
            Dim objFindTrackResult As cTrackingMaster.cFindTrackResult = tblTrack.FindTrack(True, obj.m_szFileName, False, False)
            ' A lookup error or a missing record leaves the result False, and the .Bin file is not
            ' touched.
            If objFindTrackResult.m_bError = False Then
                If objFindTrackResult.m_bFound = True Then
                    tblTrack.Edit()
                    tblTrack.SetFields("LockedToClerk", lClerkToLock)
                    bResult = tblTrack.Update()

                    If bResult Then
                        Dim szFilePath As String = gblOptions.szAppPath & "TRACKS\" & obj.m_szFileName & ".Bin"
                        ' If the table update succeeds but the file cannot be loaded, bResult
                        ' stays True from the update and the file keeps its old lock value.
                        Dim objTrans As cTransaction = cTransaction.Deserialize(szFilePath, False, Nothing)
                        If Not objTrans Is Nothing Then
                            objTrans.LockedToClerk = lClerkToLock
                            'Save it
                            If objTrans.Serialize(szFilePath, Nothing) > 0 Then
                                bResult = True
                            Else
                                bResult = False
                            End If
                        End If
                    End If

                End If
            Else
                bResult = False
            End If
            tblTrack.Close()
        Else
            'Do Master
            ConnectToTrackMaster(False, True, True, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                bResult = m_eTrackMasterResult.TcpTrackMaster.EditClerkLock(obj.m_szFileName, lClerkToLock)
            End If
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Sets the EFT lock terminal on a track, trying up to three stores in turn: the local tracking
    ''' record with its TRACKS file, then the backup record with its TRACKMASTER file, then the
    ''' master over TCP. Each later attempt runs only if the one before returned False.
    ''' </summary>
    Public Function EditEFTLock(ByVal szTransID As String, ByVal lEFTLock As Integer, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByRef objPosError As cPosError, ByVal lCurrentSession As Long, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean

        Dim bResult As Boolean = False
        Dim tblTrack As New cTrackingMaster
        Dim objFindTrackResult As cTrackingMaster.cFindTrackResult
        Dim szFileName As String = String.Empty
        Dim szFullPath As String = String.Empty
        Dim objTrans As cTransaction = Nothing

        ' EFT LOCK On Till Item 
        objFindTrackResult = tblTrack.FindTrack(True, szTransID, False, False)

        If objFindTrackResult.m_bError = False Then

            If objFindTrackResult.m_bFound = True Then
                tblTrack.Edit()
                tblTrack.SetFields("EFTLockedByECR", lEFTLock)
                bResult = tblTrack.Update()

                If bResult Then
                    ' deserialise 
                    szFullPath = gblOptions.szAppPath & "TRACKS\" & szTransID & ".Bin"
                    objTrans = cTransaction.Deserialize(szFullPath, False, Nothing)

                    If Not objTrans Is Nothing Then
                        ' The track description is kept for the journal entry further down. It
                        ' stays empty if no .Bin file could be read.
                        szFileName = objTrans.TrackDescription
                        objTrans.EFTLockECR = lEFTLock
                        'Save it
                        If objTrans.Serialize(szFullPath, Nothing) > 0 Then
                            bResult = True
                        Else
                            bResult = False
                        End If
                    End If
                End If
            End If

        Else
            bResult = False
        End If

        tblTrack.Close()

        ' The False argument to FindTrack selects the backup record set, so these files are read
        ' from the TRACKMASTER folder instead of TRACKS.
        If bResult = False Then

            ' EFT LOCK On Till Backup Item 
            objFindTrackResult = tblTrack.FindTrack(False, szTransID, False, False)

            If objFindTrackResult.m_bError = False Then

                If objFindTrackResult.m_bFound = True Then
                    tblTrack.Edit()
                    tblTrack.SetFields("EFTLockedByECR", lEFTLock)
                    bResult = tblTrack.Update()

                    If bResult Then
                        ' deserialise 
                        szFullPath = gblOptions.szAppPath & "TRACKMASTER\" & szTransID & ".Bin"
                        objTrans = cTransaction.Deserialize(szFullPath, False, Nothing)

                        If Not objTrans Is Nothing Then
                            szFileName = objTrans.TrackDescription
                            objTrans.EFTLockECR = lEFTLock
                            'Save it
                            If objTrans.Serialize(szFullPath, Nothing) > 0 Then
                                bResult = True
                            Else
                                bResult = False
                            End If
                        End If
                    End If

                End If
            Else
                bResult = False
            End If
            tblTrack.Close()
        End If

        ' The master is asked only when neither local store succeeded. The lock value is sent as
        ' text because the field is changed by name.
        If bResult = False Then
            ConnectToTrackMaster(False, True, True, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                bResult = m_eTrackMasterResult.TcpTrackMaster.EditTrackMasterField(szTransID, "EFTLockedByECR", CStr(lEFTLock), objCurrentClerk)
            End If
            ' A journal entry is written only when the master path succeeds. Updates made locally
            ' create no journal entry. objTrans may be Nothing here if no file was read.
            If bResult = True Then
                cJournalFile.AddJournalEntry(gblOptions.szAppPath, "** " & cUsrTxt.Txt("EFT Lock Reset") & " " & szFileName & " **", cTransaction.eManualJournalTypes.EFTLockReset, gblOptions.cThisECR, objCurrentClerk, objTrans, True, 0, 0, objPosError, CInt(lCurrentSession), 0)
            End If
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Tells the master that a clerk has logged on or off at this terminal's location. Nothing is
    ''' sent on non-networked tills, when there is no clerk, for clerk IDs of 0 or less, or for
    ''' engineer clerks.
    ''' </summary>
    Public Sub ClerkStatus(ByVal bLoggedOn As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String)

        If objThisEcr.GetFlag1(cECRRec.eFlags1.IsNetworkedTill) = True Then
            If Not objCurrentClerk Is Nothing Then
                If objCurrentClerk.ClerkID > 0 Then
                    If objCurrentClerk.EngineerClerk = False Then
                        ConnectToTrackMaster(False, True, True, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

                        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                            m_eTrackMasterResult.TcpTrackMaster.SetClerkStatus(objThisEcr.EcrLocation, objCurrentClerk.ClerkID, bLoggedOn)
                        End If

                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies every shared track on the master into a staging folder and pushes the copies to each
    ''' other online Windows terminal on the same VLan. The staged copies are deleted afterwards.
    ''' Any exception is caught and returned as the result's error text instead of being raised.
    ''' </summary>
    Public Function ResyncBackupTracks(ByVal szAppPath As String) As cResyncResult

        Dim objResult As New cResyncResult
        Try
            Dim objMasterEcr As cECRRec = Nothing
            Dim objClassTerminalConfig As New cTerminalConfig

            ' Only the first terminal-config row is loaded. If there are no rows, objMasterEcr
            ' stays Nothing and the method reports "No Terminal Record".
            If objClassTerminalConfig.Open("Select * From " & objClassTerminalConfig.TableName, True) = True Then
                If objClassTerminalConfig.EOF = False Then
                    objClassTerminalConfig.LoadEcrRec(szAppPath, objMasterEcr)
                End If
            End If

            objClassTerminalConfig.Close()

            If Not objMasterEcr Is Nothing Then

                ' Clears out leftover staged files before copying, so only tracks from this run
                ' are sent.
                cUtilities.DeleteFilesFromFolder(szAppPath & "BackupToSend", "*.Bin", 0)

                Dim IRC As New cIRCFile
                Dim objTestEcr As New cECRRec
                Dim objTrackMasterDatabase As New cTrackingMaster
                Dim szFileName As String
                Dim szDest As String
                Dim szSearchCriteria As String = String.Empty
                Dim bOk As Boolean
                Dim objTcpClient As cTCPClient2
                Dim alBackupTracks As New ArrayList

                If objMasterEcr.IsMaster = True Then

                    ' Only shared tracks are staged: those with IsBackup and LocalTrack both 0. A
                    ' file that is missing or fails to copy is not added to alBackupTracks, so it
                    ' is not sent.
                    If objTrackMasterDatabase.Open("Select * From TrackingMaster Where IsBackup = 0 AND LocalTrack = 0", True) Then
                        'Do copy to backiup folder
                        While Not objTrackMasterDatabase.EOF

                            szFileName = objTrackMasterDatabase.StringValue("TrackFileName")

                            If szFileName.Length > 0 Then
                                szDest = szAppPath & "BackupToSend\" & szFileName & ".Bin"
                                If cUtilities.FileExists(szAppPath & "TrackMaster\" & szFileName & ".Bin") Then
                                    bOk = cUtilities.CopyFile(szAppPath & "TrackMaster\" & szFileName & ".Bin", szDest)
                                Else
                                    bOk = False
                                End If
                                If bOk Then
                                    alBackupTracks.Add(szFileName)
                                End If
                            End If
                            objTrackMasterDatabase.MoveNext()

                        End While

                    Else

                        objResult.m_bError = True
                        objResult.m_szError = "Failed To Open Master Database"

                    End If
                    objTrackMasterDatabase.Close()

                    If Not objResult.m_bError Then

                        ' szSearchCriteria is empty here, so every IRC row is checked.
                        If IRC.Open("Select * From IRC" & szSearchCriteria, True) = True Then

                            While IRC.EOF = False

                                'Check ECR
                                objTestEcr.InitFromIRCDatabase(IRC)

                                If objTestEcr.Platform = cECRRec.eNumPlatform.Windows Then
                                    If objTestEcr.VLan = objMasterEcr.VLan Then
                                        If objTestEcr.OnLine = True Then
                                            ' Skips the master itself. Terminals on another VLan,
                                            ' on other platforms, or offline get nothing.
                                            If objTestEcr.EcrNo <> objMasterEcr.EcrNo Then

                                                objTcpClient = New cTCPClient2(szAppPath, objMasterEcr)

                                                If objTcpClient.Connect(objTestEcr, 16000) Then

                                                    ' Staged tracks are sent only after the receiving
                                                    ' terminal accepts the SendBackupTracks job. If the
                                                    ' response is anything other than OK, this terminal
                                                    ' gets no files.
                                                    Dim objResponse As cTCPDataBuffer2 = objTcpClient.InitJob(cTCPServer2.IRCJobTypes.SendBackupTracks, String.Empty, 30)

                                                    If objResponse.Status = cTCPDataBuffer2.StatusTypes.OK Then
                                                        If alBackupTracks.Count > 0 Then
                                                            For Each szTrack As String In alBackupTracks
                                                                szDest = szAppPath & "BackupToSend\" & szTrack & ".Bin"
                                                                ' The staged file is checked again before each send,
                                                                ' and a missing copy is skipped without raising an
                                                                ' error.
                                                                If cUtilities.FileExists(szDest) Then
                                                                    objTcpClient.SendBackupTrack(szTrack)
                                                                End If

                                                            Next

                                                        End If
                                                    End If

                                                End If

                                                ' Disconnect runs whether or not Connect succeeded,
                                                ' and a new client is made for each terminal.
                                                objTcpClient.Disconnect()
                                                objTcpClient = Nothing

                                            End If
                                        End If
                                    End If

                                End If

                                IRC.MoveNext()

                            End While

                        End If
                        IRC.Close()
                        IRC = Nothing

                        ' The staged copies are removed once every terminal has been tried. This
                        ' runs even if the IRC table could not be opened.
                        For Each szTrack As String In alBackupTracks
                            szDest = szAppPath & "BackupToSend\" & szTrack & ".Bin"
                            cUtilities.DeleteFile(szDest)
                        Next

                    End If

                Else
                    objResult.m_bError = True
                    objResult.m_szError = "This Is Not A Master Terminal"
                End If

                'Copy all the backup tracks to the backup folder
                'Search for all VLan ecrs and send all the tracks

            Else
                objResult.m_bError = True
                objResult.m_szError = "No Terminal Record"
            End If

        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = ex.Message
        End Try

        Return objResult

    End Function

    ''' <summary>
    ''' Asks the master to clear every track lock. Local mode is allowed by default and is limited
    ''' only when the clerk's security record has a level above 0. Returns False if no master
    ''' connection could be made.
    ''' </summary>
    Public Function ResetAllTrackLocks(ByVal bConnectError As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean
        Dim bResult As Boolean = False
        Dim objClerkSecurityRec As cClerkSecurityRec = Nothing
        If Not objCurrentClerk Is Nothing Then
            objClerkSecurityRec = New cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If
        Dim bAllowLocalMode As Boolean = True
        If Not objClerkSecurityRec Is Nothing Then

            If objClerkSecurityRec.m_lSecurityLevel > 0 Then bAllowLocalMode = objClerkSecurityRec.m_bAllowedToSelectLocalMode

        End If

        ConnectToTrackMaster(bConnectError, True, bAllowLocalMode, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            bResult = m_eTrackMasterResult.TcpTrackMaster.ResetAllTrackLocks(True, objCurrentClerk)
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Forwards an enable change for a sales item to the master. On the master itself it returns
    ''' True without doing anything. The connect runs as unattended, with no clerk and local mode
    ''' turned off.
    ''' </summary>
    Public Function SetMasterSalesItemEnabled(eType As cPluStockRec.eNumCountDownType, lOffset As Long, eMode As EngineEnums.EnumPluSelectMode, objThisEcr As cECRRec, szAppPath As String) As Boolean
        Dim bResult As Boolean
        If objThisEcr.IsMaster = False Then

            ConnectToTrackMaster(False, True, False, Nothing, cLog.eLogType.PosLink, Nothing, objThisEcr, True, szAppPath)

            If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                bResult = m_eTrackMasterResult.TcpTrackMaster.SetMasterSalesItemEnabled(CInt(eType), lOffset, CShort(eMode))
            Else
                bResult = False
            End If

        Else

            bResult = True

        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Sends a config string to the TCP server on this same machine. The client is given a new,
    ''' empty cECRRec. Returns False if the connect fails.
    ''' </summary>
    Public Function UpdateDbConfig(ByVal fileString As String) As Boolean
        Dim bResult As Boolean = False
        Dim EcrInfo As New cECRRec

        ' This should only ever be done by the master till so connect to local host. 
        Dim tcpClient1 As New cTCPClient2(gblOptions.szAppPath, EcrInfo)
        If tcpClient1.Connect("127.0.0.1", 16000) Then
            bResult = tcpClient1.UpdateDbConfig(fileString)
            tcpClient1.Disconnect()
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Works like UpdateDbConfig: it connects to the local machine, sends the folder path, and
    ''' returns False when the connection cannot be made.
    ''' </summary>
    Public Function SetWorkingFolder(ByVal folderPath As String) As Boolean
        Dim bResult As Boolean = False
        Dim EcrInfo As New cECRRec

        ' This should only ever be done by the master till so connect to local host. 
        Dim tcpClient1 As New cTCPClient2(gblOptions.szAppPath, EcrInfo)
        If tcpClient1.Connect("127.0.0.1", 16000) Then
            bResult = tcpClient1.SetWorkingFolder(folderPath)
            tcpClient1.Disconnect()
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Asks the master to set the date and time. Connect errors are requested (first argument True)
    ''' and local mode is not allowed.
    ''' </summary>
    Public Function SetDateAndtime(ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean
        Dim bResult As Boolean = False

        ConnectToTrackMaster(True, True, False, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            bResult = m_eTrackMasterResult.TcpTrackMaster.SetDateAndTime()
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Without a master connection, this returns an error result with translated text instead of
    ''' Nothing, so callers can always read m_bError.
    ''' </summary>
    Public Function ResetRandomCodes(ByVal szAppPath As String, ByVal szType As String, ByVal objThisEcr As cECRRec, bUnattended As Boolean) As cTCPClient2.cGetRandomCodesResult

        ConnectToTrackMaster(False, False, False, Nothing, cLog.eLogType.PosLink, Nothing, objThisEcr, bUnattended, szAppPath)

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            Return m_eTrackMasterResult.TcpTrackMaster.ResetRandomCodes(szType)
        Else
            Dim objResult As New cTCPClient2.cGetRandomCodesResult
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Failed To Connect To Master")
            Return objResult
        End If

    End Function

    ''' <summary>
    ''' Forwards the count, range and type to the master. If the connection fails, it returns the
    ''' same translated error result as ResetRandomCodes.
    ''' </summary>
    Public Function GetRandomCodes(ByVal objThisEcr As cECRRec, ByVal szType As String, ByVal iCodesToGet As Integer, ByVal iMin As Integer, ByVal iMax As Integer, ByVal bUnattended As Boolean, ByVal szAppPath As String) As cTCPClient2.cGetRandomCodesResult

        ConnectToTrackMaster(False, False, False, Nothing, cLog.eLogType.PosLink, Nothing, objThisEcr, bUnattended, szAppPath)

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            Return m_eTrackMasterResult.TcpTrackMaster.GetRandomCodes(iCodesToGet, iMin, iMax, szType)
        Else
            Dim objResult As New cTCPClient2.cGetRandomCodesResult
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Failed To Connect To Master")
            Return objResult
        End If

    End Function

    ''' <summary>
    ''' Uses the same clerk-security rule for local mode as ResetAllTrackLocks, then asks the master
    ''' to clear the locks held by terminal lTerminalNo. If there is no connection, nothing happens
    ''' and no error is reported.
    ''' </summary>
    Public Sub ResetTrackLocksForTill(ByRef bConnectError As Boolean, ByVal lTerminalNo As Long, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, bUnattended As Boolean, szAppPath As String)

        Dim bAllowLocalMode As Boolean = True
        Dim objClerkSecurityRec As cClerkSecurityRec = Nothing
        If Not objCurrentClerk Is Nothing Then
            objClerkSecurityRec = New cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If
        If Not objClerkSecurityRec Is Nothing Then

            If objClerkSecurityRec.m_lSecurityLevel > 0 Then bAllowLocalMode = objClerkSecurityRec.m_bAllowedToSelectLocalMode

        End If

        ConnectToTrackMaster(bConnectError, True, bAllowLocalMode, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            m_eTrackMasterResult.TcpTrackMaster.ResetTrackLocksForTill(lTerminalNo, objCurrentClerk)
        End If

    End Sub

    ''' <summary>
    ''' First clears OnEcr on the local tracking record. The master is only asked if that local
    ''' update did not succeed, so bResetClerkLock and iTerminalNo only matter on the master path.
    ''' </summary>
    Public Function ResetTrackLocksForTrack(ByRef bConnectError As Boolean, ByVal iTerminalNo As Integer, ByVal szTransGUID As String, ByRef objCurrentClerk As cClerkRec, ByVal bResetClerkLock As Boolean, ByVal objThisEcr As cECRRec, bUnattended As Boolean, szAppPath As String) As Boolean

        Dim lClerkID As Long = 0
        Dim bOk As Boolean = False

        Dim bAllowLocalMode As Boolean = True
        Dim objClerkSecurityRec As cClerkSecurityRec = Nothing
        If Not objCurrentClerk Is Nothing Then
            objClerkSecurityRec = New cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If
        If Not objClerkSecurityRec Is Nothing Then
            If objClerkSecurityRec.m_lSecurityLevel > 0 Then bAllowLocalMode = objClerkSecurityRec.m_bAllowedToSelectLocalMode
        End If

        ' Without a current clerk, the master receives clerk ID 0.
        If Not objCurrentClerk Is Nothing Then
            lClerkID = objCurrentClerk.ClerkID
        End If

        Dim tblTrack As New cTrackingMaster
        Dim objFindTrackResult As cTrackingMaster.cFindTrackResult = tblTrack.FindTrack(True, szTransGUID, False, False)

        If objFindTrackResult.m_bError = False Then

            If objFindTrackResult.m_bFound = True Then
                tblTrack.Edit()
                tblTrack.SetFields("OnEcr", 0)
                bOk = tblTrack.Update()

            End If
        End If

        tblTrack.Close()

        ' Not found, a lookup error and a failed update all fall through to the master request.
        If bOk = False Then

            ConnectToTrackMaster(bConnectError, True, bAllowLocalMode, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

            If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                bOk = m_eTrackMasterResult.TcpTrackMaster.ResetTrackLocksForTrack(iTerminalNo, szTransGUID, lClerkID, bResetClerkLock)
            End If

        End If

        Return bOk

    End Function

    ''' <summary>
    ''' With bAllTills False, the master clears its own tracks. With True, each online terminal in
    ''' the IRC table is asked directly. The result becomes False only when a connected terminal
    ''' reports failure; terminals that cannot be reached do not change the result.
    ''' </summary>
    Public Function ClearAllTracks(bAllTills As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, bUnattended As Boolean, szAppPath As String) As Boolean

        Dim bResult As Boolean = True
        If bAllTills = False Then

            ConnectToTrackMaster(False, True, True, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

            If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
                bResult = m_eTrackMasterResult.TcpTrackMaster.ClearAllTracks()
            Else
                bResult = False
            End If

            Return bResult

        Else

            Dim IRC As New cIRCFile
            Dim objTestEcr As New cECRRec
            ' A single client is reused for every terminal, and Disconnect is called after each
            ' attempt even when Connect failed.
            Dim tcpClient1 As New cTCPClient2(gblOptions.szAppPath, objThisEcr)

            IRC.Find(-1, True)
            While IRC.EOF = False

                objTestEcr.InitFromIRCDatabase(IRC)
                If objTestEcr.OnLine = True Then
                    If tcpClient1.Connect(objTestEcr, 16000) = True Then
                        If tcpClient1.ClearAllTracks() = False Then
                            bResult = False
                        End If

                    End If
                    tcpClient1.Disconnect()

                End If

                IRC.MoveNext()
            End While

            IRC.Close()

            Return bResult

        End If

    End Function

    ''' <summary>
    ''' Uses the same clerk-security rule for local mode as the other reset methods, then asks the
    ''' master to reset bill numbers. If there is no master, nothing happens.
    ''' </summary>
    Public Sub ResetBillNumber(bWantConnectError As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, bUnattended As Boolean, szAppPath As String)

        Dim objClerkSecurityRec As cClerkSecurityRec = Nothing
        If Not objCurrentClerk Is Nothing Then
            objClerkSecurityRec = New cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If
        Dim bAllowLocalMode As Boolean = True
        If Not objClerkSecurityRec Is Nothing Then

            If objClerkSecurityRec.m_lSecurityLevel > 0 Then bAllowLocalMode = objClerkSecurityRec.m_bAllowedToSelectLocalMode

        End If

        ConnectToTrackMaster(bWantConnectError, True, bAllowLocalMode, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            m_eTrackMasterResult.TcpTrackMaster.ResetBillNumbers()
        End If

    End Sub

    ''' <summary>
    ''' Same as ResetBillNumber, except the master resets ticket numbers instead.
    ''' </summary>
    Public Sub ResetTicketNumber(bWantConnectError As Boolean, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, bUnattended As Boolean, szAppPath As String)

        Dim objClerkSecurityRec As cClerkSecurityRec = Nothing
        If Not objCurrentClerk Is Nothing Then
            objClerkSecurityRec = New cClerkSecurity().FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If
        Dim bAllowLocalMode As Boolean = True
        If Not objClerkSecurityRec Is Nothing Then

            If objClerkSecurityRec.m_lSecurityLevel > 0 Then bAllowLocalMode = objClerkSecurityRec.m_bAllowedToSelectLocalMode

        End If

        ConnectToTrackMaster(bWantConnectError, True, bAllowLocalMode, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            m_eTrackMasterResult.TcpTrackMaster.ResetTicketNumbers()
        End If

    End Sub

    ''' <summary>
    ''' Gets the next number of type eType from the master when connected. Otherwise it builds one
    ''' locally by putting the terminal number, padded to three digits, in front of the local
    ''' control counter.
    ''' </summary>
    Public Function NextNumber(ByVal eType As cControl.ControlTypes, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, bUnattended As Boolean, szAppPath As String) As Long
        Dim lResult As Long = 0

        ' Reconnects only when not already connected, and does not request a connect error.
        If IsConnected = False Then
            ConnectToTrackMaster(False, False, True, Nothing, cLog.eLogType.PosLink, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
        End If

        If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            lResult = m_eTrackMasterResult.TcpTrackMaster.NextOrderNo(eType, 0)
        Else
            Dim szResult As String

            szResult = CStr(New cControl().NextNumber(eType))
            'Must be 8 digit for printing - must be 3 digit ecr no + 5 digit billnumber
            szResult = objThisEcr.EcrNo.ToString.PadLeft(3, "0"c) & szResult

            ' If the joined text cannot be converted to Long, for example because it is too long,
            ' the result is 0.
            Try
                lResult = CLng(szResult)
            Catch ex As Exception
                lResult = 0
            End Try
        End If

        Return lResult

    End Function

End Class
