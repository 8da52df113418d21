''' <summary>
''' The TrackingMaster table: a row for each open track (table or tab) with its file under TRACKS,
''' kind, number, bill, covers, totals, who has it and where.
''' </summary>
Public Class cTrackingMaster
    Inherits cRecordset

    Public Sub New()
        MyBase.New("TrackingMaster")
    End Sub

    ' The row of a track file (by its GUID).
    Public Overloads Function FindTrack(ByVal bReadWrite As Boolean, ByVal szFileName As String, ByVal bBackupToo As Boolean, ByVal bLocalOnly As Boolean) As cFindTrackResult
        Return Result(Query("SELECT * FROM TrackingMaster WHERE TrackFileName = @p0" & If(bBackupToo, "", " AND IsBackup = 0") & If(bLocalOnly, " AND LocalTrack = 1", ""),
                            Not bReadWrite, szFileName))
    End Function

    ' The tracks of a kind and number (a number or bill number of -1 is any), live; of training or not
    ' unless training and live tracks may mix; in the location only when tracks do not float.
    Public Overloads Function FindTrack(ByVal bReadWrite As Boolean, ByVal lLocation As Long, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long,
                                        Optional ByVal lBillNo As Long = -1, Optional ByVal bRemoveTracksOnMasterIfNotOnLocal As Boolean = False,
                                        Optional ByVal bSuspendedOnly As Boolean = False, Optional ByVal bTraining As Boolean = False,
                                        Optional ByVal bInLocationOnly As Boolean = False, Optional ByVal bAllowMixing As Boolean = False,
                                        Optional ByVal lLockedToClerk As Long = -1) As cFindTrackResult
        Return Result(FindTracks(bReadWrite, lLocation, eType, lOffset, lBillNo, If(bSuspendedOnly, 1, -1), bTraining, bInLocationOnly, bAllowMixing, lLockedToClerk))
    End Function

    ' The same tracks (suspended ones too when asked), read only or not; True when there is one.
    Public Overloads Function FindTrack(ByVal lLocation As Long, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long, ByVal lBillNo As Long,
                                        ByVal bReadWrite As Boolean, ByVal bSuspendedToo As Boolean, ByVal bInLocationOnly As Boolean, ByVal bAllowMixing As Boolean) As Boolean
        Return FindTracks(bReadWrite, lLocation, eType, lOffset, lBillNo, If(bSuspendedToo, -1, 0), False, bInLocationOnly, bAllowMixing, -1) AndAlso Not EOF
    End Function

    ' iSuspended: 1 suspended sales only, 0 none, -1 either.
    Private Function FindTracks(ByVal bReadWrite As Boolean, ByVal lLocation As Long, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long, ByVal lBillNo As Long,
                                ByVal iSuspended As Integer, ByVal bTraining As Boolean, ByVal bInLocationOnly As Boolean, ByVal bAllowMixing As Boolean,
                                ByVal lLockedToClerk As Long, Optional ByVal lPickupClerk As Long = -1) As Boolean
        Dim szSql As String = "SELECT * FROM TrackingMaster WHERE TrackType = @p0 AND IsBackup = 0"
        If lOffset <> -1 Then szSql &= " AND Offset = @p1"
        If Not bAllowMixing Then szSql &= " AND Training = @p2"
        If lBillNo <> -1 Then szSql &= " AND BillNo = @p3"
        If bInLocationOnly Then szSql &= " AND Location = @p4"
        If iSuspended <> -1 Then szSql &= " AND SaleSuspend = @p6"
        If lLockedToClerk <> -1 Then szSql &= " AND LockedToClerk = @p5"
        If lPickupClerk > 0 Then szSql &= " AND ClerkForNextPickup IN (0, @p7)"
        Return Query(szSql & " ORDER BY TimeCreated", Not bReadWrite, CInt(eType), lOffset, bTraining, lBillNo, lLocation, lLockedToClerk, iSuspended, lPickupClerk)
    End Function

    ' The tracks of a kind and number that a clerk may pick up: held for no clerk or for lClerk (any, lClerk 0); suspended sales when asked, else those not suspended.
    Public Function FindTrackWithClerkPickup(ByVal bReadWrite As Boolean, ByVal lLocation As Long, ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long,
                                             ByVal lBillNo As Long, ByVal bRemoveTracksOnMasterIfNotOnLocal As Boolean, ByVal bSaleSuspended As Boolean,
                                             ByVal bTraining As Boolean, ByVal bInLocationOnly As Boolean, ByVal bAllowMixing As Boolean, ByVal lClerk As Long) As cFindTrackResult
        Return Result(FindTracks(bReadWrite, lLocation, eType, lOffset, lBillNo, If(bSaleSuspended, 1, 0), bTraining, bInLocationOnly, bAllowMixing, -1, lClerk))
    End Function

    ' Every track (this till's only, or training ones, when asked), backups too when asked.
    Public Function FindAllTracks(ByVal bLocalOnly As Boolean, ByVal bTrainingOnly As Boolean, ByVal bBackupToo As Boolean) As Boolean
        Dim szSql As String = "SELECT * FROM TrackingMaster WHERE 1 = 1" & If(bLocalOnly, " AND LocalTrack = 1", "") & If(bTrainingOnly, " AND Training = 1", "") & If(bBackupToo, "", " AND IsBackup = 0")
        Return Query(szSql & " ORDER BY TrackType, Offset", False) AndAlso Not EOF
    End Function

    ' The tracks kept as a backup (of a location, 0 every one).
    Public Function FindBackupTracks(ByVal lLocation As Long) As cFindTrackResult
        Return Result(Query("SELECT * FROM TrackingMaster WHERE IsBackup = 1" & If(lLocation <> 0, " AND Location = @p0", "") & " ORDER BY TrackType, Offset", False, lLocation))
    End Function

    Private Function Result(ByVal bOK As Boolean) As cFindTrackResult
        Dim objRet As New cFindTrackResult With {.m_bError = Not bOK, .m_szError = If(bOK, String.Empty, GetLastError.Description)}
        objRet.m_bFound = bOK AndAlso Not EOF
        Return objRet
    End Function

    ' The backup tracks whose files are here become live tracks.
    Public Function MakeBackupTracksLive(ByVal szAppPath As String) As cMakeBackupTracksLiveResult
        Dim objRet As New cMakeBackupTracksLiveResult
        If FindBackupTracks(0).m_bError Then
            objRet.m_bError = True
            objRet.m_szError = GetLastError.Description
            Return objRet
        End If
        Do While Not EOF
            If IO.File.Exists(cTransaction.TrackPath(szAppPath, StringValue("TrackFileName"))) Then
                Edit()
                SetFields("IsBackup", False)
                If Not Update() Then
                    objRet.m_bError = True
                    objRet.m_szError = GetLastError.Description
                End If
            End If
            MoveNext()
        Loop
        Close()
        Return objRet
    End Function

    ' The sale's track row and file go.
    Public Overloads Function DeleteTrack(ByVal objTrans As cTransaction, Optional ByVal szAppPath As String = "", Optional ByVal eType As eNumTrackingType = eNumTrackingType.ePosLinkTrack,
                                Optional ByVal szFrom As String = "") As cDeleteTrackResult
        Dim objRet As New cDeleteTrackResult
        objRet.m_bOK = DeleteTrackFile(szAppPath, objTrans.TransactionGUID)
        If Not objRet.m_bOK Then objRet.m_szError = GetLastError.Description
        cLog.Log(szAppPath, cLog.eLogType.TrackAdd, "DeleteTrack " & objTrans.TrackDescription & " " & objTrans.TransactionGUID & " " & eType.ToString & " from " & szFrom)
        Return objRet
    End Function

    ' Removes a track's row (by file GUID) and, with an app path, its file.
    Friend Function DeleteTrackFile(ByVal szAppPath As String, ByVal szFileName As String) As Boolean
        If szAppPath.Length > 0 Then
            Try
                IO.File.Delete(cTransaction.TrackPath(szAppPath, szFileName))
            Catch ex As Exception
                SetError(ex.Message)
            End Try
        End If
        Return DeleteTrack(szFileName, True)
    End Function

    ' The row of a track file whose file has gone (its backup rows too when asked).
    Public Overloads Function DeleteTrack(ByVal szFileName As String, ByVal bBackupToo As Boolean) As Boolean
        ' Query runs the statement with its value as a parameter (it returns no rows).
        Dim bOK As Boolean = Query("DELETE FROM TrackingMaster WHERE TrackFileName = @p0" & If(bBackupToo, "", " AND IsBackup = 0"), False, szFileName)
        Close()
        Return bOK
    End Function

    ' A row by its ID (a completed track's).
    Public Overloads Function DeleteTrack(ByVal lID As Long) As Boolean
        Dim bOK As Boolean = Query("DELETE FROM TrackingMaster WHERE ID = @p0", False, lID)
        Close()
        Return bOK
    End Function

    ' An open track whose bill head office has (TrackFileSent) is sent again as it stands now, as a
    ' printed bill is sent (TransactionsToSend, .BIL), so the bill there follows the track.
    Public Shared Sub SendTrackUpdateMessage(ByVal szAppPath As String, ByVal objTrans As cTransaction, ByVal objThisEcr As cECRRec, ByVal iSessionNo As Integer)
        If objTrans Is Nothing OrElse objTrans.TrackFileSent.Length = 0 Then Return
        objTrans.CreateSendTransaction(szAppPath, objThisEcr, 0, True, ".BIL", cGlobalOptions.GetOption.LocationCode,
                                       cGlobalOptions.GetOption(cGlobalFlags.eFlagOptions.Anywhere_SendTransFileCompressed), False, iSessionNo, cTransItem.eAddSource.Unknown)
    End Sub

    ' A completed track's last state goes the same way (its sale as this till holds it, else its file).
    Public Shared Sub SendTrackCompleteMessage(ByVal szAppPath As String, ByVal objTrack As cTrackMasterRec, ByVal objThisEcr As cECRRec, ByVal iSessionNo As Integer)
        If objTrack Is Nothing Then Return
        SendTrackUpdateMessage(szAppPath, If(objTrack.m_ObjTransaction, cTransaction.Deserialize(objTrack.GetTrackPath(szAppPath))), objThisEcr, iSessionNo)
    End Sub

    ' Tracks open on the till for another clerk (other than the one named): how many.
    Public Function TrackInUse(ByVal iEcrNo As Integer, Optional ByVal lClerkID As Long = 0) As Long
        If EOF Then Return 0
        Return If(IntValue("OnEcr") <> 0 AndAlso IntValue("OnEcr") <> iEcrNo, 1, 0)
    End Function

    ' Whether the current track is locked to a clerk other than the one named (its clerk, 0 when not).
    Public Function TrackLockedToClerk(ByVal lClerkID As Long, ByVal lLockType As Long) As Long
        If EOF Then Return 0
        Dim lLockedTo As Long = LongValue("LockedToClerk")
        Return If(lLockedTo <> 0 AndAlso lLockedTo <> lClerkID, lLockedTo, 0)
    End Function

    ' The latest time in a date column of the rows matching the condition.
    Public Shared Function MaxTime(ByVal szField As String, ByVal szWhere As String) As Date
        Dim objRs As New cTrackingMaster
        Dim dtMax As Date = Date.MinValue
        If objRs.Find(szWhere, True) Then
            Do While Not objRs.EOF
                If objRs.DateValue(szField) > dtMax Then dtMax = objRs.DateValue(szField)
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        Return dtMax
    End Function

    ' The current row as one line of text (cTrackMasterRec.DecodeString reads it), on the till named.
    Public Function ReplyString(ByVal iEcrNo As Integer) As String
        Dim objRec As New cTrackMasterRec
        objRec.InitFromDatabase(Me)
        Return objRec.ReplyString(iEcrNo)
    End Function

    Public Class cDeleteTrackResult

        Public m_bOK As Boolean
        Public m_szError As String

    End Class

    Public Class cFindTrackResult

        Public m_bError As Boolean
        Public m_bFound As Boolean
        Public m_szError As String

    End Class

    Public Class cMakeBackupTracksLiveResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Enum eNumTrackingType
        eBackup
        eFloatEmpty
        ePosLinkTrack
    End Enum

    Public Enum eTrackType
        eTrackTable
    End Enum

End Class
