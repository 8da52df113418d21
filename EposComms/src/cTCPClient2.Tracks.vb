' These methods run jobs against the track master through DoJob, with Done, Value and
' m_szLastError playing the same roles as in the other jobs. Private readers (ReadTrack,
' ReadStore, ReadTracks, ReadTA, ReadWastage, ReadBalances) each turn one shape of reply into a
' result type, so jobs that answer alike share a reader. Records go out as strings built by
' EncodeRecord. They come back through DecodeRecord, DecodeRecords or ToCollection, and
' transactions come back through ReadTransaction. Several jobs append m_objThisEcr as their last
' value so the master knows which terminal is asking. The Subs that take a till or result record
' fill m_bError, m_szError and the records directly on the object they are given.
Imports System.IO

''' <summary>
''' The track master's jobs: tracks (tables and tabs) kept on the master, the numbers it hands
''' out, clocking on and off, orders kept on the master, rooms and stock balances.
''' </summary>
Partial Public Class cTCPClient2

#Region "Tracks"

    ''' <summary>Opens a track on the master, which is told this terminal (the last value) as the one that has it open.</summary>
    Public Function OpenTrack(ByVal iLocation As Integer, ByVal objClerk As cClerkRec, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long, ByVal lBillNo As Long, ByVal bAutoAssignBillNo As Boolean, ByVal bGetSuspendedSale As Boolean, ByVal bTraining As Boolean, ByVal bFloatInLocationOnly As Boolean, ByVal bCreate As Boolean, ByVal szSeatKey As String, ByVal szTrackDesc As String, ByVal lClerkLockedToTrack As Long, ByVal bIgnoreClerkNextPickup As Boolean, ByVal objPreviousTransaction As cTransaction, ByVal lMaxBillNo As Long) As TrackResult
        ' The values are sent in parameter order, with this terminal's record appended after
        ' objPreviousTransaction as the last value.
        Return ReadTrack(DoJob("OpenTrack", iLocation, objClerk, eType, lOffset, lBillNo, bAutoAssignBillNo, bGetSuspendedSale, bTraining, bFloatInLocationOnly, bCreate, szSeatKey, szTrackDesc, lClerkLockedToTrack, bIgnoreClerkNextPickup, objPreviousTransaction, m_objThisEcr))
    End Function

    Public Function GetTrackForUpdate(ByVal szTrackGUID As String, ByVal objClerk As cClerkRec) As TrackResult
        ' This job and MoveTrack answer in the track shape, so both are read by ReadTrack.
        Return ReadTrack(DoJob("GetTrackForUpdate", szTrackGUID, objClerk))
    End Function

    Public Function MoveTrack(ByVal szTrackGUID As String, ByVal lNewOffset As Long, ByVal objClerk As cClerkRec) As TrackResult
        Return ReadTrack(DoJob("MoveTrack", szTrackGUID, lNewOffset, objClerk))
    End Function

    ''' <summary>The answer of a track job: its return code, the result's fields and the track.</summary>
    Private Function ReadTrack(ByVal arrReply() As String) As TrackResult
        Dim objResult As New TrackResult
        ' A missing answer and a failed job are handled alike: eReturn FAIL and the last comms
        ' error. Only a successful reply has its fields read.
        If arrReply Is Nothing Then
            objResult.eReturn = eNumTrackResultReturnCodes.FAIL
            objResult.szError = m_szLastError
            Return objResult
        End If
        If Not Done(arrReply) Then
            objResult.eReturn = eNumTrackResultReturnCodes.FAIL
            objResult.szError = m_szLastError
            Return objResult
        End If
        ' Field 1 is the master's return code. A successful job can still carry a return code
        ' other than success, and callers must check eReturn.
        objResult.eReturn = CType(cUtilities.StringToInt(Value(arrReply, 1)), eNumTrackResultReturnCodes)
        ' Field 2 fills the result's remaining fields, and DecodeRecord's return value is assigned
        ' back to objResult.
        objResult = DecodeRecord(Value(arrReply, 2), objResult)
        ' Field 3 becomes the track's transaction; the result's szError is passed to
        ' ReadTransaction along with it.
        objResult.objTrans = ReadTransaction(Value(arrReply, 3), objResult.szError)
        Return objResult
    End Function

    Public Function GetTransaction(ByVal szFileName As String, ByRef szError As String) As cTransaction
        Dim arrReply() As String = DoJob("GetTransaction", szFileName)
        ' On failure szError receives the comms error and Nothing is returned. On success szError
        ' is passed to ReadTransaction instead.
        If Not Done(arrReply) Then
            szError = m_szLastError
            Return Nothing
        End If
        Return ReadTransaction(Value(arrReply, 1), szError)
    End Function

    ''' <summary>The track for its bill to print; the master is told this terminal (the last value), which the lock marks as the one that has it open.</summary>
    Public Function GetTrackForBillPrint(ByVal szFileName As String, ByVal bLock As Boolean) As cGetTrackForBillPrintResult
        Dim objResult As New cGetTrackForBillPrintResult
        ' This terminal's record is sent after the lock flag so that the master can record which
        ' terminal holds the track.
        Dim arrReply() As String = DoJob("GetTrackForBillPrint", szFileName, bLock, m_objThisEcr)
        If Done(arrReply) Then objResult.m_objTrans = ReadTransaction(Value(arrReply, 1), objResult.m_szError)
        ' The error flag depends on whether a transaction came back, so a successful job whose
        ' transaction can't be read still counts as an error.
        objResult.m_bError = objResult.m_objTrans Is Nothing
        ' Text that ReadTransaction left in m_szError takes priority; the comms error is used only
        ' when that is empty.
        If objResult.m_bError AndAlso String.IsNullOrEmpty(objResult.m_szError) Then objResult.m_szError = m_szLastError
        Return objResult
    End Function

    ''' <summary>Stores a track (serialised by the caller into objTrackStream) on the master.</summary>
    Public Function StoreTrack(ByVal lClerkID As Long, ByVal lClerkToRelease As Long, ByVal iLocation As Integer, ByVal objTrans As cTransaction, ByVal objTrackStream As Stream, ByVal bTraining As Boolean, ByVal bBillRelease As Boolean, ByVal bWasLocalMode As Boolean, ByVal lPrintGroupNo As Long) As cStoreTrackResult
        ' objTrans goes across as a value in its own right, and the caller's serialised stream
        ' follows lPrintGroupNo as the last value.
        Return ReadStore(DoJob("StoreTrack", lClerkID, lClerkToRelease, iLocation, objTrans, bTraining, bBillRelease, bWasLocalMode, lPrintGroupNo, objTrackStream))
    End Function

    Public Function MakeTrackNextTableOrTab(ByVal lClerkID As Long, ByVal iLocation As Integer, ByVal objTrans As cTransaction, ByVal objTrackStream As Stream, ByVal bTraining As Boolean, ByVal bLocalMode As Boolean, ByVal eNewTrackType As cTransaction.eTrackType) As cStoreTrackResult
        ' The order here is clerk, location, transaction, training, local mode, new track type,
        ' then the stream.
        Return ReadStore(DoJob("MakeTrackNextTableOrTab", lClerkID, iLocation, objTrans, bTraining, bLocalMode, eNewTrackType, objTrackStream))
    End Function

    Public Function SubTrackFinalized(ByVal szTrackGUID As String, ByVal bEmpty As Boolean, ByVal dSaleTotal As Double, ByVal szPayAtTableRef As String, ByVal bFinal As Boolean, ByVal eTrackType As cTransaction.eTrackType, ByVal lOffset As Long, ByVal iTransPos As Integer) As cStoreTrackResult
        ' This job also answers in the store shape and is read by ReadStore.
        Return ReadStore(DoJob("SubTrackFinalized", szTrackGUID, bEmpty, dSaleTotal, szPayAtTableRef, bFinal, eTrackType, lOffset, iTransPos))
    End Function

    Private Function ReadStore(ByVal arrReply() As String) As cStoreTrackResult
        Dim objResult As New cStoreTrackResult
        ' Success gives field 1 as the store error code and field 2 as a number. Failure gives
        ' eFailed with the last comms error. Unlike ReadTrack, there is no separate check for a
        ' missing answer.
        If Done(arrReply) Then
            objResult.m_eErrorCode = CType(cUtilities.StringToInt(Value(arrReply, 1)), cStoreTrackResult.eNumErrorCodes)
            objResult.m_lLongData = cUtilities.StringToLong(Value(arrReply, 2))
        Else
            objResult.m_eErrorCode = cStoreTrackResult.eNumErrorCodes.eFailed
            objResult.m_szError = m_szLastError
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' The transaction is serialised into a temp .Bin file named by a GUID, the bytes are read
    ''' back, and the file is removed before the bytes are sent.
    ''' </summary>
    Public Function StoreTrackAfterUpdate(ByVal szAppPath As String, ByVal objTrans As cTransaction, ByVal objClerk As cClerkRec, ByVal iEcrNo As Integer) As Boolean
        If objTrans Is Nothing Then Return False
        Dim szFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".Bin")
        Dim szError As String = String.Empty
        ' A Serialize result of 0 or less counts as failure. Its error text is copied to
        ' m_szLastError so that callers read it the same way as a comms error.
        If objTrans.Serialize(szFile, szError) <= 0 Then
            m_szLastError = szError
            Return False
        End If
        Dim arrTrack() As Byte = File.ReadAllBytes(szFile)
        ' The temp file is deleted before the job, so it is not left behind even if the send then
        ' fails.
        cUtilities.DeleteFile(szFile)
        Return Done(DoJob("StoreTrackAfterUpdate", objTrans, objClerk, iEcrNo, arrTrack))
    End Function

    Public Function UpdateTrackInfo(ByVal lClerkID As Long, ByVal iLocation As Integer, ByVal objTrans As cTransaction, ByVal objTrackStream As Stream, ByVal bTraining As Boolean, ByVal iEcrNo As Integer, ByVal bReleaseTrackLock As Boolean) As Boolean
        ' The track stream is the last value, after the lock release flag.
        Return Done(DoJob("UpdateTrackInfo", lClerkID, iLocation, objTrans, bTraining, iEcrNo, bReleaseTrackLock, objTrackStream))
    End Function

    Public Function ChangeTransactionGUID(ByVal szFromGUID As String, ByVal objNewTrack As cTransaction) As cChangeTransactionGUIDResult
        Dim objResult As New cChangeTransactionGUIDResult
        Dim arrReply() As String = DoJob("ChangeTransactionGUID", szFromGUID, objNewTrack)
        objResult.m_bError = Not Done(arrReply)
        ' On success, field 1 is decoded straight into objResult and DecodeRecord's return value
        ' is not used.
        If objResult.m_bError Then objResult.m_szError = m_szLastError Else DecodeRecord(Value(arrReply, 1), objResult)
        Return objResult
    End Function

    Public Function RemoveTrackFromMaster(ByVal szTrackGUID As String, ByVal bEmpty As Boolean, ByVal bLocalMode As Boolean, ByVal dSaleTotal As Double, ByVal szPayAtTableRef As String, ByVal bFinal As Boolean, ByVal eTrackType As cTransaction.eTrackType, ByVal lOffset As Long) As Boolean
        Return Done(DoJob("RemoveTrackFromMaster", szTrackGUID, bEmpty, bLocalMode, dSaleTotal, szPayAtTableRef, bFinal, eTrackType, lOffset))
    End Function

    Public Function SendBackupTrack(ByVal szTrackFile As String) As Boolean
        ' A missing file returns False without running any job. Otherwise the name part and the
        ' file's bytes are sent.
        If Not File.Exists(szTrackFile) Then Return False
        Return Done(DoJob("SendBackupTrack", Path.GetFileName(szTrackFile), File.ReadAllBytes(szTrackFile)))
    End Function

    Public Function AnySuspendedTracks(ByVal iLocation As Integer, ByVal lClerkID As Long, ByVal szCurrentTrackGUID As String, ByVal bTraining As Boolean, ByVal bKeepSeparateTrainingTracks As Boolean) As Boolean
        Dim arrReply() As String = DoJob("AnySuspendedTracks", iLocation, lClerkID, szCurrentTrackGUID, bTraining, bKeepSeparateTrainingTracks)
        ' Only an exact "1" in field 1 means yes. A failed job also gives False, so callers cannot
        ' tell failure apart from no suspended tracks.
        Return Done(arrReply) AndAlso Value(arrReply, 1) = "1"
    End Function

    ''' <summary>The master's tracks of terminal lEcr (suspended sales, or the others).</summary>
    Public Function GetTracksList(ByVal lEcr As Long, ByVal eType As cTransaction.eTrackType, ByVal bSuspended As Boolean, ByVal bTraining As Boolean, ByVal bExt As Boolean, ByVal lOffset As Long) As Collection
        ' Both GetTracksList overloads return the records as a Collection through ReadTracks.
        Return ReadTracks(DoJob("GetTracksList", lEcr, eType, bSuspended, bTraining, bExt, lOffset))
    End Function

    ''' <summary>The master's tracks of location lEcrLocation (lTraining -1 for training tracks).</summary>
    Public Function GetTracksList(ByVal lEcrLocation As Long, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long, ByVal lTraining As Long, ByVal bActiveOnly As Boolean) As Collection
        ' This overload is told apart from the other by its parameter list. It runs a separate
        ' job, GetTracksListForLocation.
        Return ReadTracks(DoJob("GetTracksListForLocation", lEcrLocation, eType, lOffset, lTraining, bActiveOnly))
    End Function

    Public Function GetTrackInfoList(ByVal lOffset As Long, ByVal eType As cTransaction.eTrackType, ByVal bTraining As Boolean, ByVal bEngineer As Boolean, ByVal iEcrLocation As Integer, ByVal bGetTrackingSS As Boolean) As Collection
        Return ReadTracks(DoJob("GetTrackInfoList", lOffset, eType, bTraining, bEngineer, iEcrLocation, bGetTrackingSS))
    End Function

    Public Function GetTrackListFromTrackCard(ByVal szCardNo As String, ByVal bTraining As Boolean, ByVal bEngineer As Boolean, ByVal iEcrLocation As Integer, ByVal bPrimeAlex As Boolean, ByVal bPrimeUnpaid As Boolean, ByVal bPrimeLocal As Boolean) As Collection
        ' Card lookups come back in the same record shape as the other list jobs.
        Return ReadTracks(DoJob("GetTrackListFromTrackCard", szCardNo, bTraining, bEngineer, iEcrLocation, bPrimeAlex, bPrimeUnpaid, bPrimeLocal))
    End Function

    ''' <summary>The answer's track records; Nothing when there was no answer.</summary>
    Private Function ReadTracks(ByVal arrReply() As String) As Collection
        ' A failed job gives Nothing. Field 1 is decoded into a Collection of cTrackMasterRec.
        If Not Done(arrReply) Then Return Nothing
        Return ToCollection(Of cTrackMasterRec)(Value(arrReply, 1))
    End Function

    Public Function SetTrackOwner(ByVal objTrackRec As cTrackMasterRec, ByVal iNewOwner As Integer) As cSetTrackOwnerResult
        Dim objResult As New cSetTrackOwnerResult
        ' The whole track record is sent as the job's value, not just its GUID.
        objResult.m_bOK = Done(DoJob("SetTrackOwner", objTrackRec, iNewOwner))
        ' m_szError is filled only when the job fails.
        If Not objResult.m_bOK Then objResult.m_szError = m_szLastError
        Return objResult
    End Function

    Public Function EditClerkLock(ByVal szFileName As String, ByVal lClerkToLock As Long) As Boolean
        Return Done(DoJob("EditClerkLock", szFileName, lClerkToLock))
    End Function

    Public Function EditTrackMasterField(ByVal szTransID As String, ByVal szField As String, ByVal szValue As String, ByVal objClerk As cClerkRec) As Boolean
        Return Done(DoJob("EditTrackMasterField", szTransID, szField, szValue, objClerk))
    End Function

    Public Function ClearAllTracks() As Boolean
        Return Done(DoJob("ClearAllTracks"))
    End Function

    Public Function ResetAllTrackLocks(ByVal bIncludeClerkLocks As Boolean, ByVal objClerk As cClerkRec) As Boolean
        Return Done(DoJob("ResetAllTrackLocks", bIncludeClerkLocks, objClerk))
    End Function

    Public Function ResetTrackLocksForTill(ByVal lTerminalNo As Long, ByVal objClerk As cClerkRec) As Boolean
        Return Done(DoJob("ResetTrackLocksForTill", lTerminalNo, objClerk))
    End Function

    Public Function ResetTrackLocksForTrack(ByVal iTerminalNo As Integer, ByVal szTransGUID As String, ByVal lClerkID As Long, ByVal bResetClerkLock As Boolean) As Boolean
        Return Done(DoJob("ResetTrackLocksForTrack", iTerminalNo, szTransGUID, lClerkID, bResetClerkLock))
    End Function

#End Region

#Region "Numbers and settings kept on the master"

    ''' <summary>The master's next number of counter eType (0 when it can't give one).</summary>
    Public Function NextOrderNo(ByVal eType As cControl.ControlTypes, ByVal lMaxNo As Long) As Long
        ' 0 is returned on failure; field 1 holds the next number.
        Dim arrReply() As String = DoJob("NextOrderNo", eType, lMaxNo)
        If Not Done(arrReply) Then Return 0
        Return cUtilities.StringToLong(Value(arrReply, 1))
    End Function

    Public Function ResetBillNumbers() As Boolean
        Return Done(DoJob("ResetBillNumbers"))
    End Function

    Public Function ResetTicketNumbers() As Boolean
        Return Done(DoJob("ResetTicketNumbers"))
    End Function

    Public Function GetRandomCodes(ByVal iCodesToGet As Integer, ByVal iMin As Integer, ByVal iMax As Integer, ByVal szType As String) As cGetRandomCodesResult
        Dim objResult As New cGetRandomCodesResult
        Dim arrReply() As String = DoJob("GetRandomCodes", iCodesToGet, iMin, iMax, szType)
        objResult.m_bError = Not Done(arrReply)
        If objResult.m_bError Then
            objResult.m_szError = m_szLastError
        Else
            ' Field 1 is split on ITEM_SEPARATOR, so the codes stay strings. For example, "12",
            ' the separator, then "40" gives {"12", "40"}.
            objResult.m_arrCodes = Value(arrReply, 1).Split(ITEM_SEPARATOR)
        End If
        Return objResult
    End Function

    ''' <summary>Clears the master's codes of szType; the result says whether it could.</summary>
    Public Function ResetRandomCodes(ByVal szType As String) As cGetRandomCodesResult
        Dim objResult As New cGetRandomCodesResult
        ' This reuses the codes result type but never fills m_arrCodes; only m_bError and
        ' m_szError are set.
        objResult.m_bError = Not Done(DoJob("ResetRandomCodes", szType))
        If objResult.m_bError Then objResult.m_szError = m_szLastError
        Return objResult
    End Function

    Public Function SetClerkStatus(ByVal iLocation As Integer, ByVal lClerkID As Long, ByVal bLoggedOn As Boolean) As Boolean
        Return Done(DoJob("SetClerkStatus", iLocation, lClerkID, bLoggedOn))
    End Function

    Public Function SetMasterSalesItemEnabled(ByVal iType As Integer, ByVal lOffset As Long, ByVal iMode As Short) As Boolean
        Return Done(DoJob("SetMasterSalesItemEnabled", iType, lOffset, iMode))
    End Function

    Public Function DeleteClerkMessages(ByVal arrMessages As ArrayList) As Boolean
        ' The whole list of messages is sent as one value.
        Return Done(DoJob("DeleteClerkMessages", arrMessages))
    End Function

    Public Function RecordEndOfSession(ByVal dtBusinessDate As Date, ByVal szBusDateSeqNo As String, ByVal szLocationCode As String, ByVal iSessionNo As Integer, ByVal iEcrNo As Integer, ByVal iNewSession As Integer, ByVal bSelected As Boolean, ByVal bSingleCommandFileAllECRs As Boolean) As Boolean
        Return Done(DoJob("RecordEndOfSession", dtBusinessDate, szBusDateSeqNo, szLocationCode, iSessionNo, iEcrNo, iNewSession, bSelected, bSingleCommandFileAllECRs))
    End Function

    Public Function CashDecRequired(ByVal objEcr As cECRRec) As cCashDecRequiredResult
        Dim objResult As New cCashDecRequiredResult
        ' The terminal record is echoed into the result before the job runs, so it is there
        ' whatever the outcome.
        objResult.m_objEcrRec = objEcr
        Dim arrReply() As String = DoJob("CashDecRequired", objEcr)
        ' Only "1" in field 1 means a cash declaration is required. A failed job reads as not
        ' required.
        objResult.m_bCashDecRequired = Done(arrReply) AndAlso Value(arrReply, 1) = "1"
        Return objResult
    End Function

    Public Function RemoteSetWebOrderStatus(ByVal iTillNo As Integer, ByVal eStatus As Integer, ByVal lCustomerID As Long, ByVal lOrderNo As Long) As Boolean
        Return Done(DoJob("RemoteSetWebOrderStatus", iTillNo, eStatus, lCustomerID, lOrderNo))
    End Function

#End Region

#Region "Time and attendance"

    Public Function TaLogonLogoff(ByVal lClerkID As Long, ByVal eMode As eTALogonType, ByVal dHoursTolerance As Double, ByVal lCurrentJob As Long, ByVal dtNow As Date) As cTimeAttendanceRec
        ' TaLogonLogoff and TaStatus both reply with a clocking record, read by ReadTA.
        Return ReadTA(DoJob("TaLogonLogoff", lClerkID, eMode, dHoursTolerance, lCurrentJob, dtNow))
    End Function

    Public Function TaStatus(ByVal lClerkID As Long, ByVal dHoursTolerance As Double) As cTimeAttendanceRec
        Return ReadTA(DoJob("TaStatus", lClerkID, dHoursTolerance))
    End Function

    Public Function TaLogoffByID(ByVal lDatabaseID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByRef szError As String) As cTimeAttendanceRec
        ' The date and time go as separate numbers. szError is written only on failure and
        ' otherwise keeps whatever the caller passed in.
        Dim arrReply() As String = DoJob("TaLogoffByID", lDatabaseID, iDay, iMonth, iYear, iHour, iMin)
        If Not Done(arrReply) Then szError = m_szLastError
        Return ReadTA(arrReply)
    End Function

    ''' <summary>The clerks still clocked on, as the master holds them.</summary>
    Public Function GetTAList() As Collection
        Dim arrReply() As String = DoJob("GetTAList")
        If Not Done(arrReply) Then Return Nothing
        ' A failed job gives Nothing; field 1 is decoded into a Collection of cTimeAttendanceRec.
        Return ToCollection(Of cTimeAttendanceRec)(Value(arrReply, 1))
    End Function

    ''' <summary>
    ''' The master's clocking record (m_bUpdated as it reports); m_bCommsError when there was no
    ''' answer.
    ''' </summary>
    Private Function ReadTA(ByVal arrReply() As String) As cTimeAttendanceRec
        Dim objRec As New cTimeAttendanceRec
        ' A missing answer sets m_bCommsError. A job that answered with a failure returns a blank
        ' record without that flag, and only success decodes field 1 into the record.
        If arrReply Is Nothing Then
            objRec.m_bCommsError = True
        ElseIf Done(arrReply) Then
            DecodeRecord(Value(arrReply, 1), objRec)
        End If
        Return objRec
    End Function

