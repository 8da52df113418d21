' Moves, stores and fetches tracks (saved transactions). Each track exists as a TrackMaster record
' keyed by its GUID and a serialized .Bin file named after that GUID under the TRACKS folder.
' Every public method works on the local cTrackingMaster record and file first and closes that
' record set. Only when nothing was done locally does it call ConnectToTrackMaster, read the
' shared m_eTrackMasterResult it fills, call the matching TcpTrackMaster method and then
' Disconnect. The record and the file must stay in step, so each method writes them in a fixed
' order and reports failure if either write fails.
Imports EposDatabase
Imports EposComms
Imports EposComms.cTCPClient2
Imports CustomControl

Partial Public Class cTracking

  ''' <summary>
  ''' Sets the destination table number as the track's Offset. Locally it checks the track is free,
  ''' refuses when a track already exists at the destination, then rewrites the file and the record.
  ''' Otherwise it asks the remote TrackMaster to do the move. It returns True on success. On
  ''' success, if the track had reached kitchen printers or video, it prints a move notice.
  ''' </summary>
  Public Function MoveTrack(ByVal objFromTable As TablePlanDetRec,
                            ByVal szCurrentGUID As String,
                            ByVal objToTable As TablePlanDetRec,
                            ByRef objCurrentClerk As EposDatabase.cClerkRec,
                            ByVal objBaseform As frmBase,
                            ByVal objThisEcr As EposDatabase.cECRRec,
                            ByVal bUnattended As Boolean,
                            ByVal szAppPath As String) As Boolean

    ' Stays 0 when no clerk is supplied, so the in-use and locked checks pass by default.
    Dim btInUseECR As Long
    Dim btLockedToClerk As Long
    Dim objLocalTrackMaster As New EposDatabase.cTrackingMaster
    Dim objRemoteTrackMaster As New EposDatabase.cTrackingMaster

    Dim bFound As Boolean = False
    Dim objRemoteResult As EposComms.cTCPClient2.TrackResult = Nothing
    Dim bResult As Boolean = False

    Dim lResult As Long = 0
    ' Local outcome codes: 0 moved, 1 database update failed, 2 serialize failed, 3 deserialize
    ' failed, 4 locked, 7 destination occupied. The Select near the end turns each code into user
    ' text.
    Dim lTrackLocation As Long = 0

    Dim eTrackType As EposDatabase.cTransaction.eTrackType
    Dim bTrainingTrack As Boolean = False
    Dim lBillNo As Long
    Dim szSentToKPs As String = String.Empty
    Dim szSentToKVs As String = String.Empty
    ' The destination table number becomes the track's new Offset in both the file and the record.
    Dim lNewOffset As Long = objToTable.m_lTableNo
    Dim objTran As EposDatabase.cTransaction = Nothing
    Dim objSecurity As EposDatabase.cClerkSecurityRec = Nothing

    ' The security record is only used to decide whether local mode may be offered when connecting
    ' to the remote TrackMaster.
    If Not objCurrentClerk Is Nothing Then
      objSecurity = (New EposDatabase.cClerkSecurity).FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
    End If

    ' FindTrack positions objLocalTrackMaster on the matching record. The Fields reads below and
    ' the Edit/Update further down all act on that record, so it must stay open until the Close
    ' after the block.
    Dim objResult As EposDatabase.cTrackingMaster.cFindTrackResult = objLocalTrackMaster.FindTrack(True,
                                                                                                   szCurrentGUID, False, False)
    If objResult.m_bError = False Then
      If objResult.m_bFound Then
        bFound = True
        lTrackLocation = objLocalTrackMaster.Fields("Location")
        eTrackType = objLocalTrackMaster.Fields("TrackType")
        lBillNo = objLocalTrackMaster.Fields("BillNo")

        ' The location, type, bill number and training flag read here are reused to build the
        ' destination lookup below.
        bTrainingTrack = objLocalTrackMaster.Fields("Training")
        Dim bIsEngineer As Boolean = objLocalTrackMaster.Fields("Engineer")
        If Not objCurrentClerk Is Nothing Then
          btInUseECR = objLocalTrackMaster.TrackInUse(objThisEcr.EcrNo, objCurrentClerk.ClerkID)
          btLockedToClerk = objLocalTrackMaster.TrackLockedToClerk(objCurrentClerk.ClerkID, Enums.LockTypes.OpenTrack)
        End If

        ' Both values must be 0. Any nonzero result from TrackInUse or TrackLockedToClerk refuses
        ' the move with code 4.
        If btLockedToClerk = 0 And btInUseECR = 0 Then

          ' szAppPath is joined directly to TRACKS\, so it must already end with a path separator.
          Dim szFilename As String = szAppPath & "TRACKS\" & szCurrentGUID & ".Bin"

          ' A Nothing result, from a missing or unreadable file, gives code 3 and leaves the
          ' record untouched.
          objTran = EposDatabase.cTransaction.Deserialize(szFilename, False, Nothing)
          If Not objTran Is Nothing Then
            ' The kitchen routing strings are captured before the move so the move notice reaches
            ' the same printers and video screens the order went to.
            szSentToKPs = objTran.SentToKPs
            szSentToKVs = objTran.SentToKVs

            ' Second lookup, built from the track's location, type, the destination offset, its
            ' bill number and its training flag, to see whether the destination is already in use.
            objResult = objRemoteTrackMaster.FindTrack(True, lTrackLocation, eTrackType, lNewOffset, lBillNo,
                                                     False, False, bTrainingTrack, True, False, -1)
            ' A lookup error counts the same as a hit (code 7), so a failed check never lets the
            ' move go ahead.
            If objResult.m_bError = False Then
              If objResult.m_bFound Then
                lResult = 7
              End If
            Else
              lResult = 7
            End If
            ' The destination lookup is closed before the source record is edited.
            objRemoteTrackMaster.Close()

            ' The file is written before the record. If Update then fails, the file already holds
            ' the new offset while the record keeps the old one, and code 1 is reported.
            If lResult = 0 Then
              objTran.Offset = lNewOffset
              ' Serialize returns a positive count on success and 0 on failure, which gives code
              ' 2.
              If objTran.Serialize(szAppPath & "TRACKS\" & szCurrentGUID & ".Bin") > 0 Then
                objLocalTrackMaster.Edit()
                objLocalTrackMaster.setFields("Offset", lNewOffset)
                If objLocalTrackMaster.Update = False Then
                  lResult = 1
                Else
                  lResult = 0
                End If
              Else
                'Cannot serialize
                lResult = 2
              End If
            End If

          Else
            'Cannot de-serialize
            lResult = 3
          End If

        Else
          'locked
          lResult = 4
        End If
      End If
    Else
      ' A local lookup error also leaves bFound False. The remote path below then runs, so this
      ' code 1 is never shown to the user.
      lResult = 1
    End If
    ' The local record set is closed before any remote connection is opened.
    objLocalTrackMaster.Close()
    If bFound = False Then
      ' Defaults to True when no clerk or security record exists, so local mode stays selectable.
      Dim bAllowedLocal As Boolean = True
      If Not objSecurity Is Nothing Then
        bAllowedLocal = objSecurity.m_bAllowedToSelectLocalMode
      End If
      ' ConnectToTrackMaster stores its outcome in m_eTrackMasterResult, which the Select reads
      ' straight afterwards.
      ConnectToTrackMaster(False, True, bAllowedLocal, Nothing, EposDatabase.cLog.eLogType.Information,
                           objCurrentClerk, objThisEcr, bUnattended, szAppPath)
      Select Case m_eTrackMasterResult.Result
        Case eTrackMasterResponse.eAbort
          bResult = False

        Case eTrackMasterResponse.eSucess
          If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            ' The remote move returns the kitchen routing strings and the transaction, which the
            ' print step at the end uses in place of the local values.
            objRemoteResult = m_eTrackMasterResult.TcpTrackMaster.MoveTrack(szCurrentGUID,
                                                                            lNewOffset,
                                                                            objCurrentClerk)
            If objRemoteResult.eReturn = EposComms.cTCPClient2.eNumTrackResultReturnCodes.SUCESS Then
              szSentToKPs = objRemoteResult.szSentToKPs
              szSentToKVs = objRemoteResult.szSentToKVs
              ' objTran is only set on remote success, which is the only case where the print step
              ' can run.
              objTran = objRemoteResult.objTrans

              bResult = True
            Else
              bResult = False
            End If
          Else
            bResult = False
          End If

        ' Local mode and abort both fail the move without any remote call, because this track was
        ' not found locally.
        Case eTrackMasterResponse.eLocalMode
          bResult = False
        Case Else
          bResult = False
      End Select
      ' Disconnect runs whatever the connection outcome was.
      Disconnect()

    Else

      ' Reached only when the track was found locally. Each code becomes translated text in
      ' szError for the message box below; code 0 is the only success.
      Select Case lResult
        Case 0
          bResult = True
        Case 1
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Cannot Update TrackMaster Database")
          bResult = False
        Case 2
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Cannot Serialize Remote Track")
          bResult = False
        Case 3
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Cannot De-Serialize Remote Track")
          bResult = False
        Case 4
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Track Is Locked")
          bResult = False
        Case 5
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Track Not Found")
          bResult = False
        Case 6
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Invalid Data Length")
          bResult = False
        Case 7
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Destination Table Has Items")
          bResult = False
        Case Else
          objRemoteResult = Nothing
          objRemoteResult.szError = cUsrTxt.Txt("Invalid Response")
          bResult = False
      End Select

    End If

    ' The error box is shown only when there is error text and the caller is not unattended. On
    ' the remote path the text comes from the remote result.
    If bResult = False Then
      If objRemoteResult.szError IsNot Nothing AndAlso objRemoteResult.szError.Length > 0 Then
        If Not bUnattended Then
          SafeShowMsgBox(cUsrTxt.Txt("Error"), objRemoteResult.szError,
                         MsgBoxStyle.Critical + MsgBoxStyle.YesNo, objBaseform, False)
        End If
      End If
    Else
      ' The notice is printed only if the track was sent to kitchen printers or kitchen video.
      ' Both ends are passed as restaurant tables with the source and destination table numbers.
      If szSentToKPs.Length > 0 Or szSentToKVs.Length > 0 Then
        'Print items show changes on KPs if show order changes in live mode
        cPrinting.PrintMoveTable(objTran, szSentToKPs, szSentToKVs, EposDatabase.cTransaction.eTrackType.RestaurantTable,
                                 objFromTable.m_lTableNo, EposDatabase.cTransaction.eTrackType.RestaurantTable, objToTable.m_lTableNo,
                                 objCurrentClerk, objThisEcr)
      End If
    End If

    Return bResult

  End Function

  ''' <summary>
  ''' Stores a track in the TrackMasterFile on a handheld/ECR
  ''' </summary>
  ''' <param name="objLocalTrans">The .Net transaction object to store</param>
  ''' <param name="iOnEcr">When greater than -1, the track will be locked to the ECR no specified</param>
  ''' <remarks>NOTE: The call to serialize DOES NOT lock the track. Call the 'LockTrack' method externally to achieve this</remarks>
  Public Function StoreTrackFile(ByRef objLocalTrans As EposDatabase.cTransaction,
                                 ByVal iOnEcr As Integer,
                                 ByVal bLocal As Boolean,
                                 ByVal bUpdateLastStoredTime As Boolean,
                                 ByVal objThisEcr As EposDatabase.cECRRec) As Boolean

    ' Saves the track's summary fields into a TrackMaster record, creating the record when the
    ' GUID is new. For local tracks it also writes the .BIN file the first time.
    Dim objTrackMaster As New EposDatabase.cTrackingMaster
    Dim bResult As Boolean = False

    ' An empty GUID returns False without touching the database or the file.
    If objLocalTrans.TransactionGUID.Length > 0 Then

      ' Stamping happens first so that the TimeLastStored and LastEcrStored fields written below
      ' carry the new values.
      If bUpdateLastStoredTime Then
        objLocalTrans.LastStoredTime = Date.Now()
        objLocalTrans.LastEcrStored = objThisEcr.EcrNo
      End If

      Dim objResult As EposDatabase.cTrackingMaster.cFindTrackResult
      ' Found means the existing record is edited. Otherwise a new one is added, and its name,
      ' creation time, local flag, backup flag and LockedToClerk are set only then, so later
      ' stores never change them.
      objResult = objTrackMaster.FindTrack(bLocal,
                                           objLocalTrans.TransactionGUID, False, False)
      If objResult.m_bError = False Then
        If objResult.m_bFound Then
          objTrackMaster.Edit()
        Else
          objTrackMaster.AddNew()
          objTrackMaster.setFields("TrackFileName", objLocalTrans.TransactionGUID)
          objTrackMaster.setFields("TimeCreated", Now())
          objTrackMaster.setFields("LocalTrack", bLocal)
          objTrackMaster.setFields("IsBackup", False)
          objTrackMaster.setFields("LockedToClerk", objLocalTrans.LockedToClerk)
        End If

        ' Every store below overwrites the summary columns with values derived from the
        ' transaction, such as totals, counts and course status.
        objTrackMaster.setFields("Location", objLocalTrans.Location)
        objTrackMaster.setFields("Covers", objLocalTrans.Covers(True))
        objTrackMaster.setFields("TrackType", objLocalTrans.TrackType)
        objTrackMaster.setFields("Offset", objLocalTrans.Offset)
        objTrackMaster.setFields("BillNo", objLocalTrans.BillNo)
        objTrackMaster.setFields("EFTLockedByECR", objLocalTrans.EFTLockECR)

        ' Passing -1 leaves the existing OnEcr value unchanged; 0 or above overwrites it.
        If iOnEcr > -1 Then objTrackMaster.setFields("OnEcr", iOnEcr)
        objTrackMaster.setFields("TimeLastStored", objLocalTrans.LastStoredTime)
        objTrackMaster.setFields("SaleSuspend", objLocalTrans.SuspendedSale)
        objTrackMaster.setFields("Training", objLocalTrans.TrainingTrack)
        objTrackMaster.setFields("Engineer", objLocalTrans.EngineerTrack)
        objTrackMaster.setFields("ClerkForNextPickup", objLocalTrans.ClerkForNextPickup)
        objTrackMaster.setFields("TimeBillPrinted", objLocalTrans.BillPrintTime)
        objTrackMaster.setFields("SubTotal", objLocalTrans.TotalToPay(True))
        objTrackMaster.setFields("ClerkLastUsed", objLocalTrans.LastStoredClerk)
        objTrackMaster.setFields("ItemCount", objLocalTrans.PluCount(True, True))
        objTrackMaster.setFields("TrackDesc", objLocalTrans.TrackName)

        ' Without a course status print group, CourseStatus is written as 0.
        Dim objPrintGroup As EposDatabase.cPrintGroupRec = objLocalTrans.CourseStatusRec
        If objPrintGroup IsNot Nothing Then
          objTrackMaster.setFields("CourseStatus", objPrintGroup.m_lPrintGroupNo)
        Else
          objTrackMaster.setFields("CourseStatus", 0)
        End If

        objTrackMaster.setFields("TotalJournalItems", objLocalTrans.ItemsCount(True))
        objTrackMaster.setFields("LastEcrStored", objLocalTrans.LastEcrStored)
        objTrackMaster.setFields("FirstClerkSoldItem", objLocalTrans.FirstClerkSoldItem)
        objTrackMaster.setFields("MediaTotal", objLocalTrans.TotalTendered(True, False))
        If objTrackMaster.LongValue("OrderKPStatus") <> 2 Then
          objTrackMaster.setFields("OrderKPStatus", objLocalTrans.OrderKPStatus)
        Else
          'This is a live track from a handheld, a reset has been done on the table therefore
          'do not allow changing from 2 to 0
        End If
        ' A year below 1900 is treated as never set. An unassigned Date is 1 January of year 1, so
        ' the stored print time is left unchanged.
        If objLocalTrans.PrintOrderToKPDateTime.Year >= 1900 Then
          objTrackMaster.setFields("OrderPrintTime", objLocalTrans.PrintOrderToKPDateTime)
        End If

        ' The method's result is the record update. The file step below can still turn it to
        ' False.
        bResult = objTrackMaster.Update()
      Else
        bResult = False
      End If
      objTrackMaster.Close()

      ' Non-local stores only write the record; no file is created.
      If bLocal = True Then
        If bResult = True Then
          ' The file is written only when none exists yet, so an existing .BIN is not refreshed by
          ' this method.
          If EposDatabase.cUtilities.FileExists(gblOptions.szAppPath & "Tracks\" & objLocalTrans.TransactionGUID & ".BIN") = False Then
            If objLocalTrans.Serialize(gblOptions.szAppPath &
                                         "Tracks\" &
                                         objLocalTrans.TransactionGUID & ".BIN") = 0 Then
              ' When writing the file fails, the record just stored for this GUID as a local track
              ' is deleted, so no record points at a missing file. Single quotes are doubled to
              ' keep the GUID a valid SQL string literal.
              objTrackMaster.DeleteALL("TrackFileName='" & Replace(objLocalTrans.TransactionGUID, "'", "''") & "' AND LocalTrack = 1")
              bResult = False
            End If
          End If
        End If
      Else
        'Do nothing

      End If

    Else
      bResult = False
    End If


    Return bResult

  End Function

  ''' <summary>
  ''' Loads a track for bill printing. It stamps BillPrintTime in the file and TimeBillPrinted in
  ''' the record, and when bLock is True it sets OnEcr to this ECR. If no transaction was loaded
  ''' locally, the remote TrackMaster is asked instead.
  ''' </summary>
  Public Function GetTrackForBillPrint(ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                       ByVal bLocal As Boolean,
                                       ByVal szFileName As String,
                                       ByVal bLock As Boolean,
                                       ByVal objThisEcr As EposDatabase.cECRRec,
                                       ByVal bUnattended As Boolean,
                                       ByVal szAppPath As String) As cTCPClient2.cGetTrackForBillPrintResult

    Dim objTrackMaster As New EposDatabase.cTrackingMaster
    Dim objResult As New cTCPClient2.cGetTrackForBillPrintResult
    Dim objSecurity As EposDatabase.cClerkSecurityRec = Nothing

    If Not objCurrentClerk Is Nothing Then
      objSecurity = (New EposDatabase.cClerkSecurity).FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
    End If

    ' Starts empty so a missing local track, which sets no error, leaves no stale text.
    objResult.m_szError = String.Empty
    Dim objTmpResult As EposDatabase.cTrackingMaster.cFindTrackResult = objTrackMaster.FindTrack(True, szFileName,
                                                                                                 False, False)
    If objTmpResult.m_bError = False Then
      If objTmpResult.m_bFound Then
        ' File paths here use gblOptions.szAppPath; the szAppPath argument is only passed on to
        ' ConnectToTrackMaster.
        objResult.m_objTrans = EposDatabase.cTransaction.Deserialize(gblOptions.szAppPath & "TRACKS\" & szFileName & ".Bin",
                                                                     False, objResult.m_szError)
        If Not objResult.m_objTrans Is Nothing Then
          objResult.m_objTrans.BillPrintTime = Date.Now
          ' The file is rewritten with the new bill time before the record is edited. A failed
          ' record update is reported even though the file has already changed.
          If objResult.m_objTrans.Serialize(gblOptions.szAppPath & "TRACKS\" & szFileName & ".Bin", objResult.m_szError) > 0 Then
            objTrackMaster.Edit()
            If bLock = True Then
              objTrackMaster.setFields("OnEcr", objThisEcr.EcrNo)
            End If
            objTrackMaster.setFields("TimeBillPrinted", Date.Now)
            If objTrackMaster.Update() = False Then
              objResult.m_bError = True
              objResult.m_szError = cUsrTxt.Txt("Cannot Update TrackMaster Database")
            End If
          Else
            objResult.m_bError = True
          End If
        Else
          objResult.m_bError = True
        End If
      End If
    Else
      objResult.m_bError = True
      objResult.m_szError = objTmpResult.m_szError
    End If

    objTrackMaster.Close()

    ' The fallback depends only on m_objTrans being Nothing. It also runs after local errors such
    ' as a failed deserialize.
    If objResult.m_objTrans Is Nothing Then
      Dim bAllowedLocal As Boolean = True
      If Not objSecurity Is Nothing Then
        ' A security level of 0 keeps the default, so local mode stays allowed.
        If objSecurity.m_lSecurityLevel > 0 Then
          bAllowedLocal = objSecurity.m_bAllowedToSelectLocalMode
        End If
      End If
      ConnectToTrackMaster(False, True, bAllowedLocal, Nothing, EposDatabase.cLog.eLogType.Information,
                           objCurrentClerk, objThisEcr, bUnattended, szAppPath)
      Select Case m_eTrackMasterResult.Result
        Case eTrackMasterResponse.eSucess
          If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            ' The remote result replaces the whole result object, including any local error. On
            ' any other outcome the local result, with its error, is returned.
            objResult = m_eTrackMasterResult.TcpTrackMaster.GetTrackForBillPrint(szFileName, bLock)
          End If
        Case eTrackMasterResponse.eLocalMode
        Case eTrackMasterResponse.eAbort
      End Select

      Disconnect()
    End If

    Return objResult

  End Function

  ''' <summary>
  ''' Retrieves all local tracks at a given offset (or the remote ones if none are found locally).
  ''' </summary>
  ''' <param name="objCurrentClerk">Clerk attempting the retrieval</param>
  ''' <param name="lOffset">The table/offset in question</param>
  ''' <param name="eTrackType">ctransaction.etracktype</param>
  ''' <param name="objThisEcr">Handheld which is retrieving</param>
  ''' <param name="objTransaction">The current objtrans (or supply as nothing) so the remote track is not overwritten</param>
  Public Function GetTrackForInfo(ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                  ByVal lOffset As Long,
                                  ByVal eTrackType As EposDatabase.cTransaction.eTrackType,
                                  ByVal objThisEcr As EposDatabase.cECRRec,
                                  ByRef objTransaction As EposDatabase.cTransaction,
                                  ByVal bUnattended As Boolean,
                                  ByVal szAppPath As String) As Collection

    ' Gathers every track at one location, type and offset into a Collection of transactions.
    ' Local tracks come first; the remote list is only used when none are found locally.
    Dim objTrackMaster As New EposDatabase.cTrackingMaster
    Dim objTrans As EposDatabase.cTransaction = Nothing
    Dim szError As String = String.Empty
    Dim bActive As Boolean = False
    Dim lEcrLoc As Long = 0
    ' The clerk's training state is passed to both lookups, so training and live tracks are kept
    ' apart.
    Dim bTraining As Boolean = IsTraining(objCurrentClerk)
    Dim colTracks As New Collection
    lEcrLoc = objThisEcr.EcrLocation

    Dim objSecurity As cClerkSecurityRec = Nothing
    Dim szTrackName As String

    If Not objCurrentClerk Is Nothing Then
      objSecurity = (New cClerkSecurity).FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
    End If

    ' bActive comes from the global mixing option for the track type and is passed to both
    ' lookups. Other track types leave it False.
    Select Case eTrackType
      Case EposDatabase.cTransaction.eTrackType.BarT
        objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.AllowBarTAccess)
        bActive = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowMixingBarTTracks)
      Case EposDatabase.cTransaction.eTrackType.RestaurantTable
        objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.AllowRestAccess)
        bActive = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowMixingOfTrainingTables)
      Case EposDatabase.cTransaction.eTrackType.Locator
        objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.AllowLocatorAccess)
        bActive = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowMixingLocatorTracks)
    End Select

    ' A bill number of -1 makes this lookup return every matching record. The loop below walks
    ' them with EOF and MoveNext.
    Dim objResult As EposDatabase.cTrackingMaster.cFindTrackResult = objTrackMaster.FindTrack(True, lEcrLoc, eTrackType,
                                                                                             lOffset, -1, False, False,
                                                                                             bTraining, bActive, True, -1)
    If objResult.m_bError = False Then
      If objResult.m_bFound Then
        While objTrackMaster.EOF = False
          szTrackName = objTrackMaster.StringValue("TrackFileName")
          objTrans = EposDatabase.cTransaction.Deserialize(gblOptions.szAppPath &
                                                             "TRACKS\" &
                                                             szTrackName & ".Bin", False, Nothing)
          ' Records whose file cannot be deserialized are skipped, so the collection can hold
          ' fewer items than there are records.
          If Not objTrans Is Nothing Then
            colTracks.Add(objTrans)
          End If
          objTrackMaster.MoveNext()
        End While
      End If
    End If
    objTrackMaster.Close()

    ' Only when no local track was loaded does the method contact the remote TrackMaster.
    If colTracks.Count = 0 Then
      Dim colRemoteOptions As Collection = New Collection
      Dim bAllowedLocal As Boolean = True
      If Not objSecurity Is Nothing Then
        If objSecurity.m_lSecurityLevel > 0 Then
          bAllowedLocal = objSecurity.m_bAllowedToSelectLocalMode
        End If
      End If
      ConnectToTrackMaster(False, True, bAllowedLocal, Nothing, EposDatabase.cLog.eLogType.Information,
                           objCurrentClerk, objThisEcr, bUnattended, szAppPath)
      Select Case m_eTrackMasterResult.Result
        Case eTrackMasterResponse.eSucess
          If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            ' The remote list is requested for the location and type only, with offset 0. It is
            ' then filtered by type and offset in the loop below. CLng(bTraining) sends -1 for
            ' True and 0 for False.
            colRemoteOptions = m_eTrackMasterResult.TcpTrackMaster.GetTracksList(lEcrLoc, eTrackType, 0, CLng(bTraining),
                                                                                 bActive)
          End If
        Case eTrackMasterResponse.eLocalMode
        Case eTrackMasterResponse.eAbort
      End Select

      If colRemoteOptions.Count > 0 Then
        ' colRemoteOptions can only be non-empty when the success branch filled it, so
        ' TcpTrackMaster is set whenever this loop runs.
        For Each objOption As cTrackMasterRec In colRemoteOptions
          If objOption.m_Type = eTrackType And objOption.m_Offset = lOffset Then
            objTrans = m_eTrackMasterResult.TcpTrackMaster.GetTransaction(objOption.m_szFileName, szError)
            If Not objTrans Is Nothing Then
              If Not objTransaction Is Nothing Then
                ' The GUID comparison is case-sensitive here.
                If objTransaction.TransactionGUID = objTrans.TransactionGUID Then
                  objTrans = objTransaction
                End If
              End If
              colTracks.Add(objTrans)
            End If
          End If
        Next
      End If
      ' Disconnect waits until every GetTransaction call above has used the connection.
      Disconnect()
    End If

    Return colTracks

  End Function

  ''' <summary>
  ''' Stores a track in the TrackMaster table.
  ''' Uses the local TrackMaster table when the track exists there, otherwise the TrackMaster ECR (via the TrackMaster Agent)
  ''' </summary>
  ''' <param name="objTransaction">The transaction to store</param>
  Public Function StoreTrackAfterUpdate(ByRef objTransaction As EposDatabase.cTransaction,
                                        ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                        ByVal objThisEcr As EposDatabase.cECRRec,
                                        ByVal objCurrentTransaction As EposDatabase.cTransaction,
                                        ByVal iSessionNo As Integer,
                                        ByVal bUnattended As Boolean,
                                        ByVal szAppPath As String) As Boolean

    ' Stores an updated track locally when its record exists, rewriting both the record and the
    ' file. Otherwise it stores it through the remote TrackMaster, provided this ECR has access to
    ' that track type. A track matching the caller's current transaction is skipped and reported
    ' as stored.
    Dim objLocalTrackMaster As New EposDatabase.cTrackingMaster
    Dim bResult As Boolean = False
    Dim lStoredClerk As Long = 0
    Dim objClerkSecurityRecord As EposDatabase.cClerkSecurityRec
    Dim objClerkSecurity As New EposDatabase.cClerkSecurity
    Dim bAllowToSelectLocalMode As Boolean = True

    ' Stays True for track types other than the three checked. The flag only gates the remote
    ' store, not the local one.
    Dim bTrackStorage As Boolean = True
    Select Case objTransaction.TrackType
      Case EposDatabase.cTransaction.eTrackType.BarT
        bTrackStorage = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.AllowBarTAccess)
      Case EposDatabase.cTransaction.eTrackType.RestaurantTable
        bTrackStorage = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.AllowRestAccess)
      Case EposDatabase.cTransaction.eTrackType.Locator
        bTrackStorage = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.AllowLocatorAccess)
    End Select

    ' Without a clerk, ClerkLastUsed is written as 0 and local mode stays allowed.
    If Not objCurrentClerk Is Nothing Then
      lStoredClerk = objCurrentClerk.ClerkID
      If objCurrentClerk.SecurityLevel(objThisEcr) > 0 Then
        objClerkSecurityRecord = objClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        If Not objClerkSecurityRecord Is Nothing Then
          bAllowToSelectLocalMode = objClerkSecurityRecord.m_bAllowedToSelectLocalMode
        End If
      End If
    End If

    ' The GUIDs are compared without regard to case.
    If Not objCurrentTransaction Is Nothing AndAlso objCurrentTransaction.TransactionGUID.ToUpper = objTransaction.TransactionGUID.ToUpper Then
      'Dont restore the live track as its on THIS ecr so its obviously in the live database. This stops any nested loops caused by enforcing track
      'collision checks.
      bResult = True
    Else
      Dim bTrackExistLocally As Boolean = False
      ' Set on the caller's transaction (ByRef) before storing, so the record and the file both
      ' carry this ECR.
      objTransaction.LastEcrStored = objThisEcr.EcrNo

      Dim objResult As EposDatabase.cTrackingMaster.cFindTrackResult = objLocalTrackMaster.FindTrack(True, objTransaction.TransactionGUID, False, False)
      If objResult.m_bError = False Then
        If objResult.m_bFound Then
          bTrackExistLocally = True
          objLocalTrackMaster.Edit()
          objLocalTrackMaster.setFields("Location", objTransaction.Location)
          objLocalTrackMaster.setFields("Covers", objTransaction.Covers(True))
          objLocalTrackMaster.setFields("BillNo", objTransaction.BillNo)
          ' OnEcr is reset to 0 on every local store, unlike StoreTrackFile, which only writes it
          ' when iOnEcr is above -1.
          objLocalTrackMaster.setFields("OnEcr", 0)
          ' TimeLastStored is the current time, not the transaction's LastStoredTime.
          ' ClerkLastUsed below is the calling clerk, not LastStoredClerk.
          objLocalTrackMaster.setFields("TimeLastStored", Now())
          objLocalTrackMaster.setFields("SaleSuspend", objTransaction.SuspendedSale)
          objLocalTrackMaster.setFields("Training", objTransaction.TrainingTrack)
          objLocalTrackMaster.setFields("Engineer", objTransaction.EngineerTrack)
          objLocalTrackMaster.setFields("ClerkForNextPickup", objTransaction.ClerkForNextPickup)
          objLocalTrackMaster.setFields("TimeBillPrinted", objTransaction.BillPrintTime)
          objLocalTrackMaster.setFields("SubTotal", objTransaction.TotalToPay(True))
          objLocalTrackMaster.setFields("ClerkLastUsed", lStoredClerk)
          objLocalTrackMaster.setFields("ItemCount", objTransaction.PluCount(True, True))
          objLocalTrackMaster.setFields("TrackDesc", objTransaction.TrackName)

          Dim objPrintGroup As EposDatabase.cPrintGroupRec = objTransaction.CourseStatusRec
          If objPrintGroup IsNot Nothing Then
            objLocalTrackMaster.setFields("CourseStatus", objPrintGroup.m_lPrintGroupNo)
          Else
            objLocalTrackMaster.setFields("CourseStatus", 0)
          End If

          objLocalTrackMaster.setFields("TotalJournalItems", objTransaction.ItemsCount(True))
          objLocalTrackMaster.setFields("LastEcrStored", objTransaction.LastEcrStored)
          objLocalTrackMaster.setFields("FirstClerkSoldItem", objTransaction.FirstClerkSoldItem)
          objLocalTrackMaster.setFields("MediaTotal", objTransaction.TotalTendered(True, False))
          If objLocalTrackMaster.LongValue("OrderKPStatus") <> 2 Then
            objLocalTrackMaster.setFields("OrderKPStatus", objTransaction.OrderKPStatus)
          Else
            'This is a live track from a handheld, a reset has been done on the table therefore
            'do not allow changing from 2 to 0
          End If
          If objTransaction.PrintOrderToKPDateTime.Year >= 1900 Then
            objLocalTrackMaster.setFields("OrderPrintTime", objTransaction.PrintOrderToKPDateTime)
          End If

          bResult = objLocalTrackMaster.Update()
          If bResult Then
            ' Unlike StoreTrackFile, the file is always rewritten here, and only after the record
            ' update succeeds. A failed write returns False but the updated record stays.
            If objTransaction.Serialize(gblOptions.szAppPath & "TRACKS\" & objTransaction.TransactionGUID & ".Bin") = 0 Then
              bResult = False
            End If
          End If
        End If
      Else
        ' A lookup error leaves bTrackExistLocally False, so the remote store below is still tried
        ' and its result replaces this False.
        bResult = False
      End If
      objLocalTrackMaster.Close()

      If bTrackExistLocally = False Then
        If bTrackStorage = True Then
          ConnectToTrackMaster(False, True, bAllowToSelectLocalMode, Nothing, EposDatabase.cLog.eLogType.Information,
                               objCurrentClerk, objThisEcr, bUnattended, szAppPath)
          ' If no TcpTrackMaster is available after connecting, bResult keeps its local value,
          ' which is False for a track that does not exist locally.
          If Not m_eTrackMasterResult.TcpTrackMaster Is Nothing Then
            bResult = m_eTrackMasterResult.TcpTrackMaster.StoreTrackAfterUpdate(gblOptions.szAppPath, objTransaction,
                                                                                objCurrentClerk, objThisEcr.EcrNo)
          End If
        End If
      End If

    End If
    Return bResult

  End Function

End Class
