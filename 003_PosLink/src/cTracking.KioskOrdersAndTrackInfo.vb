' Collects order lists, wastage books and track lists for this terminal from the other online
' terminals, the track master and local track files. Kiosk and in-store orders are gathered
' concurrently: one cDoJobTask is built per online terminal, all are started, their m_bComplete
' flags are polled every 200 ms for up to 10 seconds, and only finished jobs are copied into the
' result array. The wastage book is gathered one terminal at a time over a single reused
' cTCPClient2 that connects, requests and disconnects for each terminal. Track lists come from
' ConnectToTrackMasterWithJournal, which leaves its connection in the shared m_eTrackMasterResult,
' plus optional local lists, merged into a Collection keyed by m_szFileName where a later source
' replaces an earlier entry, with the transaction open on this terminal then written over its
' entry. SetTrackOwner changes a track's owner either through the master or by rewriting the local
' .BIN file and local tracking record.
Option Strict Off
Option Explicit On

Imports EposComms.cTCPClient2
Imports System.ServiceProcess
Imports EposDatabase.cTrackingMaster
Imports CustomControl

Partial Public Class cTracking

    '#Region "TCP KIOSK ORDER LISTS"

    Public Function GetKioskOrders(ByVal objThisEcr As EposDatabase.cECRRec) As cGetKioskOrdersResult
        ' Returns one kiosk-orders record for each online terminal whose job finished before the
        ' deadline. Terminals that do not finish in time are left out without any error, and
        ' m_bError is set only when the terminal search yields no jobs at all.
        Dim objFindECR As EposDatabase.cIRCFile
        Dim iNULL As Integer
        Dim iLoop As Integer
        Dim objResult As cGetKioskOrdersResult
        Dim objJobList As ArrayList
        Dim objDoJobTask As cDoJobTask
        Dim objEcrRec As EposDatabase.cECRRec
        Dim dtEndTime As Date
        Dim iBusyCount As Integer
        '//Create return object...
        objResult = New cGetKioskOrdersResult
        '//Find all online EPoS terminals...
        objFindECR = New EposDatabase.cIRCFile
        ' iNULL serves as the index of the next free slot in the result array and is recomputed
        ' before each copy.
        iNULL = 0
        '// Result array of tasks (workers)...
        objJobList = New ArrayList
        ' The search is walked with EOF and MoveNext, and Close below is called whether or not
        ' FindOnlineEcrs returned True.
        If objFindECR.FindOnlineEcrs(-1, True) Then
            While Not objFindECR.EOF
                ' A new cECRRec is made for each terminal and handed to that terminal's job,
                ' unlike GetWastageBook, which reuses one record because it finishes with each
                ' terminal before reading the next.
                objEcrRec = New EposDatabase.cECRRec
                objFindECR.InitEcrRec(objEcrRec)
                '// Create job...
                objDoJobTask = New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcrRec)
                objJobList.Add(objDoJobTask)
                objFindECR.MoveNext()
            End While
        End If
        objFindECR.Close()
        '//Start all other EPoS terminals...
        If objJobList.Count > 0 Then
            ' Every job is started before polling begins, so the single 10-second deadline below
            ' is shared by all terminals rather than applied to each one in turn.
            For Each objDoJobTask In objJobList
                '// Start job...
                Call objDoJobTask.Start_GetKioskOrders()
            Next
            '// Wait until either all done or have waited too long...
            dtEndTime = Date.Now.AddSeconds(10) '// 10 seconds
            ' Each pass counts the unfinished jobs; for example with 3 jobs of which 1 is still
            ' busy, iBusyCount is 1 and the loop sleeps 200 ms and checks again. The loop ends
            ' when the count reaches 0 or the deadline passes, so the worst case is about 10
            ' seconds plus one sleep.
            While DateTime.Now < dtEndTime
                iBusyCount = 0
                For Each objDoJobTask In objJobList
                    If Not objDoJobTask.m_bComplete Then
                        iBusyCount += 1
                    End If
                Next
                '// If all done then return them else carry on waiting...
                If iBusyCount = 0 Then
                    Exit While
                Else
                    System.Threading.Thread.Sleep(200)
                End If
            End While
            '// Generate result...
            For Each objDoJobTask In objJobList
                ' Only completed jobs contribute, and each one grows m_arrRecords by one element
                ' in job order; with jobs A done, B timed out and C done, the array ends with
                ' length 2 holding A then C.
                If objDoJobTask.m_bComplete Then
                    '//copy in item...
                    If objResult.m_arrRecords Is Nothing Then
                        ' While nothing has been copied the array is Nothing, so the first record
                        ' goes to index 0; ReDim Preserve creates the array in that case.
                        iNULL = 0
                    Else
                        iNULL = objResult.m_arrRecords.Length
                    End If
                    ' ReDim gives upper bound iNULL, that is iNULL + 1 elements, so index iNULL is
                    ' the new last slot and earlier records are kept.
                    ReDim Preserve objResult.m_arrRecords(iNULL)
                    objResult.m_arrRecords(iNULL) = objDoJobTask.m_objKioskOrdersRec
                End If
            Next
        Else
            '//No online EPoS terminals so...
            objResult.m_bError = True
            objResult.m_szError = EposDatabase.cUsrTxt.Txt("No Online Terminals")
        End If
        ' If every job timed out, m_arrRecords stays Nothing while m_bError stays unset, so
        ' callers must read a Nothing array as an empty list.
        Return objResult
    End Function

    '#End Region

    '#Region "TCP INSTORE ORDER LIST"

    Public Function GetInStoreOrders(ByVal objThisEcr As EposDatabase.cECRRec) As cGetInStoreOrdersResult
        ' Follows the same fan-out, poll and collect sequence as GetKioskOrders, but starts each
        ' job with Start_GetInStoreOrders and copies m_objInStoreOrdersRec; a change to the wait
        ' or to the copying in one method has to be made in the other as well.
        Dim objFindECR As EposDatabase.cIRCFile
        Dim iNULL As Integer
        Dim iLoop As Integer
        Dim objResult As cGetInStoreOrdersResult
        Dim objJobList As ArrayList
        Dim objDoJobTask As cDoJobTask
        Dim objEcrRec As EposDatabase.cECRRec
        Dim dtEndTime As Date
        Dim iBusyCount As Integer
        '//Create return object...
        objResult = New cGetInStoreOrdersResult
        '//Find all online EPoS terminals...
        objFindECR = New EposDatabase.cIRCFile
        iNULL = 0
        '// Result array of tasks (workers)...
        objJobList = New ArrayList
        If objFindECR.FindOnlineEcrs(-1, True) Then
            While Not objFindECR.EOF
                objEcrRec = New EposDatabase.cECRRec
                objFindECR.InitEcrRec(objEcrRec)
                '// Create job...
                objDoJobTask = New cDoJobTask(gblOptions.szAppPath, objThisEcr, objEcrRec)
                objJobList.Add(objDoJobTask)
                objFindECR.MoveNext()
            End While
        End If
        objFindECR.Close()
        '//Start all other EPoS terminals...
        If objJobList.Count > 0 Then
            For Each objDoJobTask In objJobList
                '// Start job...
                Call objDoJobTask.Start_GetInStoreOrders()
            Next
            '// Wait until either all done or have waited too long...
            dtEndTime = Date.Now.AddSeconds(10) '// 10 seconds
            ' Polls at 200 ms intervals until every job reports complete or 10 seconds have
            ' passed.
            While DateTime.Now < dtEndTime
                iBusyCount = 0
                For Each objDoJobTask In objJobList
                    If Not objDoJobTask.m_bComplete Then
                        iBusyCount += 1
                    End If
                Next
                '// If all done then return them else carry on waiting...
                If iBusyCount = 0 Then
                    Exit While
                Else
                    System.Threading.Thread.Sleep(200)
                End If
            End While
            '// Generate result...
            For Each objDoJobTask In objJobList
                ' Jobs still running at the deadline are skipped, so the array length equals the
                ' number of finished jobs, not the number of online terminals.
                If objDoJobTask.m_bComplete Then
                    '//copy in item...
                    If objResult.m_arrRecords Is Nothing Then
                        iNULL = 0
                    Else
                        iNULL = objResult.m_arrRecords.Length
                    End If
                    ReDim Preserve objResult.m_arrRecords(iNULL)
                    ' Records land in the order the terminals came back from FindOnlineEcrs, since
                    ' the job list was built in that order.
                    objResult.m_arrRecords(iNULL) = objDoJobTask.m_objInStoreOrdersRec
                End If
            Next
        Else
            '//No online EPoS terminals so...
            objResult.m_bError = True
            objResult.m_szError = EposDatabase.cUsrTxt.Txt("No Online Terminals")
        End If
        ' m_arrRecords is Nothing when no job finished; m_bError only means no terminal was found.
        Return objResult
    End Function
    '#End Region

    '#Region "GET WASTAGE BOOK"

    Public Function GetWastageBook(ByVal objThisEcr As EposDatabase.cECRRec) As cGetWastageBookResult
        ' Terminals are contacted one after another on the calling thread rather than through
        ' jobs, so total time grows with the number of online terminals, and each Connect call is
        ' given the value 16000.
        Dim objFindECR As EposDatabase.cIRCFile
        Dim objEcrRec As EposDatabase.cECRRec
        Dim objTCPClient2 As EposComms.cTCPClient2
        Dim objResult As cGetWastageBookResult
        Dim iNULL As Integer
        Dim iLoop As Integer

        '//Create return object...
        objResult = New cGetWastageBookResult
        '//Find all online EPoS terminals...
        objFindECR = New EposDatabase.cIRCFile
        ' One cECRRec and one client are reused for every terminal; this holds because each
        ' terminal is fully handled, including Disconnect, before InitEcrRec fills the record for
        ' the next.
        objEcrRec = New EposDatabase.cECRRec
        objTCPClient2 = New EposComms.cTCPClient2(gblOptions.szAppPath, objThisEcr)
        If objFindECR.FindOnlineEcrs(-1, True) Then
            While Not objFindECR.EOF
                objFindECR.InitEcrRec(objEcrRec)
                ' A cWasteageTillRec is appended for every terminal before connecting, so the
                ' array has one entry per terminal found and a connection failure is reported on
                ' that entry's m_bError and m_szError rather than on the overall result.
                If objResult.m_arrWastageRecords Is Nothing Then
                    iNULL = 0
                Else
                    iNULL = objResult.m_arrWastageRecords.Length
                End If
                ReDim Preserve objResult.m_arrWastageRecords(iNULL)
                objResult.m_arrWastageRecords(iNULL) = New cWasteageTillRec
                ' The terminal number is stored first so that even a failed entry says which
                ' terminal it belongs to.
                objResult.m_arrWastageRecords(iNULL).m_iTerminalNo = objEcrRec.EcrNo
                '//Connect to next EPoS terminal...
                If objTCPClient2.Connect(objEcrRec, 16000) Then
                    ' The request fills the entry for this terminal in place, as the array element
                    ' itself is passed.
                    Call objTCPClient2.GetWastageBook(objResult.m_arrWastageRecords(iNULL))
                Else
                    objResult.m_arrWastageRecords(iNULL).m_bError = True
                    ' The message carries the terminal's formatted description with its IP so the
                    ' failing device can be identified from the entry alone.
                    objResult.m_arrWastageRecords(iNULL).m_szError = EposDatabase.cUsrTxt.Txt("Failed To Connect To #1", New String() {objEcrRec.FormattedDescriptionWithIP})
                End If
                ' Disconnect runs after both success and failure so the shared client is released
                ' before the next Connect.
                Call objTCPClient2.Disconnect()
                objFindECR.MoveNext()
            End While
        Else
            '//No online EPoS terminals so...
            objResult.m_bError = True
            ' The overall error is only for the case where the search for online terminals
            ' returned False.
            objResult.m_szError = EposDatabase.cUsrTxt.Txt("No Online Terminals")
        End If
        Call objFindECR.Close()
        Return objResult
    End Function
    '#End Region

    '#Region "GET TRACK INFO LIST"

    Public Function GetTrackInfoList(ByVal objJournal As CustomControl.CustomJournal, ByVal eType As EposDatabase.cTransaction.eTrackType, ByVal lOffset As Long, ByRef bConnectError As Boolean, ByVal bGetLocal As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objCurrentTransaction As EposDatabase.cTransaction, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Collection
        ' Builds one list of tracks of type eType by merging the track master's list and, if
        ' bGetLocal, this terminal's local list, then writing the open transaction over its entry.
        ' Returns Nothing when objThisEcr or objCurrentClerk is Nothing, and also when no source
        ' gave a list and no open transaction of this type exists.
        Dim bGetTracking As Boolean
        Dim bGetTrackingSS As Boolean
        Dim iPrimeSS As Integer
        Dim iPrimeAlex As Integer
        Dim iPrimeUnpaid As Integer
        Dim colInfoList As Collection
        Dim colPrimeLocalList As Collection
        Dim colPrimeAlexList As Collection
        Dim colUnpaidList As Collection
        Dim colFoodTimeList As Collection
        Dim colLiveKioskList As Collection
        Dim colReturn As Collection
        Dim objTrackRec As EposDatabase.cTrackMasterRec
        Dim bTraining As Boolean
        Dim bEngineer As Boolean
        Dim iEcrLocation As Integer

        If objThisEcr Is Nothing Then Return Nothing
        iEcrLocation = objThisEcr.EcrLocation
        bTraining = IsTraining(objCurrentClerk)
        If objCurrentClerk Is Nothing Then Return Nothing
        bEngineer = objCurrentClerk.EngineerClerk
        If objThisEcr Is Nothing Then Return Nothing

        '// Is this track list from the Track Master or Local Tracking...
        Select Case eType
            ' bGetTracking comes from this terminal's flag for the type and decides whether the
            ' master is asked at all, while bGetTrackingSS comes from the global level-2 option
            ' for the same type and is passed to both the master and the local query. For any
            ' other eType both stay False, so only the local list and the open transaction can
            ' contribute.
            Case EposDatabase.cTransaction.eTrackType.TT_ALEX 'Alex
                bGetTracking = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.ER1_TRACKMASTER_ALEX)
                bGetTrackingSS = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMEALEX)
            Case EposDatabase.cTransaction.eTrackType.TT_UNPAID 'UnPaid
                bGetTracking = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.ER1_TRACKMASTER_UNPAID)
                bGetTrackingSS = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMEUNPAID)
            Case EposDatabase.cTransaction.eTrackType.TT_LOCAL  'Local track, just return local list, no need to fetch a list from master...
                bGetTracking = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.ER1_TRACKMASTER_LOCAL)
                bGetTrackingSS = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMELOCAL)
        End Select

        '// If tracking then carry on...
        If bGetTracking Then
            '// Connect to track master & get requested tracks list...
            ConnectToTrackMasterWithJournal(objJournal, False, True, True, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            ' The connect call reports through the shared m_eTrackMasterResult; a Nothing
            ' TcpTrackMaster means no connection, which is passed back through ByRef bConnectError
            ' while the local list is still gathered. bConnectError is only ever set to True here,
            ' so the caller must clear it beforehand.
            If m_eTrackMasterResult.TcpTrackMaster IsNot Nothing Then
                colInfoList = m_eTrackMasterResult.TcpTrackMaster.GetTrackInfoList(lOffset, eType, bTraining, bEngineer, iEcrLocation, bGetTrackingSS)
            Else
                bConnectError = True
            End If
        End If

        '// Get local tracking list...
        If bGetLocal Then
            ' Local tracks are fetched whether or not the master was reached, using the same
            ' offset, type, training, engineer, location and level-2 arguments.
            colPrimeLocalList = GetLocalTrackInfoList(lOffset, eType, bTraining, bEngineer, iEcrLocation, bGetTrackingSS)
        End If

        '// Make list of all tracks...
        '// Master Level 2 Prime List.
        If colInfoList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            ' Merge rule used for every list: the key is m_szFileName, and an existing key is
            ' removed and re-added, so a later source wins and the replaced entry moves to the
            ' end. For example master A, B then local B, C gives A, B (local), C. Keys of this
            ' Collection type match regardless of letter case.
            For Each objTrackRec In colInfoList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        '// Live Alex Track Master List...
        If colPrimeAlexList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            For Each objTrackRec In colPrimeAlexList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        '// Live Local Track Alex List...
        If colPrimeLocalList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            ' Local records are merged after the master list, so a track reported by both sources
            ' keeps its local record.
            For Each objTrackRec In colPrimeLocalList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        '// Live Kiosk List...
        If colLiveKioskList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            For Each objTrackRec In colLiveKioskList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        '// Current track...
        If objCurrentTransaction IsNot Nothing AndAlso objCurrentTransaction.TrackType = eType Then
            '//Get THIS ECRs list of PRIME Tracks...
            If colReturn Is Nothing Then colReturn = New Collection
            ' The open transaction is looked up under its TransactionGUID, the same key space as
            ' m_szFileName; if no entry matches, a new cTrackMasterRec is added so the open bill
            ' always appears in the result.
            If colReturn.Contains(objCurrentTransaction.TransactionGUID) Then
                ' The existing entry is updated in place, so the values below replace whatever the
                ' master or local list reported for this track.
                objTrackRec = colReturn.Item(objCurrentTransaction.TransactionGUID)
            Else
                objTrackRec = New EposDatabase.cTrackMasterRec
                objTrackRec.m_szFileName = objCurrentTransaction.TransactionGUID
                colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            End If
            '//Add in CURRENT BILL DATA...
            objTrackRec.m_Type = objCurrentTransaction.TrackType
            objTrackRec.m_Offset = objCurrentTransaction.Offset
            objTrackRec.m_bTraining = objCurrentTransaction.TrainingTrack
            objTrackRec.m_bSaleSuspend = objCurrentTransaction.SuspendedSale
            objTrackRec.m_lBillNo = objCurrentTransaction.BillNo
            ' m_ObjTransaction holds a reference to the live transaction, so the entry points at
            ' the same object this terminal is editing.
            objTrackRec.m_ObjTransaction = objCurrentTransaction
            ' SaleTotal(True, False) is converted to Double for the subtotal column.
            objTrackRec.m_dSubTotal = CDbl(objCurrentTransaction.SaleTotal(True, False))
            objTrackRec.m_dtTimeBillPrinted = objCurrentTransaction.BillPrintTime
            objTrackRec.m_dtTimeLastStored = objCurrentTransaction.LastStoredTime
            objTrackRec.m_dtTimeOpened = objCurrentTransaction.TimeCreated
            objTrackRec.TrackDescription = objCurrentTransaction.TrackName
            objTrackRec.m_lCovers = objCurrentTransaction.Covers(True)
            If objCurrentClerk IsNot Nothing Then objTrackRec.m_lClerkLastUsed = objCurrentClerk.ClerkID
            objTrackRec.PLUCount = objCurrentTransaction.PluCount(True, True)
            ' m_iOnEcr records this terminal's number for the open bill; objThisEcr was checked
            ' for Nothing at the start.
            objTrackRec.m_iOnEcr = objThisEcr.EcrNo
        End If

        Return colReturn
    End Function

    '#Region "Get all tracks with a specific id/track card number [T_PosFiles.TrackCardNo]"

    Public Function GetTrackListFromTrackCard(ByVal objJournal As CustomControl.CustomJournal, ByVal szCardNo As String, ByRef bConnectError As Boolean, ByVal bGetLocal As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Collection
        ' Collects every track tied to card number szCardNo from the track master and, if
        ' bGetLocal, from local tracking, merging them by m_szFileName with later lists replacing
        ' earlier ones. Unlike GetTrackInfoList it always contacts the master, takes the training
        ' state from TrainingClerk directly, and passes all three level-2 global options to the
        ' master in one call.
        Dim iEcrLocation As Integer
        Dim colPrimeList As Collection
        Dim colPrimeAlexList As Collection
        Dim colPrimeUnPaidList As Collection
        Dim colTrackList As Collection
        Dim objTrackRec As EposDatabase.cTrackMasterRec
        Dim colReturn As Collection
        Dim bTraining As Boolean
        Dim bEngineer As Boolean

        ' Without a terminal or a clerk the call returns Nothing before any connection is made.
        If objThisEcr IsNot Nothing Then
            iEcrLocation = objThisEcr.EcrLocation
        Else
            Return Nothing
        End If
        If objCurrentClerk IsNot Nothing Then
            bTraining = objCurrentClerk.TrainingClerk
            bEngineer = objCurrentClerk.EngineerClerk
        Else
            Return Nothing
        End If

        '// Connect to track master & get requested tracks list...
        ConnectToTrackMasterWithJournal(objJournal, False, True, True, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
        ' A Nothing TcpTrackMaster means the connection failed; the caller learns this through
        ' ByRef bConnectError, which is never reset to False here.
        If m_eTrackMasterResult.TcpTrackMaster IsNot Nothing Then
            colTrackList = m_eTrackMasterResult.TcpTrackMaster.GetTrackListFromTrackCard(szCardNo, bTraining, bEngineer, objThisEcr.EcrLocation, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMEALEX), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMEUNPAID), EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMELOCAL))
        Else
            bConnectError = True
        End If

        '// Get local tracking list...
        If bGetLocal Then
            ' The local lookup uses only the card number, training and engineer flags, with no
            ' location filter.
            colPrimeList = GetLocalTrackListFromTrackCard(szCardNo, bTraining, bEngineer)
        End If

        '// Make list of all tracks...
        '// COMPLETED TRACK LISTS SECTION...
        '//Get COMPLETED AlexOLD Tracks...
        If colTrackList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            ' Master results are merged first, so a local track with the same file name, merged
            ' afterwards, replaces the master's entry.
            For Each objTrackRec In colTrackList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        '// Live Unpaid Track Master List...
        If colPrimeUnPaidList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            For Each objTrackRec In colPrimeUnPaidList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        '// Live Local Track Alex List...
        If colPrimeList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            For Each objTrackRec In colPrimeList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        '// Live Alex Track Master List...
        If colPrimeAlexList IsNot Nothing Then
            '//Add to a merge collection...
            If colReturn Is Nothing Then colReturn = New Collection
            For Each objTrackRec In colPrimeAlexList
                '//Delete it if it already exists...
                If colReturn.Contains(objTrackRec.m_szFileName) Then
                    Call colReturn.Remove(objTrackRec.m_szFileName)
                End If
                Call colReturn.Add(objTrackRec, objTrackRec.m_szFileName)
            Next
        End If

        ' Nothing when neither the master nor the local lookup produced a list.
        Return colReturn
    End Function

    '#End Region

    '#Region "SET TRACK OWNER"

    Public Function SetTrackOwner(ByVal objBase As frmBase, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal iNewOwner As Integer, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As EposComms.cTCPClient2.cSetTrackOwnerResult
        ' Changes the owning clerk of a track, chosen by m_bSentFromMaster: tracks sent from the
        ' master are changed remotely through the master connection, and all others by rewriting
        ' the local .BIN transaction file and then the local tracking-master record. For the local
        ' path m_bOK is True only when the file save, the record lookup and the record update all
        ' succeed.
        Dim objReturn As EposComms.cTCPClient2.cSetTrackOwnerResult
        Dim objTrackingMaster As EposDatabase.cTrackingMaster
        Dim objRes As EposDatabase.cTrackingMaster.cFindTrackResult
        Dim objTransaction As EposDatabase.cTransaction
        Dim szFileName As String
        objReturn = New EposComms.cTCPClient2.cSetTrackOwnerResult
        If objTrackRec.m_bSentFromMaster Then
            ' Uses ConnectToTrackMaster with the form and the comms log instead of the journal
            ' variant; whether it connected is again read from m_eTrackMasterResult.
            ConnectToTrackMaster(False, True, True, objBase, EposDatabase.cLog.eLogType.COMMS_LOG, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            If m_eTrackMasterResult.TcpTrackMaster IsNot Nothing Then
                objReturn = m_eTrackMasterResult.TcpTrackMaster.SetTrackOwner(objTrackRec, iNewOwner)
            Else
                objReturn.m_bOK = False
                objReturn.m_szError = "Failed To Connect To Master"
            End If
        Else
            objTrackingMaster = New EposDatabase.cTrackingMaster
            '//Get local file...
            objTransaction = Nothing
            ' The file path is gblOptions.szAppPath followed by Tracks\, the file name and .BIN,
            ' with no separator added, so szAppPath must already end in one; for example a base of
            ' C:\Pos\ and file name abc gives C:\Pos\Tracks\abc.BIN.
            szFileName = gblOptions.szAppPath & "Tracks\" & objTrackRec.m_szFileName & ".BIN"
            If EposDatabase.cUtilities.FileExists(szFileName) Then
                ' objReturn.m_szError is passed to both Deserialize and Serialize, and no other
                ' message is set here when either of them fails.
                objTransaction = EposDatabase.cTransaction.Deserialize(gblOptions.szAppPath & "Tracks\" & objTrackRec.m_szFileName & ".BIN", False, objReturn.m_szError)
                If objTransaction Is Nothing Then
                    objReturn.m_bOK = False
                Else
                    '//Set New Owner And Save Again...
                    objTransaction.FirstClerkSoldItem = iNewOwner
                    ' The file is saved before the database record is touched; if the record step
                    ' then fails, the file already carries the new owner while m_bOK reports
                    ' False.
                    If objTransaction.Serialize(szFileName, objReturn.m_szError) Then
                        ' FindTrack positions the tracking master on the record; Edit, SetFields
                        ' and Update must follow in that order for the change to be stored, and
                        ' Close is called whether or not the track was found.
                        objRes = objTrackingMaster.FindTrack(True, objTrackRec.m_szFileName, False, False)
                        If Not objRes.m_bError Then
                            If objRes.m_bFound Then
                                '//Update local tracking master record...
                                Call objTrackingMaster.Edit()
                                Call objTrackingMaster.SetFields("FirstClerkSoldItem", iNewOwner)
                                If Not objTrackingMaster.Update Then
                                    objReturn.m_bOK = False
                                    objReturn.m_szError = "Failed To Update Local Track"
                                Else
                                    objReturn.m_bOK = True
                                End If
                            Else
                                objReturn.m_bOK = False
                                objReturn.m_szError = "Failed To Find Local Track"
                            End If
                        Else
                            objReturn.m_bOK = False
                            objReturn.m_szError = objRes.m_szError
                        End If
                        Call objTrackingMaster.Close()
                    Else
                        objReturn.m_bOK = False
                    End If
                End If
            Else
                objReturn.m_bOK = False
                objReturn.m_szError = "Failed To Find Local Track File"
            End If
        End If
        ' When the master path is taken, the result is whatever the master returned.
        Return objReturn
    End Function

    '#End Region
    Public Function GetLocalTracksList(ByVal eTrackType As EposDatabase.cTransaction.eTrackType, ByVal bIncludeSuspendedSales As Boolean, ByVal eLog As EposDatabase.cLog.eLogType, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTransaction As EposDatabase.cTransaction, ByVal bUnattended As Boolean, ByVal szAppPath As String, ByVal lOffset As Long) As GetTracksListResult

        ' Builds a GetTracksListResult from this terminal's local tracks only, without contacting
        ' the master: for one named type, or for Alex, Unpaid and Local in that order when any
        ' other eTrackType value is given. Each type is queried through the seven-argument
        ' GetLocalTracksList overload, optionally a second time for suspended sales, merged into
        ' m_arrTracks by file name, and the open transaction of that type is written over its
        ' entry. m_arrTracks stays Nothing if objThisEcr is Nothing or nothing was found.
        Dim bGetTracking As Boolean = False
        Dim bGetTrackingSS As Boolean
        Dim colUnpaid As Collection = Nothing
        Dim colUnpaidSS As Collection = Nothing
        Dim colAlex As Collection = Nothing
        Dim colAlexSS As Collection = Nothing
        Dim objReturn As GetTracksListResult

        Dim objTrackRec As EposDatabase.cTrackMasterRec
        Dim bTraining As Boolean = False
        Dim iEcrLocation As Integer = 0

        objReturn = New GetTracksListResult
        If objThisEcr IsNot Nothing Then
            iEcrLocation = objThisEcr.EcrLocation
            bTraining = IsTraining(objCurrentClerk)
            ' The list of types to fetch drives the loop below; it always holds one type or all
            ' three.
            Dim objTrackTypes As ArrayList = New ArrayList
            If objThisEcr IsNot Nothing Then
                Select Case eTrackType
                    Case EposDatabase.cTransaction.eTrackType.TT_ALEX  'AlexOLD
                        objTrackTypes.Add(eTrackType)
                    Case EposDatabase.cTransaction.eTrackType.TT_LOCAL  'Local
                        objTrackTypes.Add(eTrackType)
                    Case EposDatabase.cTransaction.eTrackType.TT_UNPAID  'UnPaid
                        objTrackTypes.Add(eTrackType)
                    Case Else   '//We want ALL tracks so...
                        objTrackTypes.Add(EposDatabase.cTransaction.eTrackType.TT_ALEX)
                        objTrackTypes.Add(EposDatabase.cTransaction.eTrackType.TT_UNPAID)
                        objTrackTypes.Add(EposDatabase.cTransaction.eTrackType.TT_LOCAL)
                End Select
                Dim eType As EposDatabase.cTransaction.eTrackType
                ' bGetTrackingSS is chosen again for each type from the matching global level-2
                ' option. For Unpaid and Local, bIncludeSuspendedSales is cleared, and the cleared
                ' value carries into later iterations, so in the all-types order Alex, Unpaid,
                ' Local only Alex can get the suspended-sales query.
                For Each eType In objTrackTypes
                    Select Case eType
                        Case EposDatabase.cTransaction.eTrackType.TT_ALEX  'AlexOLD
                            bGetTrackingSS = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMEALEX)
                        Case EposDatabase.cTransaction.eTrackType.TT_UNPAID  'UnPaid
                            bGetTrackingSS = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMEUNPAID)
                            bIncludeSuspendedSales = False
                        Case EposDatabase.cTransaction.eTrackType.TT_LOCAL  'Local
                            bGetTrackingSS = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FLAG_MASTER_LEVEL2_LISTS_PRIMELOCAL)
                            bIncludeSuspendedSales = False
                    End Select

                    ' colUnpaid is reassigned on every iteration, so it holds the list for
                    ' whichever type is being processed, not only Unpaid. This call and the one
                    ' below differ only in the third argument, False here and True there.
                    colUnpaid = GetLocalTracksList(iEcrLocation, eType, False, bTraining, bGetTrackingSS, False, lOffset)
                    '//Include suspended sales if flag set by caller function (cSMART INPUT FORM)...
                    If bIncludeSuspendedSales Then
                        colUnpaidSS = GetLocalTracksList(iEcrLocation, eType, True, bTraining, bGetTrackingSS, False, lOffset)
                    End If
                    '//Make list of all tracks... 

                    '// COMPLETED TRACK LISTS SECTION...
                    '// Get COMPLETED ALEX Master Tracks...
                    If colAlex IsNot Nothing Then
                        '// Make result list...
                        If objReturn.m_arrTracks Is Nothing Then objReturn.m_arrTracks = New Collection
                        '// Add tracks from list to result list...
                        For Each objTrackRec In colAlex
                            ' //Tracks in OTHER ds evices...
                            If objReturn.m_arrTracks.Contains(objTrackRec.m_szFileName) Then
                                Call objReturn.m_arrTracks.Remove(objTrackRec.m_szFileName) '//Delete it if it already exists...
                            End If
                            Call objReturn.m_arrTracks.Add(objTrackRec, objTrackRec.m_szFileName)
                        Next
                    End If

                    '//Get COMPLETED AlexOLD Tracks again (LEVEL 2 SS)...
                    If colAlexSS IsNot Nothing Then
                        '//Make result list...
                        If objReturn.m_arrTracks Is Nothing Then objReturn.m_arrTracks = New Collection
                        '//Add tracks from list to result list...
                        For Each objTrackRec In colAlexSS
                            '//Tracks in OTHER devices...
                            If objReturn.m_arrTracks.Contains(objTrackRec.m_szFileName) Then
                                Call objReturn.m_arrTracks.Remove(objTrackRec.m_szFileName) '//Delete it if it alredy exists...
                            End If
                            Call objReturn.m_arrTracks.Add(objTrackRec, objTrackRec.m_szFileName)
                        Next
                    End If

                    '// LIVE UNPAID Track Lists Section...
                    If colUnpaid IsNot Nothing Then
                        '// Make result list...
                        If objReturn.m_arrTracks Is Nothing Then objReturn.m_arrTracks = New Collection
                        '// Add tracks from list to result list...
                        For Each objTrackRec In colUnpaid
                            ' //Delete it if it already exists...
                            If objReturn.m_arrTracks.Contains(objTrackRec.m_szFileName) Then
                                ' Same key-replacement merge as the other lists; because
                                ' m_arrTracks persists across iterations, a file name already
                                ' added under an earlier type is replaced by the later one.
                                Call objReturn.m_arrTracks.Remove(objTrackRec.m_szFileName)
                            End If
                            Call objReturn.m_arrTracks.Add(objTrackRec, objTrackRec.m_szFileName)
                        Next
                    End If


                    '// LIVE UNPAID Track Lists Section...
                    If colUnpaidSS IsNot Nothing Then
                        '// Make result list...
                        If objReturn.m_arrTracks Is Nothing Then objReturn.m_arrTracks = New Collection
                        '// Add tracks from list to result list...
                        For Each objTrackRec In colUnpaidSS
                            ' //Delete it if it already exists...
                            If objReturn.m_arrTracks.Contains(objTrackRec.m_szFileName) Then
                                ' The suspended-sales list is merged after the normal list, so its
                                ' record wins for a shared file name.
                                Call objReturn.m_arrTracks.Remove(objTrackRec.m_szFileName)
                            End If
                            Call objReturn.m_arrTracks.Add(objTrackRec, objTrackRec.m_szFileName)
                        Next
                    End If

                    '//Get THIS ECRs list of PRIME Tracks...
                    If objTransaction IsNot Nothing AndAlso objTransaction.TrackType = eType Then

                        ' Runs only in the iteration whose type matches the open transaction; the
                        ' types in the list are distinct, so the entry is written at most once per
                        ' call.
                        If objReturn.m_arrTracks Is Nothing Then objReturn.m_arrTracks = New Collection
                        If objReturn.m_arrTracks.Contains(objTransaction.TransactionGUID) Then
                            ' An existing entry is updated in place, otherwise a new record keyed
                            ' by the transaction GUID is added so the open bill always appears.
                            objTrackRec = objReturn.m_arrTracks.Item(objTransaction.TransactionGUID)
                        Else
                            objTrackRec = New EposDatabase.cTrackMasterRec
                            objTrackRec.m_szFileName = objTransaction.TransactionGUID
                            objReturn.m_arrTracks.Add(objTrackRec, objTrackRec.m_szFileName)
                        End If
                        '//Add in CURRENT BILL DATA...
                        objTrackRec.m_Type = objTransaction.TrackType
                        objTrackRec.m_Offset = objTransaction.Offset
                        objTrackRec.m_bTraining = objTransaction.TrainingTrack
                        objTrackRec.m_bSaleSuspend = objTransaction.SuspendedSale
                        objTrackRec.m_lBillNo = objTransaction.BillNo
                        objTrackRec.m_ObjTransaction = objTransaction
                        objTrackRec.m_dSubTotal = CDbl(objTransaction.SaleTotal(True, False))
                        objTrackRec.m_dtTimeBillPrinted = objTransaction.BillPrintTime
                        objTrackRec.m_dtTimeLastStored = objTransaction.LastStoredTime
                        objTrackRec.m_dtTimeOpened = objTransaction.TimeCreated
                        objTrackRec.TrackDescription = objTransaction.TrackName
                        objTrackRec.m_lCovers = objTransaction.Covers(True)

                        ' InitFromTrans runs after the explicit assignments with 0 as its second
                        ' argument, so any field it sets ends up with its value rather than the
                        ' ones assigned above.
                        objTrackRec.InitFromTrans(objTransaction, 0)

                        If objCurrentClerk IsNot Nothing Then objTrackRec.m_lClerkLastUsed = objCurrentClerk.ClerkID
                        objTrackRec.PLUCount = objTransaction.PluCount(True, True)
                        ' objThisEcr is known to be set here because the whole loop sits inside
                        ' the check for it.
                        objTrackRec.m_iOnEcr = objThisEcr.EcrNo
                    End If
                Next
            End If
        End If
        ' A result is always returned, never Nothing; an empty outcome shows as m_arrTracks being
        ' Nothing.
        Return objReturn
    End Function

End Class