#End Region

#Region "Orders, bookings and waiting lists kept on the master"

    Public Sub GetKioskOrders(ByVal objTillRec As cKioskOrdersTillRec)
        ' The terminal number comes from the record passed in. m_arrRecords is replaced only on
        ' success, and m_szError is written only on failure.
        Dim arrReply() As String = DoJob("GetKioskOrders", objTillRec.m_iTerminalNo)
        objTillRec.m_bError = Not Done(arrReply)
        If objTillRec.m_bError Then objTillRec.m_szError = m_szLastError Else objTillRec.m_arrRecords = DecodeRecords(Of cKioskOrders.cKioskOrdersRec)(Value(arrReply, 1))
    End Sub

    Public Sub GetInStoreOrders(ByVal objTillRec As cInStoreOrdersTillRec)
        Dim arrReply() As String = DoJob("GetInStoreOrders", objTillRec.m_iTerminalNo)
        objTillRec.m_bError = Not Done(arrReply)
        If objTillRec.m_bError Then objTillRec.m_szError = m_szLastError Else objTillRec.m_arrRecords = DecodeRecords(Of cInStoreOrders.cInStoreOrdersRec)(Value(arrReply, 1))
    End Sub

    Public Sub GetWaitingList(ByVal objTillRec As cWaitingListTillRec, ByVal iAreaNo As Integer)
        Dim arrReply() As String = DoJob("GetWaitingList", objTillRec.m_iTerminalNo, iAreaNo)
        objTillRec.m_bError = Not Done(arrReply)
        If objTillRec.m_bError Then objTillRec.m_szError = m_szLastError Else objTillRec.m_arrRecords = DecodeRecords(Of cWaitingList.cWaitingListRec)(Value(arrReply, 1))
    End Sub

    Public Sub GetPlayLinkCheckins(ByVal objTillRec As cPlayLinkCheckinRec, ByVal objEcr As cECRRec)
        ' Besides the terminal number, the record's m_eStatus and the terminal record are sent as
        ' filters.
        Dim arrReply() As String = DoJob("GetPlayLinkCheckins", objTillRec.m_iTerminalNo, objTillRec.m_eStatus, objEcr)
        objTillRec.m_bError = Not Done(arrReply)
        If objTillRec.m_bError Then objTillRec.m_szError = m_szLastError Else objTillRec.m_arrRecords = DecodeRecords(Of cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec)(Value(arrReply, 1))
    End Sub

    Public Sub GetSteltronicOrders(ByVal objTillRec As cSteltronicOrdersTillRec, ByVal lOffset As Long, ByVal eLineType As cSteltronicOrdersDet.cSteltronicOrdersDetRec.eLineType, ByVal eStatusCode As cSteltronicOrdersHead.cSteltronicOrdersHeadRec.eStatusCode, ByVal szOrderNo As String)
        ' Only the filter values are sent here, not the record's terminal number; the record just
        ' receives the outcome.
        Dim arrReply() As String = DoJob("GetSteltronicOrders", lOffset, eLineType, eStatusCode, szOrderNo)
        objTillRec.m_bError = Not Done(arrReply)
        If objTillRec.m_bError Then objTillRec.m_szError = m_szLastError Else objTillRec.m_arrRecords = DecodeRecords(Of cSteltronicOrdersHead.cSteltronicOrdersHeadRec)(Value(arrReply, 1))
    End Sub

    Public Sub GetWastageBook(ByVal objTillRec As cWasteageTillRec)
        ' The terminal's record is filled in place by ReadWastage.
        ReadWastage(DoJob("GetWastageBook", objTillRec.m_iTerminalNo), objTillRec)
    End Sub

    Public Function ResetWastage(ByVal szData As String) As cWasteageTillRec
        ' The reset's reply has the same shape as the wastage book, so a fresh record is filled
        ' and returned.
        Dim objTillRec As New cWasteageTillRec
        ReadWastage(DoJob("ResetWastage", szData), objTillRec)
        Return objTillRec
    End Function

    ''' <summary>
    ''' The wastage book headers of the answer, each followed by its lines: field 1 the first header,
    ''' field 2 its lines, field 3 the next header, and so on.
    ''' </summary>
    Private Sub ReadWastage(ByVal arrReply() As String, ByVal objTillRec As cWasteageTillRec)
        ' On failure only the error fields change and any earlier records stay as they were.
        objTillRec.m_bError = Not Done(arrReply)
        If objTillRec.m_bError Then
            objTillRec.m_szError = m_szLastError
            Exit Sub
        End If
        Dim arrHeaders As New List(Of cWastageBookHead.cWastageBookHeadRec)
        ' Elements alternate between header and lines from element 1 on. With Length 5, i takes 1
        ' and 3: headers at 1 and 3, their lines at 2 and 4.
        For i As Integer = 1 To arrReply.Length - 1 Step 2
            Dim objHeader As cWastageBookHead.cWastageBookHeadRec = DecodeRecord(arrReply(i), New cWastageBookHead.cWastageBookHeadRec)
            ' Every header gets a new lines list, left empty when nothing decodes from its lines
            ' field.
            objHeader.m_arrLines = New ArrayList
            Dim arrLines() As cWastageBookDet.cWastageBookDetRec = DecodeRecords(Of cWastageBookDet.cWastageBookDetRec)(Value(arrReply, i + 1))
            If arrLines IsNot Nothing Then objHeader.m_arrLines.AddRange(arrLines)
            arrHeaders.Add(objHeader)
        Next
        ' The collected headers replace whatever the record held before.
        objTillRec.m_arrRecords = arrHeaders.ToArray()
    End Sub

    Public Function GetKioskTransaction(ByVal szTrackGUID As String) As cGetKioskTransactionResult
        Dim objResult As New cGetKioskTransactionResult
        Dim arrReply() As String = DoJob("GetKioskTransaction", szTrackGUID)
        objResult.m_bError = Not Done(arrReply)
        ' On success field 1 becomes the transaction, and the result's m_szError is passed to
        ' ReadTransaction with it. GetInStoreTransaction works the same way.
        If objResult.m_bError Then objResult.m_szError = m_szLastError Else objResult.m_objTransaction = ReadTransaction(Value(arrReply, 1), objResult.m_szError)
        Return objResult
    End Function

    Public Function GetInStoreTransaction(ByVal szTrackGUID As String) As cGetInstoreTransactionResult
        Dim objResult As New cGetInstoreTransactionResult
        Dim arrReply() As String = DoJob("GetInStoreTransaction", szTrackGUID)
        objResult.m_bError = Not Done(arrReply)
        If objResult.m_bError Then objResult.m_szError = m_szLastError Else objResult.m_objTransaction = ReadTransaction(Value(arrReply, 1), objResult.m_szError)
        Return objResult
    End Function

    Public Sub UpdateKioskOrder(ByVal objRec As cKioskOrders.cKioskOrdersRec, ByVal objResult As cUpdateKioskOrderResult)
        ' The order record goes across as its encoded string. Only the error fields of objResult
        ' are set; the same holds for the other Update methods below.
        objResult.m_bError = Not Done(DoJob("UpdateKioskOrder", EncodeRecord(objRec)))
        If objResult.m_bError Then objResult.m_szError = m_szLastError
    End Sub

    Public Sub UpdateInStoreOrder(ByVal objRec As cInStoreOrders.cInStoreOrdersRec, ByVal objResult As cUpdateInStoreOrderResult)
        objResult.m_bError = Not Done(DoJob("UpdateInStoreOrder", EncodeRecord(objRec)))
        If objResult.m_bError Then objResult.m_szError = m_szLastError
    End Sub

    Public Sub UpdatePlayLinkRecord(ByVal objRec As cPlayLinkBookingsHead.cPlayLinkBookingsHeadRec, ByVal objResult As cUpdatePlayLinkRecordResult)
        objResult.m_bError = Not Done(DoJob("UpdatePlayLinkRecord", EncodeRecord(objRec)))
        If objResult.m_bError Then objResult.m_szError = m_szLastError
    End Sub

    Public Sub UpdateWaitingList(ByVal objRec As cWaitingList.cWaitingListRec, ByVal objResult As cRemoveWaitingListResult)
        objResult.m_bError = Not Done(DoJob("UpdateWaitingList", EncodeRecord(objRec)))
        If objResult.m_bError Then objResult.m_szError = m_szLastError
    End Sub

    Public Sub RemoveWaitingList(ByVal szGUID As String, ByVal objResult As cRemoveWaitingListResult)
        Dim arrReply() As String = DoJob("RemoveWaitingList", szGUID)
        objResult.m_bError = Not Done(arrReply)
        ' m_bDeleted is set only on success, and only an exact "1" makes it True.
        If objResult.m_bError Then objResult.m_szError = m_szLastError Else objResult.m_bDeleted = Value(arrReply, 1) = "1"
    End Sub

    Public Sub UpdateSMSStatus(ByVal szGUID As String, ByVal eStatus As cWaitingList.cWaitingListRec.eSMSStatus, ByVal objResult As cRemoveWaitingListResult)
        objResult.m_bError = Not Done(DoJob("UpdateSMSStatus", szGUID, eStatus))
        If objResult.m_bError Then objResult.m_szError = m_szLastError
    End Sub

    Public Function GetReservationList(ByVal lTableNo As Long, ByVal eStatus As cReservationRec.eStatus) As Collection
        Dim arrReply() As String = DoJob("GetReservationList", lTableNo, eStatus)
        If Not Done(arrReply) Then Return Nothing
        ' A failed job gives Nothing; field 1 is decoded into a Collection of cReservationRec.
        Return ToCollection(Of cReservationRec)(Value(arrReply, 1))
    End Function

    Public Function UpdateReservationByID(ByVal objRec As cReservationRec, ByVal bDelete As Boolean) As Boolean
        ' The record is encoded and sent with the delete flag.
        Return Done(DoJob("UpdateReservationByID", EncodeRecord(objRec), bDelete))
    End Function

    Public Function RemoveReservationType(ByVal lTableNo As Long, ByVal eType As cReservationRec.eStatus) As Boolean
        Return Done(DoJob("RemoveReservationType", lTableNo, eType))
    End Function

    ''' <summary>
    ''' Receipts the master (terminal iMasterEcrNo) holds between the dates and times for the
    ''' filters, added to oResult with their GUID:position keys.
    ''' </summary>
    Public Sub GetReceiptsList(ByVal szDateFrom As String, ByVal szDateTo As String, ByVal szTimeFrom As String, ByVal szTimeTo As String, ByVal lTerminalNo As Long, ByVal lClerkNo As Long, ByVal lTrackType As Long, ByVal lTrackOffset As Long, ByVal lMediaNo As Long, ByVal bAdjustedOnly As Boolean, ByVal oResult As cGetReceiptsListResult, ByVal iMasterEcrNo As Integer)
        Dim arrReply() As String = DoJob("GetReceiptsList", szDateFrom, szDateTo, szTimeFrom, szTimeTo, lTerminalNo, lClerkNo, lTrackType, lTrackOffset, lMediaNo, bAdjustedOnly)
        ' The lists are created only when absent, so repeated calls into the same result object
        ' add to what is already there.
        If oResult.m_arrResults Is Nothing Then oResult.m_arrResults = New ArrayList
        If oResult.m_arrGotKeys Is Nothing Then oResult.m_arrGotKeys = New Hashtable
        ' A failure sets m_bError but stores no message and leaves records gathered earlier
        ' untouched.
        If Not Done(arrReply) Then
            oResult.m_bError = True
            Exit Sub
        End If
        Dim arrRecs() As cReceiptHistoryRec = DecodeRecords(Of cReceiptHistoryRec)(Value(arrReply, 1))
        ' A reply that decodes to nothing changes nothing and is not treated as an error.
        If arrRecs Is Nothing Then Exit Sub
        For Each objRec As cReceiptHistoryRec In arrRecs
            ' Each record is stamped with the master's terminal number passed in.
            objRec.m_iGotFromTerminal = iMasterEcrNo
            ' The key joins the GUID and the position, for example "G:3". A receipt already added
            ' under that key, on this call or an earlier one, is skipped, so the first copy wins.
            Dim szKey As String = objRec.m_szTransGUID & ":" & objRec.m_lTransPos
            If Not oResult.m_arrGotKeys.ContainsKey(szKey) Then
                oResult.m_arrGotKeys.Add(szKey, Nothing)
                oResult.m_arrResults.Add(objRec)
            End If
        Next
    End Sub

