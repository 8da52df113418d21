' Lists tracks (stored transactions), reservations, receipts and advanced PLU stock figures, and
' sends track and reservation changes, using either a master terminal or this terminal's own
' database. Most methods first call ConnectToTrackMaster, or ConnectToTrackMasterWithJournal,
' which refreshes the shared m_eTrackMasterResult field. They then use its TcpTrackMaster, so the
' connect call must always come before that field is read. Whether the master or the local
' database is used depends on the terminal's per-track-type flags (reservations follow the
' sale-track flag) or on IsMaster for receipts. Stock and receipt-file calls have no local
' fallback and report failure through error flags or error records instead.
Option Strict Off
Option Explicit On
Imports EposComms.cTCPClient2
Imports System.Windows.Forms
Imports System.Collections.Generic

Partial Public Class cTracking

#Region "Declarations..."

#End Region


#Region "IsTraining..."
    ''////////////////////////////////////////////////////////
    ''// IsTraining
    ''////////////////////////////////////////////////////////
    Private Function IsTraining(ByVal objCurrentClerk As EposDatabase.cClerkRec) As Boolean

        ' The result stays False unless a clerk object with a positive ClerkID is supplied, so a
        ' missing clerk, or a clerk with ID 0 or below, never counts as training.
        Dim bTraining As Boolean = False

        Try

            If (Not objCurrentClerk Is Nothing) Then

                If (objCurrentClerk.ClerkID > 0) Then
                    bTraining = objCurrentClerk.TrainingClerk
                Else
                    bTraining = False
                End If

            Else
                bTraining = False
            End If

        Catch ex As Exception
            ' Any exception while reading the clerk is swallowed and treated as not training, so
            ' track listing goes ahead with non-training lists.
            bTraining = False
        End Try

        Return bTraining

    End Function


#End Region


#Region "GetTracksList..."

    ''' <summary>
    ''' Merges, for each requested track type, the master's lists, the local lists and the
    ''' transaction in progress into one Collection of cTrackMasterRec keyed by file name.
    ''' m_arrTracks stays Nothing when no source produced anything, including when objThisEcr is
    ''' Nothing. bConnectError is only ever set True here and never cleared, so its incoming value
    ''' carries through to the result.
    ''' </summary>
    Public Function GetTracksList(ByVal eTrackType As EposDatabase.cTransaction.eTrackType, _
                                  ByRef bConnectError As Boolean, ByVal bGetLocal As Boolean, _
                                  ByVal bIncludeSuspendedSales As Boolean, ByVal eLog As EposDatabase.cLog.eLogType, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                  ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTransaction As EposDatabase.cTransaction, ByVal bUnattended As Boolean, ByVal szAppPath As String, _
                                  ByVal lOffset As Long) As GetTracksListResult


        Dim bExt As Boolean = False
        Dim bMyUseMaster As Boolean = False
        Dim arrTCPTracks As Collection = Nothing
        Dim arrTCPSuspendedTracks As Collection = Nothing

        Dim arrLocalTracks As Collection = Nothing
        Dim arrLocalSuspendedTracks As Collection = Nothing

        Dim oResult As New GetTracksListResult()

        Dim objTrack As EposDatabase.cTrackMasterRec

        Dim bTraining As Boolean = False

        ' When no terminal record is given, lECR stays 0 and training stays False, and the whole
        ' per-type loop below is skipped.
        Dim lECR As Integer = 0
        If (objThisEcr Is Nothing = False) Then
            lECR = objThisEcr.EcrLocation
            ''//09Aug2017
            bTraining = IsTraining(objCurrentClerk)            ''//29Jun2017
        End If

        ' A float, sale or table type is processed alone; any other value expands to all three,
        ' always in the order float, sale, table.
        Dim arrTracksToDo As ArrayList = New ArrayList
        ''//09Aug2017
        Select Case (eTrackType)
            Case EposDatabase.cTransaction.eTrackType.eFloatTrack
                arrTracksToDo.Add(eTrackType)
            Case EposDatabase.cTransaction.eTrackType.eSaleTrack
                arrTracksToDo.Add(eTrackType)
            Case EposDatabase.cTransaction.eTrackType.eTableTrack
                arrTracksToDo.Add(eTrackType)
            Case Else
                arrTracksToDo.Add(EposDatabase.cTransaction.eTrackType.eFloatTrack)
                arrTracksToDo.Add(EposDatabase.cTransaction.eTrackType.eSaleTrack)
                arrTracksToDo.Add(EposDatabase.cTransaction.eTrackType.eTableTrack)
        End Select


        If (objThisEcr Is Nothing = False) Then
            For Each aTrackType As EposDatabase.cTransaction.eTrackType In arrTracksToDo
                ' These lists are reset for every pass so a list fetched for the previous type is
                ' not merged again when this type's master or local source is switched off.
                arrTCPTracks = Nothing
                arrTCPSuspendedTracks = Nothing
                arrLocalTracks = Nothing
                arrLocalSuspendedTracks = Nothing

                Select Case (aTrackType)

                    Case EposDatabase.cTransaction.eTrackType.eFloatTrack
                        ' Each track type has its own master-terminal flag and its own external
                        ' order number option, and bExt is passed on to both the master and the
                        ' local list queries.
                        bMyUseMaster = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForFloatTracks)
                        bExt = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FloatTrackForInforOrderNosFromExternalSystems)

                    Case EposDatabase.cTransaction.eTrackType.eSaleTrack
                        bMyUseMaster = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForSaleTracks)
                        bExt = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.SaleTrackForInforOrderNosFromExternalSystems)
                        ' bIncludeSuspendedSales is a ByVal copy, so clearing it here lasts for
                        ' the rest of the loop. When all types are requested, only the float pass,
                        ' which runs first, can fetch suspended lists, and the sale and table
                        ' passes never do.
                        bIncludeSuspendedSales = False

                    Case EposDatabase.cTransaction.eTrackType.eTableTrack
                        bMyUseMaster = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForTableTracks)
                        bExt = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.TableTrackForInforOrderNosFromExternalSystems)

                        bIncludeSuspendedSales = False

                End Select

                If (bMyUseMaster = True) Then
                    ' ConnectToTrackMaster rewrites m_eTrackMasterResult; a TcpTrackMaster of
                    ' Nothing afterwards is the only failure signal checked here.
                    Me.ConnectToTrackMaster(False, True, True, Nothing, eLog, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

                    If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
                        ''//Get this Tracks list
                        arrTCPTracks = m_eTrackMasterResult.TcpTrackMaster.GetTracksList(lECR, aTrackType, False, bTraining, bExt, lOffset)
                        If (bIncludeSuspendedSales = True) Then
                            arrTCPSuspendedTracks = m_eTrackMasterResult.TcpTrackMaster.GetTracksList(lECR, aTrackType, True, bTraining, bExt, lOffset)
                        End If
                    Else
                        ' A failed master connection does not stop the local fetch below, so the
                        ' result can still hold local tracks while m_bConnectError is True.
                        bConnectError = True
                    End If
                End If


                ' The local fetch does not depend on the master setting: with both enabled, both
                ' lists are read and merged.
                If (bGetLocal = True) Then
                    arrLocalTracks = Me.GetLocalTracksList(lECR, aTrackType, False, bTraining, bExt, False, lOffset)
                    If (bIncludeSuspendedSales = True) Then
                        arrLocalSuspendedTracks = Me.GetLocalTracksList(lECR, aTrackType, True, bTraining, bExt, False, lOffset)
                    End If
                End If


                ''//Master Tracks
                If (Not arrTCPTracks Is Nothing) Then

                    ' The merge order is master, master suspended, local, then local suspended. An
                    ' existing key is removed before adding, so a later source replaces an earlier
                    ' one. For example, a track present on both the master and this terminal ends
                    ' up as the local copy.
                    If (oResult.m_arrTracks Is Nothing) Then
                        oResult.m_arrTracks = New Collection
                    End If

                    For Each objTrack In arrTCPTracks
                        ' The Remove is needed because Collection.Add throws on a duplicate key;
                        ' the replacing entry moves to the end of the collection.
                        If (oResult.m_arrTracks.Contains(objTrack.m_szFileName)) Then
                            oResult.m_arrTracks.Remove(objTrack.m_szFileName)
                        End If
                        oResult.m_arrTracks.Add(objTrack, objTrack.m_szFileName, Nothing, Nothing)
                    Next

                End If

                ''//Master Suspended Tracks
                If (Not arrTCPSuspendedTracks Is Nothing) Then

                    If (oResult.m_arrTracks Is Nothing) Then
                        oResult.m_arrTracks = New Collection
                    End If

                    For Each objTrack In arrTCPSuspendedTracks
                        If (oResult.m_arrTracks.Contains(objTrack.m_szFileName)) Then
                            oResult.m_arrTracks.Remove(objTrack.m_szFileName)
                        End If
                        oResult.m_arrTracks.Add(objTrack, objTrack.m_szFileName, Nothing, Nothing)
                    Next

                End If

                ''//Local Tracks
                If (Not arrLocalTracks Is Nothing) Then

                    If (oResult.m_arrTracks Is Nothing) Then
                        oResult.m_arrTracks = New Collection
                    End If

                    For Each objTrack In arrLocalTracks
                        If (oResult.m_arrTracks.Contains(objTrack.m_szFileName)) Then
                            oResult.m_arrTracks.Remove(objTrack.m_szFileName)
                        End If
                        oResult.m_arrTracks.Add(objTrack, objTrack.m_szFileName, Nothing, Nothing)
                    Next

                End If

                ''//Local Suspended Tracks
                If (Not arrLocalSuspendedTracks Is Nothing) Then

                    If (oResult.m_arrTracks Is Nothing) Then
                        oResult.m_arrTracks = New Collection
                    End If

                    For Each objTrack In arrLocalSuspendedTracks
                        If (oResult.m_arrTracks.Contains(objTrack.m_szFileName)) Then
                            oResult.m_arrTracks.Remove(objTrack.m_szFileName)
                        End If
                        oResult.m_arrTracks.Add(objTrack, objTrack.m_szFileName, Nothing, Nothing)
                    Next

                End If


                ''//Current Transaction
                If (objTransaction Is Nothing = False) Then

                    ' The transaction in progress is merged only in the pass for its own track
                    ' type. Its GUID is the key, so it matches a listed track whose file name
                    ' equals that GUID.
                    If (objTransaction.TrackType = aTrackType) Then

                        If (oResult.m_arrTracks Is Nothing) Then
                            oResult.m_arrTracks = New Collection
                        End If

                        Dim bFound As Boolean = False
                        If (oResult.m_arrTracks.Contains(objTransaction.TransactionGUID)) Then
                            ' When already listed, that stored record is updated in place below,
                            ' so the transaction's live values overwrite what the master or local
                            ' storage reported.
                            objTrack = CType(oResult.m_arrTracks.Item(objTransaction.TransactionGUID), EposDatabase.cTrackMasterRec)
                            bFound = True
                        End If

                        If (bFound = False) Then
                            ' Otherwise a new record is added, so the open transaction appears
                            ' even if it has not been stored anywhere yet.
                            objTrack = New EposDatabase.cTrackMasterRec
                            objTrack.m_szFileName = objTransaction.TransactionGUID
                            oResult.m_arrTracks.Add(objTrack, objTrack.m_szFileName, Nothing, Nothing)
                        End If

                        objTrack.m_Type = objTransaction.TrackType
                        objTrack.m_Offset = objTransaction.Offset
                        objTrack.m_bTraining = objTransaction.TrainingTrack
                        objTrack.m_bSaleSuspend = objTransaction.SuspendedSale
                        objTrack.m_lBillNo = objTransaction.BillNo
                        ' The record keeps a reference to the live transaction object as well as
                        ' the copied fields.
                        objTrack.m_ObjTransaction = objTransaction

                        ''//this has to be shown from the Transaction Object always
                        objTrack.m_dSubTotal = CDbl(objTransaction.SaleTotal(True))

                        objTrack.m_dtTimeBillPrinted = objTransaction.BillPrintTime
                        objTrack.m_dtTimeLastStored = objTransaction.LastStoredTime
                        objTrack.m_dtTimeOpened = objTransaction.TimeCreated

                        objTrack.TrackDescription = objTransaction.TrackName
                        objTrack.m_lCovers = objTransaction.Covers

                        ''//STORE REFS AND TABLE NO
                        objTrack.InitFromTrans(objTransaction)

                        ''//Sets the last clerk who has used table
                        If (Not objCurrentClerk Is Nothing) Then
                            ' The last-used clerk is only overwritten when a current clerk is
                            ' supplied; otherwise the record keeps whatever value it already had.
                            objTrack.m_lClerkLastUsed = objCurrentClerk.ClerkID
                        End If

                        objTrack.PLUCount = objTransaction.PluCount
                        ' m_iOnEcr takes this terminal's EcrNo, whereas the list queries above
                        ' were keyed by its EcrLocation.
                        objTrack.m_iOnEcr = objThisEcr.EcrNo ''//22Nov2016

                    End If

                End If
            Next
        End If

        ' The flag accumulated across all passes is copied, so a connection failure in any one
        ' type's pass is reported.
        oResult.m_bConnectError = bConnectError

        Return oResult

    End Function

#End Region


#Region "GetTAList..."
    ''//////////////////////////////////////////////////////////
    ''// GetTAList
    ''//////////////////////////////////////////////////////////
    Public Function GetTAList(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Collection

        ' This always goes to the master and has no local source. It returns Nothing rather than
        ' an empty Collection when the connection fails, so callers must test for Nothing.
        Dim arrTCPTas As Collection = Nothing

        ''//Connect to Track Master
        Me.ConnectToTrackMaster(False, True, True, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
            ''//Get the Track still open
            arrTCPTas = m_eTrackMasterResult.TcpTrackMaster.GetTAList()
        End If

        Return arrTCPTas

    End Function

#End Region


#Region "GetReservations..."

    ''//////////////////////////////////////////////////////////////
    ''// GetReservations
    ''//////////////////////////////////////////////////////////////
    Public Function GetReservations(ByVal lTableNo As Long, ByVal eStatus As EposDatabase.cReservationRec.eStatus, _
                                    ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As cTrackMasterResult

        ' Reservations follow the sale-track master flag, and objThisEcr is read without a Nothing
        ' check, so it must be supplied.
        Dim oResult As New cTrackMasterResult

        Dim bMyUseMaster As Boolean = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForSaleTracks)

        ''//Use the Master stored Reservations
        If (bMyUseMaster = True) Then
            ''//Connect to Track Master
            Me.ConnectToTrackMaster(False, True, True, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            ' The connection outcome, the master used and its IP are copied across. If
            ' TcpTrackMaster is Nothing, Result carries the failure and CollectionResult is filled
            ' empty further down.
            oResult.Result = m_eTrackMasterResult.Result
            oResult.MasterECRUsed = m_eTrackMasterResult.MasterECRUsed
            oResult.IPUsed = m_eTrackMasterResult.IPUsed

            If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
                oResult.CollectionResult = m_eTrackMasterResult.TcpTrackMaster.GetReservationList(lTableNo, eStatus)
            End If

            ''//Use the Local stored Tracks
        Else

            ' Local mode always reports success, even when no reservation matches.
            oResult.Result = eTrackMasterResponse.eSucess
            oResult.MasterECRUsed = Nothing
            oResult.IPUsed = String.Empty

            Dim objReservation As New EposDatabase.cReservation()
            ' Each row of the FindReservation cursor becomes its own cReservationRec through
            ' InitFromDatabase before MoveNext advances to the next row.
            If (objReservation.FindReservation(lTableNo, eStatus, True)) Then
                While (objReservation.EOF = False)

                    If (oResult.CollectionResult Is Nothing) Then
                        oResult.CollectionResult = New Collection
                    End If

                    Dim objTrack As EposDatabase.cReservationRec = New EposDatabase.cReservationRec
                    objTrack.InitFromDatabase(objReservation)
                    oResult.CollectionResult.Add(objTrack)

                    objReservation.MoveNext()
                End While
            End If
            ' Close runs whether or not the find succeeded.
            objReservation.Close()

        End If

        ' CollectionResult is never Nothing on return; an empty Collection means either no
        ' reservations or a failed master fetch, and the two are told apart by Result.
        If (oResult.CollectionResult Is Nothing) Then
            oResult.CollectionResult = New Collection
        End If

        Return oResult

    End Function

#End Region


#Region "GetReceipt..."

    Public Function GetReceipt(ByVal objReceiptRec As EposDatabase.cReceiptHistoryRec, _
                               ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As cGetReceiptResult

        Dim oResult As New cGetReceiptResult()
        ' The result starts as an error and is cleared only once a receipt file is actually on
        ' disk.
        oResult.m_bError = True
        oResult.m_szError = ""

        ''//Connect to Track Master
        Me.ConnectToTrackMaster(False, True, True, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
            ' The download is written to gblOptions.szAppPath as the receipt's file name plus
            ' .zip, fetched from the ReceiptHistory folder named by the sale date through
            ' MakeDateString.
            Dim szTempFileName As String = gblOptions.szAppPath & objReceiptRec.m_szFileName & ".zip"
            If (m_eTrackMasterResult.TcpTrackMaster.GetFile(objReceiptRec.m_szFileName & ".zip", "ReceiptHistory" & "\" & EposDatabase.cUtilities.MakeDateString(objReceiptRec.m_dtSaleDate), szTempFileName) = True) Then

                Dim oZip As New EposDatabase.cZIPUtilitiy()
                Dim oResultExtracted As EposDatabase.cZIPUtilitiy.cExtractArchiveResult = oZip.ExtractArchive(szTempFileName, gblOptions.szAppPath)

                ' Success requires extraction to yield exactly one file, whose path becomes
                ' m_szFileName. Zero or several files leave m_bError True with an empty m_szError,
                ' and the .txt form is not tried in that case.
                If (oResultExtracted.m_bError = False AndAlso Not oResultExtracted.m_arrFiles Is Nothing AndAlso oResultExtracted.m_arrFiles.Count = 1) Then
                    oResult.m_szFileName = CStr(oResultExtracted.m_arrFiles(0))
                    oResult.m_bError = False
                End If

            Else
                ''//Call again with old format
                szTempFileName = gblOptions.szAppPath & objReceiptRec.m_szFileName & ".txt"
                ' The .txt form is tried only when the .zip download itself fails, and the text
                ' file is used as it is, without extraction.
                If (m_eTrackMasterResult.TcpTrackMaster.GetFile(objReceiptRec.m_szFileName & ".txt", "ReceiptHistory" & "\" & EposDatabase.cUtilities.MakeDateString(objReceiptRec.m_dtSaleDate), szTempFileName) = True) Then
                    oResult.m_szFileName = szTempFileName
                    oResult.m_bError = False
                    oResult.m_szError = ""
                Else
                    ' Even on failure the attempted local path is returned in m_szFileName.
                    oResult.m_szFileName = szTempFileName
                    oResult.m_bError = True
                    oResult.m_szError = "Failed To Get Receipt File"
                End If

            End If

        Else
            ' Without a connection, m_szFileName is left unset and m_bError keeps its initial
            ' True.
            oResult.m_szError = "Failed To Connect To Master Terminal"
        End If

        Return oResult

    End Function

#End Region


#Region "DeductStockQtyAdvanced..."
    ''//////////////////////////////////////////////////////
    ''// DeductStockQtyAdvanced
    ''// asks the Master to deduct the advanced stock qty.
    ''// returns balance of plu stock after the updates.
    ''//////////////////////////////////////////////////////
    Public Function DeductStockQtyAdvanced(ByVal objData As EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData, ByVal objCurrentClerk As EposDatabase.cClerkRec, _
                                           ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As ArrayList

        ' There is no local fallback. Callers get the master's balance list, or a list holding one
        ' cBalanceRec with m_bError True when the data object is missing or the master cannot be
        ' reached, so the first element should be checked for an error.
        Dim oDeductResult As New ArrayList

        If (objData Is Nothing = False) Then

            ''//Connect to Track Master
            Me.ConnectToTrackMaster(False, False, False, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

            If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
                ' On success the master's list replaces the empty one outright.
                oDeductResult = m_eTrackMasterResult.TcpTrackMaster.DeductStockQtyAdvanced(objData)

            Else
                ''//No Connection To Track Master
                Dim oDeductRec As New EposDatabase.cPluStockQtyBalance.cEngine.cBalanceRec()
                oDeductRec.m_bError = True
                oDeductRec.m_szError = m_eTrackMasterResult.ErrorDescription
                oDeductResult.Add(oDeductRec)
            End If

        Else
            ''//Data Object Missing
            Dim oDeductRec As New EposDatabase.cPluStockQtyBalance.cEngine.cBalanceRec()
            oDeductRec.m_bError = True
            oDeductRec.m_szError = "No Data"
            oDeductResult.Add(oDeductRec)
        End If

        Return oDeductResult

    End Function

#End Region


#Region "SetAdvancedPLUStockQty..."
    ''//////////////////////////////////////////////////////
    ''// SetAdvancedPLUStockQty
    ''// asks the Master to set the qty for the plu.
    ''// returns plu that has been set.
    ''//////////////////////////////////////////////////////
    Public Function SetAdvancedPLUStockQty(ByVal objData As EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData, ByVal objCurrentClerk As EposDatabase.cClerkRec, _
                                           ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As ArrayList

        ' oSetResult is only added on an error path; on success the master's list is returned
        ' instead, so callers check element errors the same way as for DeductStockQtyAdvanced.
        Dim oSetResult As New EposDatabase.cPluStockQtyBalance.cEngine.cBalanceRec()
        Dim arrResults As ArrayList = New ArrayList()
        If (objData Is Nothing = False) Then

            ''//Connect to Track Master
            Me.ConnectToTrackMaster(False, False, False, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

            If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
                arrResults = m_eTrackMasterResult.TcpTrackMaster.SetAdvancedPLUStockQty(objData)

            Else
                ''//No Connection To Track Master
                oSetResult.m_bError = True
                oSetResult.m_szError = m_eTrackMasterResult.ErrorDescription
                arrResults.Add(oSetResult)
            End If

        Else
            ''//Data Object Missing
            oSetResult.m_bError = True
            oSetResult.m_szError = "No Data"
            arrResults.Add(oSetResult)
        End If

        Return arrResults

    End Function

#End Region


#Region "GetAdvancedPLUStockQty..."
    ''/////////////////////////////////////////////////////
    ''// GetAdvancedPLUStockQty
    ''// Get the current balance and record of stock sold.
    ''/////////////////////////////////////////////////////
    Public Function GetAdvancedPLUStockQty(ByVal lPluNo As Long, ByVal dtBusDate As Date, ByVal objCurrentClerk As EposDatabase.cClerkRec, _
                                           ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As EposComms.cTCPClient2.cGetAdvancedPLUStockQtyResult

        ' On success the master's result object replaces this one; this local object is only
        ' returned on connection failure, carrying the connection's ErrorDescription.
        Dim oResult As New EposComms.cTCPClient2.cGetAdvancedPLUStockQtyResult

        ''//Connect to Track Master
        Me.ConnectToTrackMaster(False, False, False, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then

            oResult = m_eTrackMasterResult.TcpTrackMaster.GetAdvancedPLUStockQty(lPluNo, dtBusDate)

        Else
            ''//No Connection To Track Master
            oResult.m_bError = True
            oResult.m_szError = m_eTrackMasterResult.ErrorDescription
        End If

        Return oResult

    End Function

#End Region


#Region "GetAdvancedPLUOpeningBalances..."
    ''/////////////////////////////////////////////////////
    ''// GetAdvancedPLUOpeningBalances
    ''// Get Advanced Stock Qty opening balances.
    ''/////////////////////////////////////////////////////
    Public Function GetAdvancedPLUOpeningBalances(ByVal dtBusDate As Date, ByVal objCurrentClerk As EposDatabase.cClerkRec, _
                                           ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As EposComms.cTCPClient2.cGetAdvancedPLUOpeningBalances

        ' This follows the same pattern as GetAdvancedPLUStockQty: the master's object on success,
        ' or this object with m_bError and the connection's error text, since there is no local
        ' source.
        Dim oResult As New EposComms.cTCPClient2.cGetAdvancedPLUOpeningBalances

        ''//Connect to Track Master
        Me.ConnectToTrackMaster(False, False, False, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

        If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then

            oResult = m_eTrackMasterResult.TcpTrackMaster.GetAdvancedPLUOpeningBalances(dtBusDate)

        Else
            ''//No Connection To Track Master
            oResult.m_bError = True
            oResult.m_szError = m_eTrackMasterResult.ErrorDescription
        End If

        Return oResult

    End Function

#End Region


#Region "ReceiptsList..."
    ''/////////////////////////////////////////////////////
    ''// ReceiptsList
    ''/////////////////////////////////////////////////////

    Public Function GetReceiptsList(ByVal szDateFrom As String, ByVal szDateTo As String, ByVal szTimeFrom As String, _
                                   ByVal szTimeTo As String, ByVal lTerminalNo As Long, ByVal lClerkNo As Long, _
                                   ByVal lTrackType As Long, ByVal lTrackOffset As Long, ByVal lMediaNo As Long, ByVal bAdjustedOnly As Boolean, _
                                   ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As EposComms.cTCPClient2.cGetReceiptsListResult

        ' A non-master terminal first has the master fill oResult, then appends receipts from its
        ' own database. A master terminal queries only its local database.
        Dim oResult As New EposComms.cTCPClient2.cGetReceiptsListResult
        ' The ten filter fields are joined with commas and split back into an array for RunQuery,
        ' so their order must match what RunQuery expects. The date and time strings must not
        ' contain commas, or every later field would shift. Numbers and the Boolean become their
        ' text, so terminal 3, clerk 0 and bAdjustedOnly True contribute "3", "0" and "True".
        Dim szFilter As String = ""

        ''// Fill the filter String
        szFilter = szDateFrom & ","
        szFilter &= szDateTo & ","
        szFilter &= szTimeFrom & ","
        szFilter &= szTimeTo & ","
        szFilter &= lTerminalNo & ","
        szFilter &= lClerkNo & ","
        szFilter &= lTrackType & ","
        szFilter &= lTrackOffset & ","
        szFilter &= lMediaNo & ","
        szFilter &= bAdjustedOnly

        ' objThisEcr is read unguarded here, so it must not be Nothing.
        If (objThisEcr.IsMaster = False) Then
            ''//Connect to Track Master
            ConnectToTrackMaster(False, True, True, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

            If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then

                ' oResult itself is handed to the master call to be filled, together with the
                ' master terminal that was used.
                m_eTrackMasterResult.TcpTrackMaster.GetReceiptsList(szDateFrom, szDateTo, szTimeFrom, szTimeTo, _
                                                                    lTerminalNo, lClerkNo, lTrackType, lTrackOffset, lMediaNo, bAdjustedOnly, _
                                                                    oResult, m_eTrackMasterResult.MasterECRUsed)

            End If

            ''// Other roles will fall over Locally
        End If

        ' The local database is read only while oResult's error flag is clear. An error set during
        ' the master call stops local receipts being added, while a failed connection skips the
        ' master call and leaves oResult as it was created.
        If (oResult.m_bError = False) Then

            Dim objReceipts As New EposDatabase.cReceiptHistory
            Dim objReceiptRec As New EposDatabase.cReceiptHistoryRec
            Dim arrFilter() As String = szFilter.Split(",")

            objReceipts.RunQuery(arrFilter)

            While (objReceipts.EOF = False)
                objReceiptRec = New EposDatabase.cReceiptHistoryRec

                objReceiptRec.InitFromDatabase(objReceipts)

                ''//Add what Terminal this was got from
                objReceiptRec.m_iGotFromTerminal = objThisEcr.EcrNo

                ' The key joins the transaction GUID and position with a colon, so GUID "abc" at
                ' position 2 gives "abc:2". A local record whose key is already in m_arrGotKeys is
                ' not added.
                Dim szKey As String = objReceiptRec.m_szTransGUID & ":" & objReceiptRec.m_lTransPos

                If (oResult.m_arrGotKeys.ContainsKey(szKey) = False) Then
                    oResult.m_arrResults.Add(objReceiptRec)
                End If

                objReceipts.MoveNext()

            End While

            objReceipts.Close()

        End If

        Return oResult

    End Function

#End Region


#Region "RemoveReservationType..."

    ''//////////////////////////////////////////////////////////////
    ''// RemoveReservationType
    ''// Removes all the Reservations of this type on this Table.
    ''//returns the success or fail
    ''//////////////////////////////////////////////////////////////
    Public Function RemoveReservationType(ByVal lTableNo As Long, ByVal eType As EposDatabase.cReservationRec.eStatus, _
                                          ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean

        ' As in GetReservations, the sale-track flag decides between master and local storage. On
        ' the master path, a failed connection returns False.
        Dim bMyUseMaster As Boolean = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForSaleTracks)

        Dim bSuccess As Boolean = False

        ''//Use the Master stored Reservations
        If (bMyUseMaster = True) Then
            ''//Connect to Track Master
            Me.ConnectToTrackMaster(False, True, True, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
            If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
                bSuccess = m_eTrackMasterResult.TcpTrackMaster.RemoveReservationType(lTableNo, eType)
            End If

            ''//Use the Local stored Tracks
        Else
            Dim objReservation As New EposDatabase.cReservation()
            ' The local path deletes every reservation matching both the table number and the
            ' status in one call, through a filter string built from the two values.
            If (objReservation.DeleteALL("TableNo=" & lTableNo & " AND Status=" & eType) = True) Then
                bSuccess = True
            Else
                bSuccess = False
            End If
        End If

        Return bSuccess

    End Function

#End Region


#Region "UpdateReservations..."

    ''/////////////////////////////////////////////////////
    ''// UpdateReservations
    ''/////////////////////////////////////////////////////
    Public Function UpdateReservations(ByVal objRec As EposDatabase.cReservationRec, ByVal bDelete As Boolean, ByVal objTableSelected As CustomControl.TablePlanDetRec, _
                                       ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean, ByVal szAppPath As String) As Boolean

        Dim oResult As Boolean = False
        ' The same sale-track flag chooses the store. On the master path, the record and the
        ' delete flag go to UpdateReservationByID, and a failed connection leaves the result
        ' False.
        Dim bMyUseMaster As Boolean = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForSaleTracks)

        ''//Use the Master stored Reservations
        If (bMyUseMaster = True) Then
            ''//Connect to Track Master
            ConnectToTrackMaster(False, True, True, Nothing, EposDatabase.cLog.eLogType.Tracking, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

            If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then
                oResult = m_eTrackMasterResult.TcpTrackMaster.UpdateReservationByID(objRec, bDelete)

            End If

        Else
            Dim objReservation As New EposDatabase.cReservation()

            If (bDelete = False) Then

                ' A row found by m_lDataBaseID is edited; otherwise a new row is added. Only
                ' Status, CustomerName, TableNo and Covers are written either way.
                If (objReservation.FindByID(objRec.m_lDataBaseID, False) = True) Then
                    objReservation.Edit()
                Else
                    objReservation.AddNew()
                End If

                objReservation.SetFields("Status", objRec.m_Status)
                objReservation.SetFields("CustomerName", objRec.m_szCustomerName)
                objReservation.SetFields("TableNo", objRec.m_TableNo)
                objReservation.SetFields("Covers", objRec.m_lCovers)

                If (objReservation.Update = True) Then
                    oResult = True
                End If

            ElseIf (objReservation.DeleteALL("ID=" & objRec.m_lDataBaseID) = True) Then
                ' Deletion removes the rows whose ID equals the record's m_lDataBaseID.
                oResult = True
            End If

            objReservation.Close()
        End If

        ' The table plan entry changes only after a successful save or delete. A delete marks it
        ' not reserved and clears the name; a save marks it reserved with the record's customer
        ' name, whatever status the record itself holds.
        If (oResult = True) AndAlso (objTableSelected Is Nothing = False) Then
            If (bDelete = True) Then
                objTableSelected.m_TableStatus = EposDatabase.cReservationRec.eStatus.eNotReserved
                objTableSelected.CustomerName = String.Empty
            Else
                objTableSelected.m_TableStatus = EposDatabase.cReservationRec.eStatus.eReserved
                objTableSelected.CustomerName = objRec.m_szCustomerName
            End If
        End If

        Return oResult

    End Function

#End Region

    ''' <summary>
    ''' Tells the master that the given transaction position has been finalised, sending the
    ''' transaction's GUID, totals, pay-at-table reference, track type and offset. Returns True when
    ''' the master accepts it or when no master call is needed, and False for a Nothing transaction,
    ''' a failed connection or a rejected request.
    ''' </summary>
    Public Function RemoveSubTrack(ByRef objTrans As EposDatabase.cTransaction, ByRef ObjBaseForm As Form,
                                      ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal lFinalMedia As Long, ByVal bUserPressedMedia As Boolean,
                                      ByVal objJournal As CustomControl.CustomJournal, ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal bUnattended As Boolean, ByVal bFinal As Boolean,
                                   ByVal iTransPOS As Integer) As Boolean

        Dim bSuccess As Boolean = False

        ' A Nothing transaction is logged as a warning and returns False before any other work.
        If (objTrans Is Nothing) Then
            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.Tracking, "RemoveSubTrack Transaction NULL", EposDatabase.cLog.SeverityLevel.eWarning)
            Return (False)
        End If

        If (Not objCurrentClerk Is Nothing) Then
            Dim objClerkSecurity As New EposDatabase.cClerkSecurity
            objClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
        End If

        Dim bUseMaster As Boolean = False
        Dim bExt As Boolean = False

        ''// Floats
        Select Case (objTrans.TrackType)
            Case EposDatabase.cTransaction.eTrackType.eFloatTrack
                bUseMaster = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForFloatTracks)
                bExt = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.FloatTrackForInforOrderNosFromExternalSystems)

            Case EposDatabase.cTransaction.eTrackType.eSaleTrack
                bUseMaster = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForSaleTracks)
                bExt = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.SaleTrackForInforOrderNosFromExternalSystems)

            Case EposDatabase.cTransaction.eTrackType.eTableTrack
                bUseMaster = objThisEcr.GetFlag1(EposDatabase.cECRRec.eFlags1.UseMasterTerminalForTableTracks)
                bExt = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.TableTrackForInforOrderNosFromExternalSystems)

            Case Else
                ''//Not currently supported
                EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.Tracking, "RemoveSubTrack UnKnown Track Type", EposDatabase.cLog.SeverityLevel.eWarning)

        End Select

        Dim bServer As Boolean = False
        ' A local-mode transaction whose CreatedOnMasterTerminal is below 1 needs no master call
        ' and returns True. For example, LocalMode True with CreatedOnMasterTerminal 0 returns at
        ' once, while CreatedOnMasterTerminal 2 goes on to the master.
        If (objTrans.LocalMode = True) Then
            If (objTrans.CreatedOnMasterTerminal < 1) Then
                bServer = True
            End If
        End If

        If (bServer = False) Then

            ' In this branch, bEmpty is True only for a local-mode transaction created on a master
            ' terminal numbered 1 or more, and False for any transaction not in local mode.
            Dim bEmpty As Boolean = objTrans.LocalMode

            ' Unlike the other methods, this connects through the journal control; the outcome
            ' still lands in m_eTrackMasterResult.
            Me.ConnectToTrackMasterWithJournal(objJournal, False, False, False, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)

            ' Without a connection the method returns False and does not call Disconnect.
            If (Not m_eTrackMasterResult.TcpTrackMaster Is Nothing) Then

                ' GetTotals(False) supplies the sale total that is sent to the master.
                Dim oTotalsResult As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)

                Dim szPayAtTableRef As String = String.Empty
                Dim objMainTrans As EposDatabase.cTransactionItems = objTrans.GetTransactionObject()
                ' The pay-at-table reference stays empty when the transaction has no items object.
                If (objMainTrans Is Nothing = False) Then
                    szPayAtTableRef = objMainTrans.PayAtTableRef
                End If

                Dim oTrackResult As EposComms.cTCPClient2.cStoreTrackResult = m_eTrackMasterResult.TcpTrackMaster.SubTrackFinalized(objTrans.TransactionGUID, bEmpty, oTotalsResult.m_dSaleTotal, szPayAtTableRef, bFinal, objTrans.TrackType, objTrans.Offset, iTransPOS)
                ' Only eSucess counts as success; any other error code drops the connection
                ' through Disconnect and returns False.
                If (oTrackResult.m_eErrorCode = EposComms.cTCPClient2.cStoreTrackResult.eNumErrorCodes.eSucess) Then
                    bSuccess = True
                Else
                    Disconnect()
                End If

            End If
        Else
            bSuccess = True
        End If

        Return (bSuccess)

    End Function

End Class
