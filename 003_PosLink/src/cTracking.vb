' Opens, creates and re-keys tracks (stored open transactions) in the local tracking database, and
' reaches the track master terminal for checks, bill numbers and GUID changes. OpenTrack_Local
' finds a track record by GUID, by bill number and offset, or by offset with clerk pickup. It then
' sorts out EFT locks, other terminals and clerk locks, may create and serialise a new
' transaction, claims the record for this terminal and deserialises the track file. Each remote
' call first runs ConnectToTrackMaster, then reads TcpTrackMaster from the shared
' m_eTrackMasterResult, and always ends with Disconnect. VerifyTrackMaster and UpdateControlText
' re-run themselves on the UI thread through Invoke when called from another thread.
Imports EposComms.cTCPClient2
Imports System.Threading
Partial Public Class cTracking

    ''' <summary>
    ''' Shared cache behind MasterTerminal, held by every instance; it stays Nothing until the
    ''' property is first read.
    ''' </summary>
    Public Shared m_objMasterTerminal As EposDatabase.cECRRec = Nothing


    ' It is possible that a thread trying to talk to the TrackMaster could be blocked so never get back to the original calling TCPSession
    ' (as a result of failed comuns) and so this flag tells us we have a fully flushed connection from any previous out of date info
    Public Shared m_objSendFailedTrackCommsLock As Object = New Object

    Public Shared ReadOnly Property MasterTerminal() As EposDatabase.cECRRec
        Get
            ' The first read builds the record from this terminal's ECR record and shares it once it
            ' is filled (another thread reading it meanwhile, as the posting thread does, would take an
            ' empty record for no master). Later reads return the same instance without
            ' re-initialising it.
            Dim objMaster As EposDatabase.cECRRec = m_objMasterTerminal
            If objMaster Is Nothing Then
                objMaster = New EposDatabase.cECRRec
                InitMasterTerminal(gblOptions.cThisECR, objMaster)
                m_objMasterTerminal = objMaster
            End If
            Return objMaster
        End Get
    End Property

    ''' <summary>
    ''' Has the same signature as VerifyTrackMaster, so the method can hand itself to Form.Invoke
    ''' with its arguments packed in an object array.
    ''' </summary>
    Delegate Function DelegateVerifyTrackMaster(ByVal objJournal As CustomControl.CustomJournal, ByVal objBaseForm As Form, ByRef objLabel As Label, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean


    ''' <summary>
    ''' Matches UpdateControlText so Control.Invoke can re-enter it on the control's own thread.
    ''' </summary>
    Private Delegate Sub DelegateUpdateControlText(ByVal objControl As Control, ByVal szText As String)

    ''' <summary>
    ''' Maps a track type to its localised word, falling back to "Track" for any type other than
    ''' clerk, table or tab.
    ''' </summary>
    Private Shared Function TrackDesc(ByVal etype As EposDatabase.cTransaction.eTrackType) As String
        Select Case etype
            Case EposDatabase.cTransaction.eTrackType.eClerk
                Return EposDatabase.cUsrTxt.Txt("Clerk")
            Case EposDatabase.cTransaction.eTrackType.eTable
                Return EposDatabase.cUsrTxt.Txt("Table")
            Case EposDatabase.cTransaction.eTrackType.eTabs
                Return EposDatabase.cUsrTxt.Txt("Tab")
            Case Else
                Return EposDatabase.cUsrTxt.Txt("Track")
        End Select
    End Function

    ''' <summary>
    ''' Sets a control's text from any thread; a Nothing control is ignored. Off the UI thread it
    ''' re-invokes itself synchronously on the control's thread, and any exception from that Invoke
    ''' is swallowed, so a failed label update does not stop the caller.
    ''' </summary>
    Private Sub UpdateControlText(ByVal objControl As Control, ByVal szText As String)
        If (Not (objControl Is Nothing)) Then
            If (objControl.InvokeRequired) Then
                Dim d As New DelegateUpdateControlText(AddressOf UpdateControlText)
                Try
                    objControl.Invoke(d, New Object() {objControl, szText})
                Catch ex As Exception
                End Try
            Else
                objControl.Text = szText
                ' Update repaints at once, so the new text appears even while the UI thread goes
                ' on with slow work such as the connection attempt or the sleep in
                ' VerifyTrackMaster.
                objControl.Update()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when ConnectToTrackMaster leaves a TcpTrackMaster in m_eTrackMasterResult,
    ''' and reports the state on objLabel. On a background thread it calls itself through the form's
    ''' Invoke; if that Invoke throws, the catch falls through and the function returns its default,
    ''' False.
    ''' </summary>
    Public Function VerifyTrackMaster(ByVal objJournal As CustomControl.CustomJournal, ByVal objBaseForm As Form, ByRef objLabel As Label, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean
        Dim bInvokeRequired As Boolean = False

        If (Not objBaseForm Is Nothing) Then
            Try
                ' A failure reading InvokeRequired is treated as "no marshalling needed", so the
                ' check then runs on the calling thread.
                bInvokeRequired = objBaseForm.InvokeRequired
            Catch ex As Exception
                bInvokeRequired = False
            End Try
        End If

        If bInvokeRequired Then
            Try
                Dim d As New DelegateVerifyTrackMaster(AddressOf VerifyTrackMaster)
                ' Invoke returns Object; it is converted to the Boolean result of the nested call
                ' made on the UI thread.
                Return objBaseForm.Invoke(d, New Object() {objJournal, objBaseForm, objLabel, objCurrentClerk, objThisEcr, bUnattended, szAppPath})

            Catch ex As Exception
            End Try
        Else

            ConnectToTrackMaster(False, True, True, Nothing, EposDatabase.cLog.eLogType.cLogNetTrack, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            If (Not (m_eTrackMasterResult.TcpTrackMaster Is Nothing)) Then
                ' Shows the number of the master ECR that actually answered, taken from
                ' m_eTrackMasterResult.MasterECRUsed.
                UpdateControlText(objLabel, EposDatabase.cUsrTxt.Txt("Master Terminal #1 ON-LINE", CStr(m_eTrackMasterResult.MasterECRUsed)))
                VerifyTrackMaster = True
            Else
                UpdateControlText(objLabel, EposDatabase.cUsrTxt.Txt("Master Terminal OFF-LINE"))
                ' Holds the thread for 300 ms after writing OFF-LINE, so the label stays visible
                ' before the caller goes on.
                Thread.Sleep(300)
                VerifyTrackMaster = False
            End If

            ' Runs on both outcomes, so the check never leaves a track master connection open.
            Disconnect()
        End If

    End Function

    ''' <summary>
    ''' Returns the next bill number from one of two sources, chosen by the global option. With the
    ''' option set it asks the track master and returns 0 if no connection is made. Otherwise it
    ''' builds a cTCPSession with no TcpClient and asks it directly. lMaxBillNo is passed to either
    ''' source unchanged.
    ''' </summary>
    Private Function GetBillNo(ByVal lMaxBillNo As Long, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Long
        GetBillNo = 0
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.cAllocateBillNumbersOnTrackmaster) Then
            ConnectToTrackMaster(False, False, True, Nothing, EposDatabase.cLog.eLogType.cLogNetTrack, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            If (Not (m_eTrackMasterResult.TcpTrackMaster Is Nothing)) Then
                GetBillNo = m_eTrackMasterResult.TcpTrackMaster.NextOrderNo(EposDatabase.cControl.ControlTypes.cControlNextBillNumber, lMaxBillNo)
            End If
            Disconnect()
        Else
            ' Uses the global application path here, not the szAppPath parameter used on the track
            ' master path.
            Dim szAppPath2 As String = gblOptions.szAppPath
            Dim objClient As System.Net.Sockets.TcpClient = Nothing
            Dim objTCP As New EposComms.cTCPSession(szAppPath2, objClient, False, False, objThisEcr)
            GetBillNo = objTCP.NextOrderNo(EposDatabase.cControl.ControlTypes.cControlNextBillNumber, False, lMaxBillNo)
        End If
    End Function

    ''' <summary>
    ''' Core local open. The mode depends on lBillNo and szTrackGUID. With lBillNo &gt; -1 the track
    ''' is found by GUID if one is given, otherwise by location, type, offset and bill number. With
    ''' lBillNo at -1 a clerk-pickup search is used, again by GUID when given. An empty szMsg means
    ''' success throughout. Flags set alongside a message pick the return code, and any other
    ''' message comes back as eResultAlreadyOpenOnOtherECR.
    ''' </summary>
    Public Function OpenTrack_Local(ByVal iLocation As Integer, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal eType As EposDatabase.cTransaction.eTrackType, ByVal lOffset As Long, ByVal lBillNo As Long,
                                    ByVal bAutoAssignBillNo As Boolean,
                                    ByVal bSaleSuspended As Boolean,
                                    ByVal bTraining As Boolean,
                                    ByVal bFloatInLocationOnly As Boolean,
                                    ByVal szSeatKey As String,
                                    ByVal szTrackDesc As String,
                                    ByVal szTrackGUID As String, ByVal lClerkLockedToTrack As Long,
                                    ByVal bCreateIfnotExist As Boolean,
                                    ByVal bIgnoreClerkNextPickup As Boolean,
                                    ByVal bEngineer As Boolean,
                                    ByVal bFloatSystemEnabled As Boolean,
                                    ByVal objThisEcr As EposDatabase.cECRRec,
                                    bUnattended As Boolean, szAppPath As String, eLogID As EposDatabase.cLog.eLogType) As TrackResult


#Region "Local Variables"
        Dim objResult As New EposComms.cTCPClient2.TrackResult
        ' objTrans stays Nothing unless a new transaction is created below; otherwise it is
        ' deserialised from the track file at the end.
        objResult.objTrans = Nothing

        Dim szMsg As String = String.Empty
        Dim lOnThisEcr As Long = 0
        Dim lLockedToClerk As Long = 0
        Dim lForClerk As Long = 0
        Dim bAlreadyLocked As Boolean = False
        Dim bMultipleSuspendedSales As Boolean = False
        Dim bNoTrackFileForRequest As Boolean = False
        Dim bCreationResult As Boolean = False
        Dim szTrackFileName As String = String.Empty
        Dim lSize As Long = 0
        Dim lClerk As Long
        Dim objTrackMaster As New EposDatabase.cTrackingMaster
        Dim objClerk As New EposDatabase.cClerk
        Dim objInUseBy As EposDatabase.cClerkRec
        Dim lItemsOnTrack As Long = 0
        Dim iEFTLockedByECR As Integer = 0
        Dim ListOfFilestoDelete As ArrayList = New ArrayList
        Dim lMaxBillNo As Long = 0
        Dim szTrackPreDesc As String = ""
        Dim eFindResult As EposDatabase.cTrackingMaster.cFindTrackResult
        Dim FindResultWithPickup As EposDatabase.cTrackingMaster.cFindTrackResult

#End Region ' Local Variables

        ' Only used when a new track needs an auto-assigned bill number through GetBillNo.
        lMaxBillNo = EposDatabase.cGlobalOptions.GetOption.MaxBillNo
        szTrackPreDesc = ""


        ' Builds the localised prefix, such as the "Table #1" text with lOffset as its argument
        ' for a table, which every message below starts with and which is returned as
        ' TrackDescription.
        Select Case eType
            Case EposDatabase.cTransaction.eTrackType.eTabs
                szTrackPreDesc = (EposDatabase.cUsrTxt.Txt("Tab #1", lOffset))
            Case EposDatabase.cTransaction.eTrackType.eClerk
                szTrackPreDesc = (EposDatabase.cUsrTxt.Txt("Clerk #1", lOffset))
            Case EposDatabase.cTransaction.eTrackType.eTable
                szTrackPreDesc = (EposDatabase.cUsrTxt.Txt("Table #1", lOffset))
            Case Else
                szTrackPreDesc = (EposDatabase.cUsrTxt.Txt("Track #1", lOffset))
        End Select
        objResult.TrackDescription = szTrackPreDesc


        ' Bill-number mode covers any lBillNo of 0 or more, so a bill number of 0 still takes this
        ' branch rather than the offset-only search below.
        If lBillNo > -1 Then

            ' ***********************************GET USING TRACK BILL NUMBER & OFFSET***********************************
            If szTrackGUID.Length > 0 Then
                ' A GUID lookup ignores location, type, offset and bill number completely.
                eFindResult = objTrackMaster.FindTrack(True, szTrackGUID, False, False)

                If (Not eFindResult.m_bError) Then
                    If eFindResult.m_bFound Then
                        EposDatabase.cLog.Log(szAppPath, eLogID, "Got OpenTrack From Local Type: " & eType & " Offset: " & lOffset & " Guid: " & szTrackGUID, EposDatabase.cLog.SeverityLevel.Information)

                        ' Any positive value returned here is reported as the terminal the track
                        ' is open on; zero lets the open go ahead.
                        lOnThisEcr = objTrackMaster.TrackInUse(objThisEcr.EcrNo)
                        lLockedToClerk = objTrackMaster.TrackLockedToClerk(objCurrentClerk.ClerkID, lClerkLockedToTrack)
                        lItemsOnTrack = objTrackMaster.LongValue("ItemCount")
                        iEFTLockedByECR = objTrackMaster.IntValue("EFTLockedByECR")

                        ' An EFT lock is checked first. Because szMsg is then set, the terminal
                        ' and clerk checks below are skipped, and the track's file name and the
                        ' locking terminal are still passed back.
                        If iEFTLockedByECR > 0 Then
                            If objThisEcr.BillManagerEFTMediaNo > 0 Then
                                szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is EFT Locked By PED")
                            Else
                                szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is EFT Locked On Ecr #1", iEFTLockedByECR)
                            End If
                            objResult.szFileName = CType(objTrackMaster.Fields("TrackFileName"), String)
                            objResult.LockedOnEcr = iEFTLockedByECR
                            objResult.EFTLockedOnECR = iEFTLockedByECR
                        End If


                        ' Set whenever a record was found; later it makes the claim step edit the
                        ' existing row, where a new track gets a fresh row instead.
                        bAlreadyLocked = True
                        If szMsg.Length = 0 Then
                            If lOnThisEcr > 0 Then
                                ' The clerk due to pick the track up next is returned to the
                                ' caller as LockedToClerk with the failure.
                                lForClerk = CType(objTrackMaster.Fields("ClerkForNextPickup"), Long)
                                szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Open On Terminal: #1", lOnThisEcr)
                            Else
                                If lLockedToClerk > 0 Then
                                    lForClerk = lLockedToClerk
                                    ' If the clerk is not in the cache, the message shows the bare
                                    ' clerk ID in place of number and name.
                                    objInUseBy = objClerk.FindCache(lLockedToClerk)
                                    If objInUseBy Is Nothing Then
                                        szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Locked To Clerk: #1", lLockedToClerk)
                                    Else
                                        szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Locked To Clerk: #1", objInUseBy.ClerkNumberAndName)
                                    End If
                                Else
                                    ' The file name is read only when the track is free; every
                                    ' other path leaves it empty and sets a message, so the file
                                    ' check below is skipped.
                                    szTrackFileName = CType(objTrackMaster.Fields("TrackFileName"), String)   ' Only get the filename on a score
                                End If
                            End If
                        End If
                    Else
                        ' Not found: a new transaction is created only when the caller asks for
                        ' it, otherwise the result is eResultNoTrackFile.
                        If bCreateIfnotExist Then
                            objResult.objTrans = New EposDatabase.cTransaction(eType, lOffset, objCurrentClerk.ClerkID, objThisEcr.EcrNo, bTraining, iLocation, objCurrentClerk.EngineerClerk, 0)
                            objResult.objTrans.LocalMode = True
                            objResult.objTrans.LockedToClerk = lClerkLockedToTrack
                            ' An explicit bill number wins. Auto-assignment runs only while the
                            ' bill number is still below 1, for example when lBillNo is 0 and
                            ' bAutoAssignBillNo is True.
                            If lBillNo > 0 Then objResult.objTrans.BillNo = lBillNo
                            If bAutoAssignBillNo And objResult.objTrans.BillNo < 1 Then
                                objResult.objTrans.BillNo = GetBillNo(lMaxBillNo, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
                            End If
                            ' Serialize returns the size written. A size of 0 or less is treated
                            ' as failure, and the message is then returned as
                            ' eResultAlreadyOpenOnOtherECR with LockedOnEcr 0.
                            lSize = objResult.objTrans.Serialize((objResult.objTrans).TrackFileName(szAppPath), Nothing)
                            If (lSize <= 0) Then
                                szMsg = EposDatabase.cUsrTxt.Txt("Cannot Create New Track")
                                szTrackFileName = String.Empty
                                bCreationResult = False
                            Else
                                objResult.bNewTransCreated = True
                                szMsg = String.Empty
                                ' The new transaction's GUID becomes the track file name, both for
                                ' the file check and for the TrackFileName column of the row added
                                ' below.
                                szTrackFileName = objResult.objTrans.TransactionGUID
                                bCreationResult = True
                            End If
                            lItemsOnTrack = 0
                        Else
                            lOnThisEcr = 0
                            szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Does Not Exist")
                            bNoTrackFileForRequest = True
                        End If
                    End If
                Else
                    ' A database error during the GUID lookup is passed back word for word,
                    ' flagged as a missing track.
                    lOnThisEcr = 0
                    szMsg = eFindResult.m_szError
                    bNoTrackFileForRequest = True
                End If
            Else
                ' The found record is used at once here; m_bError is not examined on this path.
                eFindResult = objTrackMaster.FindTrack(True, iLocation, eType, lOffset, lBillNo, False, bSaleSuspended, bTraining, bFloatInLocationOnly, False)

                If eFindResult.m_bFound Then
                    EposDatabase.cLog.Log(szAppPath, eLogID, "Got OpenTrack From Local Type: " & eType & " Offset: " & lOffset & " Location: " & iLocation & " BillNo: " & lBillNo & " SaleSuspended: " & bSaleSuspended & " Training: " & bTraining & " FloatInLocationOnly: " & bFloatInLocationOnly)

                    ' The checks below are the same as in the GUID branch: EFT lock first, then
                    ' open terminal, then clerk lock.
                    lOnThisEcr = objTrackMaster.TrackInUse(objThisEcr.EcrNo)
                    lLockedToClerk = objTrackMaster.TrackLockedToClerk(objCurrentClerk.ClerkID, lClerkLockedToTrack)
                    lItemsOnTrack = CType(objTrackMaster.Fields("ItemCount"), Long)
                    iEFTLockedByECR = CType(objTrackMaster.Fields("EFTLockedByECR"), Integer)

                    If iEFTLockedByECR > 0 Then
                        If objThisEcr.BillManagerEFTMediaNo > 0 Then
                            szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is EFT Locked By PED")
                        Else
                            szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is EFT Locked On Ecr: #1", iEFTLockedByECR)
                        End If
                        objResult.szFileName = CType(objTrackMaster.Fields("TrackFileName"), String)
                        objResult.LockedOnEcr = iEFTLockedByECR
                        objResult.EFTLockedOnECR = iEFTLockedByECR
                    End If


                    bAlreadyLocked = True
                    If szMsg.Length = 0 Then
                        If lOnThisEcr > 0 Then
                            lForClerk = CType(objTrackMaster.Fields("ClerkForNextPickup"), Long)
                            szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Open On Terminal: #1", lOnThisEcr)
                        Else
                            If lLockedToClerk > 0 Then
                                lForClerk = lLockedToClerk
                                objInUseBy = objClerk.FindCache(lLockedToClerk)
                                If objInUseBy Is Nothing Then
                                    szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Locked To Clerk: #1", lLockedToClerk)
                                Else
                                    szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Locked To Clerk: #1", objInUseBy.ClerkNumberAndName)
                                End If
                            Else
                                szTrackFileName = CType(objTrackMaster.Fields("TrackFileName"), String)   ' Only get the filename on a score
                            End If
                        End If
                    End If
                Else
                    ' Same creation steps as in the GUID branch.
                    If bCreateIfnotExist Then
                        objResult.objTrans = New EposDatabase.cTransaction(eType, lOffset, objCurrentClerk.ClerkID, objThisEcr.EcrNo, bTraining, iLocation, objCurrentClerk.EngineerClerk, 0)
                        objResult.objTrans.LocalMode = True
                        objResult.objTrans.LockedToClerk = lClerkLockedToTrack
                        If lBillNo > 0 Then objResult.objTrans.BillNo = lBillNo
                        If bAutoAssignBillNo And objResult.objTrans.BillNo < 1 Then
                            objResult.objTrans.BillNo = GetBillNo(lMaxBillNo, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
                        End If
                        lSize = objResult.objTrans.Serialize((objResult.objTrans).TrackFileName(szAppPath), Nothing)
                        If (lSize <= 0) Then
                            szMsg = EposDatabase.cUsrTxt.Txt("Cannot Create New Track")
                            szTrackFileName = String.Empty
                            bCreationResult = False
                        Else
                            objResult.bNewTransCreated = True
                            szMsg = String.Empty
                            szTrackFileName = objResult.objTrans.TransactionGUID
                            bCreationResult = True
                        End If
                        lItemsOnTrack = 0
                    Else
                        lOnThisEcr = 0
                        szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Does Not Exist")
                        bNoTrackFileForRequest = True
                    End If
                End If
            End If
            ' ***********************************END GET USING TRACK BILL NUMBER & OFFSET***********************************


        Else
            ' ***********************************GET USING OFFSET********************************************************************

            If bIgnoreClerkNextPickup = False Then
                ' Unless pickup is ignored, a clerk track uses its offset as the clerk number for
                ' the pickup search. Any other type keeps lClerk at its default of 0.
                If eType = EposDatabase.cTransaction.eTrackType.eClerk Then
                    lClerk = lOffset
                End If
            Else
                lClerk = 0
            End If


            If szTrackGUID.Length > 0 Then
                FindResultWithPickup = objTrackMaster.FindTrack(True, szTrackGUID, False, False)
            Else
                ' A bill number of -1 searches across all bill numbers for this location, type and
                ' offset.
                FindResultWithPickup = objTrackMaster.FindTrackWithClerkPickup(True, iLocation, eType, lOffset, -1, False, bSaleSuspended, bTraining, bFloatInLocationOnly, False, lClerk)
            End If

            If (Not FindResultWithPickup.m_bError) Then

                If FindResultWithPickup.m_bFound Then
                    ' Exactly one match is opened. Several matches are not opened and are listed
                    ' instead.
                    If objTrackMaster.RecordCount = 1 Then
                        ' Here the in-use check also receives the pickup clerk.
                        lOnThisEcr = objTrackMaster.TrackInUse(objThisEcr.EcrNo, lClerk)
                        lLockedToClerk = objTrackMaster.TrackLockedToClerk(objCurrentClerk.ClerkID, lClerkLockedToTrack)
                        lItemsOnTrack = CType(objTrackMaster.Fields("ItemCount"), Long)
                        iEFTLockedByECR = CType(objTrackMaster.Fields("EFTLockedByECR"), Integer)
                        ' In this branch the terminal and clerk checks run even after an EFT lock
                        ' message, and replace it when they apply.
                        If iEFTLockedByECR > 0 Then
                            If objThisEcr.BillManagerEFTMediaNo > 0 Then
                                szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is EFT Locked By PED")
                            Else
                                szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is EFT Locked On Ecr: #1", iEFTLockedByECR)
                            End If
                            objResult.szFileName = CType(objTrackMaster.Fields("TrackFileName"), String)
                            objResult.LockedOnEcr = iEFTLockedByECR
                            objResult.EFTLockedOnECR = iEFTLockedByECR
                        End If

                        bAlreadyLocked = True
                        If lOnThisEcr > 0 Then
                            lForClerk = CType(objTrackMaster.Fields("ClerkForNextPickup"), Long)
                            szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Open On Terminal: #1", lOnThisEcr)
                        Else
                            If lLockedToClerk > 0 Then
                                lForClerk = lLockedToClerk
                                objInUseBy = objClerk.FindCache(lLockedToClerk)
                                If objInUseBy Is Nothing Then
                                    szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Locked To Clerk: #1", lLockedToClerk)
                                Else
                                    szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Is Locked To Clerk: #1", objInUseBy.ClerkNumberAndName)
                                End If
                            Else
                                szTrackFileName = CType(objTrackMaster.Fields("TrackFileName"), String)
                            End If
                        End If
                    Else
                        ' Each matching record appends its ReplyString to szMsg. The joined text
                        ' is returned in szFileName with eResultMultipleSuspendedSales.
                        bMultipleSuspendedSales = True
                        Do While objTrackMaster.EOF = False
                            szMsg &= objTrackMaster.ReplyString(objThisEcr.EcrNo)
                            objTrackMaster.MoveNext()
                        Loop
                    End If
                Else
                    ' Same creation steps as in the bill-number branches.
                    If bCreateIfnotExist Then
                        objResult.objTrans = New EposDatabase.cTransaction(eType, lOffset, objCurrentClerk.ClerkID, objThisEcr.EcrNo, bTraining, iLocation, objCurrentClerk.EngineerClerk, 0)
                        objResult.objTrans.LocalMode = True
                        objResult.objTrans.LockedToClerk = lClerkLockedToTrack
                        If lBillNo > 0 Then objResult.objTrans.BillNo = lBillNo
                        If bAutoAssignBillNo And objResult.objTrans.BillNo < 1 Then
                            objResult.objTrans.BillNo = GetBillNo(lMaxBillNo, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
                        End If
                        lSize = objResult.objTrans.Serialize((objResult.objTrans).TrackFileName(szAppPath), Nothing)
                        If (lSize <= 0) Then
                            szMsg = EposDatabase.cUsrTxt.Txt("Cannot Create New Track")
                            szTrackFileName = String.Empty
                            bCreationResult = False
                        Else
                            objResult.bNewTransCreated = True
                            szMsg = String.Empty
                            szTrackFileName = objResult.objTrans.TransactionGUID
                            bCreationResult = True
                        End If
                        lItemsOnTrack = 0
                    Else
                        lOnThisEcr = 0
                        szMsg = szTrackPreDesc & EposDatabase.cUsrTxt.Txt(" Does Not Exist")
                        bNoTrackFileForRequest = True
                    End If
                End If
            Else
                ' A lookup error here does not set bNoTrackFileForRequest, so it comes back as
                ' eResultAlreadyOpenOnOtherECR with the error text in szError.
                lOnThisEcr = 0
                szMsg = FindResultWithPickup.m_szError
            End If
            ' ***********************************END GET USING OFFSET***********************************
        End If


        '*********************************CHECK FILE EXISTS****************************************
        If szMsg.Length = 0 Then
            ' Only checked once every step before it succeeded. szAppPath must end with a path
            ' separator, since the path is joined directly, for example szAppPath & "TRACKS\" &
            ' GUID & ".Bin". A missing file fails the open and queues the record for deletion at
            ' the end.
            If EposDatabase.cUtilities.FileExists(szAppPath & "TRACKS\" & szTrackFileName & ".Bin") = False Then
                szMsg = "File: " & szAppPath & "TRACKS\" & szTrackFileName & ".Bin Not Found"
                ListOfFilestoDelete.Add(szTrackFileName)
            End If
        End If
        '*********************************END CHECK FILE EXISTS****************************************

        '*******************************TRACKMASTER STUFF**********************************************
        If szMsg.Length = 0 Then
            ' A new track gets a fully populated row owned by this terminal. A found track only
            ' has OnEcr set to this terminal to claim it.
            If bAlreadyLocked = False Then
                objTrackMaster.AddNew()
                objTrackMaster.SetFields("Offset", lOffset)
                objTrackMaster.SetFields("TrackType", eType)
                objTrackMaster.SetFields("TrackFileName", szTrackFileName)
                objTrackMaster.SetFields("OnEcr", objThisEcr.EcrNo)
                objTrackMaster.SetFields("TimeCreated", Now)
                objTrackMaster.SetFields("TimeLastStored", Now)
                objTrackMaster.SetFields("TimeBillPrinted", EposDatabase.cUtilities.MakeDate(1, 1, 1900))
                objTrackMaster.SetFields("SubTotal", 0)
                objTrackMaster.SetFields("ClerkLastUsed", objCurrentClerk.ClerkID)
                objTrackMaster.SetFields("ItemCount", 0)
                objTrackMaster.SetFields("IsBackup", False)
                objTrackMaster.SetFields("Location", iLocation)
                objTrackMaster.SetFields("SaleSuspend", bSaleSuspended)
                objTrackMaster.SetFields("Training", bTraining)
                objTrackMaster.SetFields("SeatsAssigned", szSeatKey)
                objTrackMaster.SetFields("TrackDesc", szTrackDesc)
                objTrackMaster.SetFields("LocalTrack", True)
                objTrackMaster.SetFields("LockedToClerk", lClerkLockedToTrack)
                objTrackMaster.SetFields("Engineer", bEngineer)
                objTrackMaster.SetFields("SeatsAssigned", String.Empty)      'IS FORCED TO ZERO BECAUSE OF ADDNEW BUG 
                If lBillNo = -1 Then lBillNo = 0            ' As with locking to local a track, we need a bill number of at least 0 so the track can be identified...
                objTrackMaster.SetFields("BillNo", lBillNo)
                objTrackMaster.SetFields("Covers", 0)
                ' A failed row write turns the result into a failure even though the track file
                ' may already have been written.
                If (Not objTrackMaster.Update) Then szMsg = EposDatabase.cUsrTxt.Txt("Cannot Update Database On Trackmaster") & vbNewLine & objTrackMaster.GetLastError.Description
            Else
                objTrackMaster.Edit()
                objTrackMaster.SetFields("OnEcr", objThisEcr.EcrNo)
                If (Not objTrackMaster.Update) Then szMsg = EposDatabase.cUsrTxt.Txt("Cannot Update Database On Trackmaster") & vbNewLine & objTrackMaster.GetLastError.Description
            End If
        End If
        ' Closed on every path. Later FindTrack calls reopen the table and close it again
        ' themselves.
        objTrackMaster.Close()
        '*********************************END TRACKMASTER STUFF****************************************

        '***************************DEAL WITH RESULTS****************************************************
        If szMsg.Length = 0 Then
            objResult.eReturn = eNumTrackResultReturnCodes.eResultGoodResult
            objResult.szFileName = szTrackFileName
            objResult.lFileSize = lSize
            objResult.bNewTransCreated = bCreationResult
            objResult.lItemsOnTrack = lItemsOnTrack
        Else
            ' eResultNoTrackFile and eResultMultipleSuspendedSales return their text in
            ' szFileName, not szError, so callers must read it from there.
            If bNoTrackFileForRequest Then
                objResult.eReturn = eNumTrackResultReturnCodes.eResultNoTrackFile
                objResult.szFileName = szMsg
                objResult.lItemsOnTrack = lItemsOnTrack
            Else
                If bMultipleSuspendedSales Then
                    objResult.eReturn = eNumTrackResultReturnCodes.eResultMultipleSuspendedSales
                    objResult.szFileName = szMsg
                    objResult.lItemsOnTrack = lItemsOnTrack
                Else
                    ' Every other failure lands here: open elsewhere, clerk or EFT lock, creation,
                    ' file and database errors.
                    objResult.eReturn = eNumTrackResultReturnCodes.eResultAlreadyOpenOnOtherECR
                    objResult.LockedOnEcr = CType(lOnThisEcr, Integer)
                    objResult.LockedToClerk = lForClerk
                    objResult.szError = szMsg
                    objResult.lItemsOnTrack = lItemsOnTrack
                End If
            End If
        End If

        ' Filled by Deserialize with details when the track file cannot be read.
        Dim szLogMessage As String

        '***************************DEAL WITH RESULTS****************************************************
        If objResult.eReturn = eNumTrackResultReturnCodes.eResultGoodResult Then
            'DeSerialise to see if its got sommat in it at all
            If eType = EposDatabase.cTransaction.eTrackType.eClerk And bSaleSuspended = False Then
                ' We may have just serialised and updated trackmaster, but at this point will be a good time so see if the clerk has a suspend sale on the table
                eFindResult = objTrackMaster.FindTrack(True, iLocation, eType, lOffset, -1, False, True, bTraining, bFloatInLocationOnly, True)
                If eFindResult.m_bFound = True Then objResult.bHasASuspendedSale = True
                ' Closes the table reopened by the suspended-sale search.
                objTrackMaster.Close()
            End If

            szLogMessage = ""

            ' A transaction created in this call is reused as it is; otherwise the track is loaded
            ' from its file. On a read failure the result becomes
            ' eResultCantReadFromTrackmasterFile, but the row claimed above keeps this terminal in
            ' OnEcr.
            If objResult.objTrans Is Nothing Then
                objResult.objTrans = EposDatabase.cTransaction.Deserialize(szAppPath & "TRACKS\" & szTrackFileName & ".Bin", False, szLogMessage)
            End If
            If objResult.objTrans Is Nothing Then
                objResult.szError = EposDatabase.cUsrTxt.Txt("Local Cannot DeSerialize") & " " & szTrackFileName & Chr(13) & Chr(10) & szLogMessage
                objResult.eReturn = eNumTrackResultReturnCodes.eResultCantReadFromTrackmasterFile
            Else
                objResult.szError = String.Empty
                objResult.eReturn = eNumTrackResultReturnCodes.eResultGoodResult
            End If
        ElseIf objResult.eReturn = eNumTrackResultReturnCodes.eResultNoTrackFile Then
            ' A missing clerk track still reports whether the clerk has a suspended sale, so the
            ' caller can offer it.
            If eType = EposDatabase.cTransaction.eTrackType.eClerk And bSaleSuspended = False Then
                eFindResult = objTrackMaster.FindTrack(True, iLocation, eType, lOffset, -1, False, True, bTraining, bFloatInLocationOnly, True)
                If eFindResult.m_bFound = True Then objResult.bHasASuspendedSale = True
                objTrackMaster.Close()
            End If
        End If

        ' Runs after the result is built, so reusing szTrackFileName as the loop variable leaves
        ' the returned file name alone. Removing the record stops later opens from finding a row
        ' whose file is gone.
        If ListOfFilestoDelete.Count > 0 Then
            For Each szTrackFileName In ListOfFilestoDelete
                objTrackMaster.DeleteTrack(szTrackFileName, True)
            Next
        End If

        Return objResult
    End Function
    ''' <summary>
    ''' Re-keys a track from szFromGUID to objNewTrack's GUID, type and offset. If the track is
    ''' found locally, the row is updated, the file is rewritten and m_bLocal is set, so the track
    ''' master is not contacted. Otherwise, including when the local lookup itself errors, the track
    ''' master is asked, and on eSucess its result object replaces the local one.
    ''' </summary>
    Public Function ChangeTransactionGUID(ByVal szAppPath As String, ByVal szFromGUID As String, ByRef objNewTrack As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean) As EposComms.cTCPClient2.cChangeTransactionGUIDResult
        ChangeTransactionGUID = New EposComms.cTCPClient2.cChangeTransactionGUIDResult

        '************************** THIS SO THAT CHANGES TO THE TRANSACTION GUID AFTER VOID IS TOLD TO BOTH TRACKMASTER AND LOCAL ECRS ****************
        Dim objFromTrackRec As EposDatabase.cTrackMasterRec

        Dim objTrackMaster As New EposDatabase.cTrackingMaster

        Dim objFind As EposDatabase.cTrackingMaster.cFindTrackResult = objTrackMaster.FindTrack(True, szFromGUID, False, False)
        If (objFind.m_bError = False) Then
            If (objFind.m_bFound) Then
                objFromTrackRec = New EposDatabase.cTrackMasterRec
                ' Snapshots the old row before editing, so the old file path can still be worked
                ' out after the update.
                objFromTrackRec.InitFromDatabase(objTrackMaster)
                ChangeTransactionGUID.m_bLocal = True
                objTrackMaster.Edit()
                objTrackMaster.SetFields("TrackType", objNewTrack.TrackType)
                objTrackMaster.SetFields("Offset", objNewTrack.Offset)
                objTrackMaster.SetFields("TrackFileName", objNewTrack.TransactionGUID)
                If (Not objTrackMaster.Update) Then
                    ChangeTransactionGUID.m_bError = True
                    ChangeTransactionGUID.m_szError = "Failed To Update TrackMaster: " & objTrackMaster.GetLastError.Description
                Else
                    ' The new file is written only after the row update succeeds, at the path built
                    ' from the updated GUID, offset and type. The old file is deleted once it is written.
                    Dim szOldTrackPath As String = objFromTrackRec.GetTrackPath(szAppPath)
                    ' The snapshot is given the new GUID, offset and type so that GetTrackPath now
                    ' gives the new file's location.
                    objFromTrackRec.m_szFileName = objNewTrack.TransactionGUID
                    objFromTrackRec.m_Offset = objNewTrack.Offset
                    objFromTrackRec.m_Type = objNewTrack.TrackType
                    ' m_szError is passed to Serialize, and m_bError is set if nothing is written.
                    If objNewTrack.Serialize(objFromTrackRec.GetTrackPath(szAppPath), ChangeTransactionGUID.m_szError) <= 0 Then
                        ChangeTransactionGUID.m_bError = True
                    ElseIf Not String.Equals(szOldTrackPath, objFromTrackRec.GetTrackPath(szAppPath), StringComparison.OrdinalIgnoreCase) Then
                        EposDatabase.cUtilities.DeleteFile(szOldTrackPath)
                    End If
                End If
            End If
        Else
            ChangeTransactionGUID.m_bError = True
            ChangeTransactionGUID.m_szError = objFind.m_szError
        End If

        objTrackMaster.Close()

        If (ChangeTransactionGUID.m_bLocal = False) Then
            ' Runs whenever the track was not re-keyed locally, which also covers a failed local
            ' lookup.
            ConnectToTrackMaster(False, True, False, Nothing, EposDatabase.cLog.eLogType.cLogNetTrack, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            Select Case m_eTrackMasterResult.Result
                ' A user abort is passed back as m_bCancel, not as an error.
                Case eTrackMasterResponse.eAbort
                    ChangeTransactionGUID.m_bCancel = True
                Case eTrackMasterResponse.eSucess
                    If (m_eTrackMasterResult.TcpTrackMaster Is Nothing = False) Then
                        ' The track master's own result replaces the whole local result object,
                        ' error text included.
                        ChangeTransactionGUID = m_eTrackMasterResult.TcpTrackMaster.ChangeTransactionGUID(szFromGUID, objNewTrack)
                    Else
                        ChangeTransactionGUID.m_bError = True
                    End If
                Case Else
                    ChangeTransactionGUID.m_bError = True
            End Select
            ' Releases the track master connection whatever the outcome of the request.
            Disconnect()
        End If
    End Function

End Class