#End Region

#Region "Rooms and stock"

    Public Function GetRoomInfo(ByVal szLocationCode As String, ByVal szSiteID As String, ByVal szAreaID As String, ByVal objRoomsInterface As cRoomSiteIdsDetailRec, ByVal szRoomNo As String, ByVal szPaymentMethod As String, ByVal objClerk As cClerkRec, ByVal objEcr As cECRRec, ByVal iRequestType As Integer, ByVal szInquiryInformation As String, ByVal iMaximumReturnedMatches As Integer) As cRoomInfoResult
        Dim objResult As New cRoomInfoResult
        ' The room number asked for is echoed into the result before the job runs.
        objResult.m_szRoomNo = szRoomNo
        ' The interface record is encoded to a string, while the clerk and terminal records are
        ' sent as objects.
        Dim arrReply() As String = DoJob("GetRoomInfo", szLocationCode, szSiteID, szAreaID, EncodeRecord(objRoomsInterface), szRoomNo, szPaymentMethod, objClerk, objEcr, iRequestType, szInquiryInformation, iMaximumReturnedMatches)
        objResult.m_bError = Not Done(arrReply)
        If objResult.m_bError Then
            objResult.m_szErrorDesc = m_szLastError
        Else
            ' On success field 1 decodes into the guest records; on failure only m_szErrorDesc is
            ' filled.
            objResult.m_arrGuestInfo = DecodeRecords(Of cExternalDeviceRoomComms.cRoomResult.cRoomGuest)(Value(arrReply, 1))
        End If
        Return objResult
    End Function

    Public Function PostToRoom(ByVal objData As cPostToRoomData, ByVal objRoomsInterface As cRoomSiteIdsDetailRec) As cPostToRoomResult
        Dim objResult As New cPostToRoomResult
        Dim arrReply() As String = DoJob("PostToRoom", EncodeRecord(objData), EncodeRecord(objRoomsInterface))
        objResult.m_bError = Not Done(arrReply)
        If objResult.m_bError Then
            objResult.m_szErrorDesc = m_szLastError
        Else
            ' Field 1 is the posting's reference and field 2 holds the folio records.
            objResult.m_szReference = Value(arrReply, 1)
            objResult.m_arrFolios = DecodeRecords(Of cExternalDeviceRoomComms.cPostToRoomResult.cFolioResult)(Value(arrReply, 2))
        End If
        Return objResult
    End Function

    Public Function GetAdvancedPLUStockQty(ByVal lPluNo As Long, ByVal dtBusinessDate As Date) As cGetAdvancedPLUStockQtyResult
        Dim objResult As New cGetAdvancedPLUStockQtyResult
        Dim arrReply() As String = DoJob("GetAdvancedPLUStockQty", lPluNo, dtBusinessDate)
        objResult.m_bError = Not Done(arrReply)
        ' On success field 1 is decoded straight into objResult; DecodeRecord's return value is
        ' not used.
        If objResult.m_bError Then objResult.m_szError = m_szLastError Else DecodeRecord(Value(arrReply, 1), objResult)
        Return objResult
    End Function

    Public Function GetAdvancedPLUOpeningBalances(ByVal dtBusinessDate As Date) As cGetAdvancedPLUOpeningBalances
        Dim objResult As New cGetAdvancedPLUOpeningBalances
        Dim arrReply() As String = DoJob("GetAdvancedPLUOpeningBalances", dtBusinessDate)
        objResult.m_bError = Not Done(arrReply)
        ' On success field 1 becomes the array of opening balance records.
        If objResult.m_bError Then objResult.m_szError = m_szLastError Else objResult.m_arrItems = DecodeRecords(Of cPluStockQtyBalance.cPluStockQtyBalanceRec)(Value(arrReply, 1))
        Return objResult
    End Function

    Public Function SetAdvancedPLUStockQty(ByVal objData As cSetAdvancedPLUStockQtyData) As ArrayList
        ' Only the item list of objData is sent, and the reply is read by ReadBalances.
        Return ReadBalances(DoJob("SetAdvancedPLUStockQty", objData.m_arrItems))
    End Function

    Public Function DeductStockQtyAdvanced(ByVal objData As cSetAdvancedPLUStockQtyData) As ArrayList
        ' Deducting sends the same item list under its own job name and reads the same kind of
        ' reply.
        Return ReadBalances(DoJob("DeductStockQtyAdvanced", objData.m_arrItems))
    End Function

    ''' <summary>The new balances; Nothing when there was no answer.</summary>
    Private Function ReadBalances(ByVal arrReply() As String) As ArrayList
        ' A failed job gives Nothing, while a successful job with nothing decoded gives an empty
        ' list, so callers can tell the two apart.
        If Not Done(arrReply) Then Return Nothing
        Dim arrBalances As New ArrayList
        Dim arrRecs() As cPluStockQtyBalance.cEngine.cBalanceRec = DecodeRecords(Of cPluStockQtyBalance.cEngine.cBalanceRec)(Value(arrReply, 1))
        If arrRecs IsNot Nothing Then arrBalances.AddRange(arrRecs)
        Return arrBalances
    End Function

#End Region

End Class
