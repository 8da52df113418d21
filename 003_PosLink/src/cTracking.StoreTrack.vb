' Stores a transaction (a "track") by first preparing it, then handing a serialized copy to the
' track master terminal over TCP, and falling back to a local store if that does not happen.
' StoreTrack runs its steps in a fixed order: waiting-list records, kitchen sends, reservation
' status, clerk pickup and EFT lock fields, journal writes, and only then the master store.
' Because the ByRef transaction is changed in place before serialization, the master copy carries
' the new stored-by, pickup, lock and track-type values. The master store loop repeats only when
' the user picks Retry after a comms failure. SafeShowMsgBox shows popups and marshals to the base
' form's thread when the call comes from another thread.
Imports System.IO
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog
Imports PosLink.mainModule
Imports EposDatabase
Imports EposDatabase.cGlobalFlags
Imports EposComms.cTCPServer
Imports PosLink.cPrinting
Imports EposComms
Imports EposDatabase.cTrackingMaster
Imports System.Threading.Thread
Imports EposDatabase.cUsrTxt
Imports EposDatabase.cTransaction
Imports CustomControl.frmRearScreen

Partial Public Class cTracking

    ''' <summary>
    ''' Returns a cStoreTrackResult whose m_eStatus and m_szError report the outcome;
    ''' m_objWriteSalesRes is filled only when the transaction had journal items to write. On the
    ''' local path the whole result object is replaced by the one StoreLocal returns.
    ''' </summary>
    Public Function StoreTrack(ByRef objJournal As CustomControl.CustomJournal, _
                               ByRef objTrans As EposDatabase.cTransaction, ByVal lClerkToRelease As Int64, _
                               ByVal bSendToKPsIfTable As Boolean, ByVal bSendToKPsIfTab As Boolean, _
                               ByVal bAddTrackStoreMarker As Boolean, ByVal bBillRelease As Boolean, _
                               ByVal bHoldClerkToTable As Boolean, _
                               ByVal bAddShutDownMessage As Boolean, ByVal bShowCantConnectError As Boolean, _
                               ByVal bResetTrackNumber As Boolean, _
                               ByVal bSetEFTLock As Boolean, _
                               ByVal objResInterface As cResTableInterface, _
                               ByRef objBaseForm As Form, _
                               ByVal bPrintKPItemsToLocalReceipt As Boolean, _
                               ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearForm As CustomControl.frmRearScreen, _
                               ByVal bReleaseClerkLockOnLogoffForTables As Boolean, _
                               ByVal bReleaseClerkLockOnLogoffForTabs As Boolean, _
                               ByVal objBillLodge As cBillLodgeProcess, _
                               ByVal objThisEcr As EposDatabase.cECRRec, _
                               ByRef objPosError As EposDatabase.cPosError, _
                               ByVal szFromFunction As String, _
                               ByVal bUnattended As Boolean, _
                               ByVal objPepperNotifications As cTabNotifications, _
                               ByVal szAppPath As String, _
                               ByRef objRearDisplay As EposDatabase.cRearDisplay,
                               ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                               ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
                               iSessionNo As Integer) As cStoreTrackResult

        ' bStoreLocal routes the transaction to StoreLocal at the end; bForceStoreLocal is set
        ' only when the master could not be reached and local storage was chosen, which also adds
        ' a journal marker and is passed on to StoreLocal.
        Dim bStoreLocal As Boolean = False
        Dim bForceStoreLocal As Boolean = False
        Dim objClerkSecurity As New EposDatabase.cClerkSecurity
        Dim objStoreTrackResult As New cStoreTrackResult
        Dim objClerkSecuity As EposDatabase.cClerkSecurityRec = Nothing
        Dim szVersionString As String = String.Empty
        Dim bUserAllowedToSelectLocalMode As Boolean

        ' Starts empty so the Length check on the error text before returning always has a string
        ' to test.
        objStoreTrackResult.m_szError = String.Empty

        szVersionString = gblOptions.szVersionString
        EposDatabase.cUtilities.FixField(szFromFunction)

        ' Defaults to True when there is no internet comms status object; otherwise it follows
        ' CommsOK, and it is only passed to the store-time receipt print.
        Dim bIsBARManager As Boolean = True
        If gblOptions.objInternetCommsStatus IsNot Nothing Then
            bIsBARManager = gblOptions.objInternetCommsStatus.CommsOK
        End If


        ' A missing transaction is rejected before anything is changed, logged, or sent.
        If objTrans Is Nothing Then
            objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
            objStoreTrackResult.m_szError = "No Transaction To Store"
            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack No Transaction To Store From: " & szFromFunction)
            Return objStoreTrackResult
        End If

        'Ive now found that sometimes lines are marked to be sent to the KPS but with the WHEN TOLD TO YES
        'However they are NOT told and they are added together with the new ones ( that are told NO ) and they primt together
        'Thats because the when told code does not EXPILICTLY set pluzshift 0 in the cline item class to indicate NO shift
        'Although this should be FIXED in the PLU item code, I do not have time, so this is just a little double check just in case
        'It still does not fix the WHEN TOLD TO YES order on the clerk screens and it shows as a YES on the Clerk Screens
        If objTrans IsNot Nothing AndAlso objTrans.PluShift > 0 AndAlso objTrans.PluShiftStaysAfterItem = False Then
            objTrans.PluShift = 0
        End If

        ' The security record is looked up only for a clerk whose level on this ECR is above 0;
        ' otherwise it stays Nothing and local-mode permission keeps its default of True.
        If objCurrentClerk IsNot Nothing Then
            If objCurrentClerk.SecurityLevel(objThisEcr) > 0 Then
                objClerkSecuity = objClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
            End If
        End If

        Dim objGlobalSettings As New EposDatabase.cGlobalSettings
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings
        objCurrencySettings = objGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings)

        EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack " & objTrans.TrackDescription & " From: " & szFromFunction & " Val: " & objTrans.TotalToPay() & " GUID: " & objTrans.TransactionGUID)

        bUserAllowedToSelectLocalMode = True
        If objClerkSecuity IsNot Nothing AndAlso objClerkSecuity.m_lSecurityLevel > 0 Then
            bUserAllowedToSelectLocalMode = objClerkSecuity.m_bAllowedToSelectLocalMode
        End If

        ' Each track type reads its own float-system flag from the ECR; any other track type
        ' leaves this False. The value is only written to the log.
        Dim bFloatMode As Boolean = False
        Select Case objTrans.TrackType
            Case cTransaction.eTrackType.eCheckTrack
                bFloatMode = objThisEcr.GetFlag1(cECRRec.eFlags1.eFCFloatSystem)
            Case cTransaction.eTrackType.eTableTrack
                bFloatMode = objThisEcr.GetFlag1(cECRRec.eFlags1.eFTFloatSystem)
            Case cTransaction.eTrackType.eTabTrack
                bFloatMode = objThisEcr.GetFlag1(cECRRec.eFlags1.eFTTFloatSystem)
        End Select


        ' Used only in log messages to identify the track.
        Dim szFilePath As String = szAppPath & "TRACKS\" & objTrans.TransactionGUID & ".Bin"
        Dim lClerkID As Int64 = 0
        Dim bIsTrainingTrack As Boolean = objTrans.TrainingTrack
        If objCurrentClerk IsNot Nothing Then
            lClerkID = objCurrentClerk.ClerkID
        End If
        Dim bSendToKPs As Boolean = False
        Dim bLockEFT As Boolean = False
        Dim bReleaseClerkLockOnLogoff As Boolean = False

        ' Kitchen sending is chosen per track type: a table track sends only when
        ' bSendToKPsIfTable is set, and a tab track only when bSendToKPsIfTab is set. For example,
        ' a check track with both flags True stays False.
        If bSendToKPsIfTable = True Then
            If objTrans.TrackType = cTransaction.eTrackType.eTableTrack Then
                bSendToKPs = True
            End If
        End If
        If bSendToKPsIfTab = True Then
            If objTrans.TrackType = cTransaction.eTrackType.eTabTrack Then
                bSendToKPs = True
            End If
        End If
        Dim objTransItems As EposDatabase.cTransactionItems
        Dim objTransItem As EposDatabase.cTransItem
        Dim objWaitingListItem As EposDatabase.cWaitingList.cWaitingListRec

        ' Each uncorrected PLU line with a seating area above 0 and not yet Updated may become a
        ' waiting-list entry. Table tracks test StringData1 and tab tracks test StringData2 for
        ' "true", ignoring case.
        Dim lstItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePlu)
        Dim bAddedToWaitingList As Boolean

        If lstItems IsNot Nothing Then
            For Each objTransItem In lstItems


                If objTransItem.SeatingArea > 0 AndAlso objTransItem.Updated = False Then

                    bAddedToWaitingList = False

                    If objTrans.TrackType = cTransaction.eTrackType.eTableTrack AndAlso objTransItem.StringData1.ToLower = "true" Then
                        bAddedToWaitingList = True
                    End If
                    If objTrans.TrackType = cTransaction.eTrackType.eTabTrack AndAlso objTransItem.StringData2.ToLower = "true" Then
                        bAddedToWaitingList = True
                    End If

                    If bAddedToWaitingList = True Then
                        ' The record is keyed by the line's Key. Table number is filled only for
                        ' table tracks and bill number only when above 0, and the phone number is
                        ' taken from the line's Description.
                        objWaitingListItem = New cWaitingList.cWaitingListRec(objTransItem.Key)
                        objWaitingListItem.m_iAreaNo = objTransItem.SeatingArea
                        objWaitingListItem.m_iCovers = objTrans.Covers(True)
                        If objTrans.TrackType = cTransaction.eTrackType.eTableTrack Then
                            objWaitingListItem.m_lTableNo = objTrans.Offset
                        End If
                        If objTransItem.BillNo > 0 Then
                            objWaitingListItem.m_szBillNo = objTransItem.BillNo
                        End If
                        objWaitingListItem.m_szCustomerName = objTrans.TrackName
                        objWaitingListItem.m_szPhoneNo = objTransItem.Description
                        ' The line is marked Updated only when the save succeeds, so a line whose
                        ' save failed is tried again on the next store, and a saved one is skipped
                        ' from then on.
                        If objWaitingListItem.SaveWithGUIDIfNotExist() = True Then
                            objTransItem.Updated = True
                        End If
                    End If

                End If
            Next
        End If

        EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack SendToKPsIfTable: " & bSendToKPsIfTable & " SendToKPsIfTab: " & bSendToKPsIfTab & " IsTraining: " & bIsTrainingTrack & " FloatSystemEnabled: " & bFloatMode & " AllowedToSelectLocalMode: " & bUserAllowedToSelectLocalMode)

        Dim objItemSeatingArea As cSeatingAreasRec
        ' When the transaction's seating area is not found, neither the kitchen-send override nor
        ' the store-time receipt applies.
        objItemSeatingArea = New EposDatabase.cSeatingAreas().FindCache(objTrans.SeatingArea)
        If objItemSeatingArea IsNot Nothing Then
            ' An area flagged this way blocks the kitchen send unless the order's KP status asks
            ' for eSendToKP.
            If objItemSeatingArea.DontSendToKPSOnStoreSend = True AndAlso objTrans.OrderKPStatus <> cTransaction.OrderKPStatuses.eSendToKP Then
                'Eg Lounge
                bSendToKPs = False
            End If
            ' The receipt prints on store only when the area's mode is ePrintOnStore, it has a
            ' printer number above 0, and the transaction is marked as changed.
            If objItemSeatingArea.TransPrintMode = cSeatingAreasRec.eTransactionReceiptPrint.ePrintOnStore AndAlso _
            objItemSeatingArea.TransPrinterNo > 0 AndAlso _
            objTrans.TransactionChanged = True Then
                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack ePrintOnStore")
                cPrinting.PrintReceipt(objTrans, True, True, False, Nothing, 0, 0, 0, EposDatabase.cGlobalOptions.GetOption.m_eReceiptTaxFormat, objItemSeatingArea.TransPrinterNo, False, False, False, objThisEcr, cPrinting.eNumSendType.ePrinter, String.Empty, Date.Now, bIsBARManager, objRearDisplay, objCCTVDevice, objSalesBroadcast, False)
            End If
        End If

        ' The send loops below move TransactionPos to each uncashed item group, so the original
        ' position is saved here and restored after each loop for the later steps.
        Dim lSavePos As Integer = objTrans.TransactionPos
        ' Kitchen print times are worked out with the configured minimum cooking time before any
        ' kitchen send.
        objTrans.CalcKPPrintTime(EposDatabase.cGlobalOptions.GetOption.MinCookingTimeMins)

        ' Sends every uncashed group with eSendToKPSLocal to this ECR's receipt printer. This path
        ' does not depend on bSendToKPs, so it can run as well as the normal send below.
        If bPrintKPItemsToLocalReceipt = True Then
            For Each objTransItems In objTrans.Transactions.Items()
                If objTransItems.CashedOff = False Then
                    objTrans.TransactionPos = objTransItems.TransPos
                    SendToKPs(objJournal, objTrans, False, cPrinting.eKPLocalSendOptions.eSendToKPSLocal, objThisEcr.ReceiptPrinter, False, True, szAppPath, objThisEcr, objCurrentClerk, String.Empty, False)
                End If
            Next
            objTrans.TransactionPos = lSavePos
            If bResetTrackNumber = True Then
                objTrans.AddTrackNumber(objJournal, objCurrencySettings.CurrencySymbolFormatted, 0, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, EposDatabase.cGlobalOptions.GetOption.TrackNumberDescription)
            End If
        End If

        ' Normal kitchen send of every group not yet cashed off, using the same position save and
        ' restore as the local-receipt loop.
        If bSendToKPs = True Then
            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack bSendToKPs")
            For Each objTransItems In objTrans.Transactions.Items()
                If objTransItems.CashedOff = False Then
                    objTrans.TransactionPos = objTransItems.TransPos
                    SendToKPs(objJournal, objTrans, False, cPrinting.eKPLocalSendOptions.eNone, objThisEcr.ReceiptPrinter, False, True, szAppPath, objThisEcr, objCurrentClerk, String.Empty, False)
                End If
            Next
            objTrans.TransactionPos = lSavePos
            If bResetTrackNumber = True Then
                objTrans.AddTrackNumber(objJournal, objCurrencySettings.CurrencySymbolFormatted, 0, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, EposDatabase.cGlobalOptions.GetOption.TrackNumberDescription)
            End If
        End If

        ' Reservation updates apply only with an active interface, a table track, and a non-empty
        ' ResCheckID. The new status is sent only when it differs from the current one, and
        ' ResStatus takes the reply's state only on eNoError. OnStoreTransaction is called whether
        ' or not the status changed.
        If objResInterface IsNot Nothing AndAlso objResInterface.InterfaceType <> cInterfaces.cTableResInterface.enumReservationInterface.tblNone Then
            If objTrans.TrackType = cTransaction.eTrackType.eTableTrack Then
                If objTrans.ResCheckID.Length > 0 Then
                    Dim eNewState As cTransaction.eNumResStatus = objTrans.TableReservationStatus
                    If objTrans.ResStatus <> eNewState Then
                        Dim objResult As cResTableInterface.cUpdateStatusResult
                        objResult = objResInterface.UpdateStatus(objTrans, objCurrentClerk, eNewState, False)
                        If objResult.m_eErrorState = cResTableInterface.eNumErrorState.eNoError Then
                            objTrans.ResStatus = objResult.m_eResState
                        End If
                    End If
                    objResInterface.OnStoreTransaction(objTrans, True, objCurrentClerk)

                End If
            End If
        End If

        ' Example: for a table track with the global hold-clerk flag off and
        ' bReleaseClerkLockOnLogoffForTables False, this becomes True. If either is set, it stays
        ' False and ClerkForNextPickup is cleared below.
        If objTrans.TrackType = cTransaction.eTrackType.eTableTrack Then
            If EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFTHoldClerkBackUntilSent) = False AndAlso bReleaseClerkLockOnLogoffForTables = False Then
                bReleaseClerkLockOnLogoff = True
            End If
        End If
        If objTrans.TrackType = cTransaction.eTrackType.eTabTrack Then
            If EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eFTTHoldClerkBackUntilSent) = False AndAlso bReleaseClerkLockOnLogoffForTabs = False Then
                bReleaseClerkLockOnLogoff = True
            End If
        End If

        ' These stamps are set before serialization, so both the master copy and a local copy
        ' record this ECR and clerk as the last to store.
        objTrans.LastStoredTime = Now()
        objTrans.LastEcrStored = objThisEcr.EcrNo
        objTrans.LastStoredClerk = lClerkID

        ' ClerkForNextPickup keeps the clerk's ID only when the release flag and bHoldClerkToTable
        ' are both True; every other case stores 0.
        If bReleaseClerkLockOnLogoff = True Then
            If bHoldClerkToTable = True Then
                objTrans.ClerkForNextPickup = lClerkID
            Else
                objTrans.ClerkForNextPickup = 0
            End If


        Else
            objTrans.ClerkForNextPickup = 0
        End If

        ' A bill release needs a bill number of at least 1. With BillNo 0 the request is dropped
        ' and the track keeps its type.
        If bBillRelease = True And objTrans.BillNo < 1 Then
            bBillRelease = False
        End If

        ' A bill release turns the track into a tab track whose Offset is the bill number. This
        ' comes after the track-type checks above, so kitchen, reservation, and clerk-lock
        ' decisions used the original type.
        If bBillRelease = True Then
            objTrans.TrackType = cTransaction.eTrackType.eTabTrack
            objTrans.Offset = objTrans.BillNo
        End If

        ' The store marker and shutdown message are added to the transaction before the pending
        ' sales write further down.
        If bAddTrackStoreMarker = True Then
            objTrans.AddTrackStoreMarker(objJournal, objCurrencySettings.CurrencySymbol, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearForm)
        End If

        If bAddShutDownMessage = True Then
            objTrans.AddJournalEntry(EposDatabase.cUsrTxt.Txt("PosLink ShutDown") & " " & Date.Now.ToShortTimeString, cTransaction.eManualJournalTypes.eGeneralMsg, objThisEcr, objCurrentClerk, 0, 0)
        End If

        ' The course status print group number, or 0 when there is none, is passed to both the
        ' master store and StoreLocal.
        Dim lPrintGroupNo As Integer = 0
        Dim objCourseStatusRec As EposDatabase.cPrintGroupRec = objTrans.CourseStatusRec
        If objCourseStatusRec IsNot Nothing Then
            lPrintGroupNo = objCourseStatusRec.m_lPrintGroupNo
        Else
            lPrintGroupNo = 0
        End If

        EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack SendNotification")
        ' Notification, corrections receipt, and marking lines stored all happen before the master
        ' store is tried, so they have already run if the store later fails or goes local.
        SendNotification(objTrans, False, 0, False, objCurrentClerk, objThisEcr, objPepperNotifications, szAppPath, bUnattended, szVersionString)

        PrintCorrectionsReceipt(objTrans, objCurrentClerk, objThisEcr.ReceiptPrinter, objThisEcr, cLog.eLogType.eEventCallTracking)
        MarkLinesStored(szAppPath, objTrans, bSetEFTLock)
        ' Set only when journal items exist. It gates both WritePendingSales here and the track
        ' update message sent later.
        Dim bDoJournalUpdates As Boolean = False
        If objTrans.JournalItems.Count > 0 Then
            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack WritePendingSales")
            bDoJournalUpdates = True
            objStoreTrackResult.m_objWriteSalesRes = objTrans.WritePendingSales(szAppPath, objThisEcr, objThisEcr.BusinessDate, True, True, objThisEcr.SendSalesToTerminal, 0, objCurrentClerk, EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUseFastJournalUpdate), False, objPosError, EposDatabase.cGlobalOptions.GetOption.LocationCode, iSessionNo, True, cLog.eLogType.eEventCallTracking)
        End If

        ' Each store resets the current seat and flags sub-adjustments for recalculation. The EFT
        ' lock holds this ECR's number only when bSetEFTLock is set, otherwise 0.
        objTrans.CurrentSeatNo = 0
        objTrans.Transaction.NeedSubAdjustmentRecalc = True
        If bSetEFTLock = True Then
            objTrans.EFTLockECR = objThisEcr.EcrNo
        Else
            objTrans.EFTLockECR = 0
        End If

        ' The journal's mode text is cleared only when a clerk is being released and a journal
        ' control was given.
        If lClerkToRelease > 0 Then
            If objJournal IsNot Nothing Then
                objJournal.ModeText = String.Empty
            End If
        End If

        ' A local-mode transaction that was not created on the master (CreatedOnMasterTerminal
        ' below 1) skips the master store and goes to StoreLocal without the force flag. One
        ' created on the master is sent to the master as usual.
        If objTrans.LocalMode = True Then
            If objTrans.CreatedOnMasterTerminal < 1 Then
                bStoreLocal = True
                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Force Store Local To TRUE ClerkID: " & lClerkID & " Created On Master: " & objTrans.CreatedOnMasterTerminal & " FloatSystemEnabled: " & bFloatMode)
            Else
                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "StoreTrack LocalMode = True But Created On Master: " & objTrans.CreatedOnMasterTerminal)
            End If
        End If


        If bDoJournalUpdates = True Then
            EposDatabase.cTrackingMaster.SendTrackUpdateMessage(szAppPath, objTrans, objThisEcr, iSessionNo)
        End If


        If bStoreLocal = False Then
            ' Before a master store, the local copy of the track is deleted. If that fails, an
            ' attended terminal returns eError without storing. An unattended one removes the .bin
            ' file itself when it exists and carries on.
            Dim objDeleteResult As EposDatabase.cTrackingMaster.cDeleteTrackResult = New EposDatabase.cTrackingMaster().DeleteTrack(objTrans, szAppPath, cTrackingMaster.eNumTrackingType.ePosLinkTrack, "StoreTrack")
            If objDeleteResult.m_bOK = False Then
                If bUnattended = False Then
                    objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
                    objStoreTrackResult.m_szError = "Cannot Delete Local Track"
                    EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Delete Local Track: " & objDeleteResult.m_szError)
                    Return objStoreTrackResult
                End If
                Dim szTrackFile As String = szAppPath & "Tracks\" & objTrans.TransactionGUID & ".bin"
                If FileExists(szTrackFile) Then
                    EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "delete local track file: " & szTrackFile)
                    EposDatabase.cUtilities.DeleteFile(szTrackFile)
                Else
                    EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Local Track: " & objDeleteResult.m_szError & " does not exist anyway !")
                End If

                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Delete Local Track: " & objDeleteResult.m_szError & " But unattended so continue")

            End If

            Dim bCommsError As Boolean = False
            Dim bTrackStored As Boolean = False

            Dim objMemoryStream As MemoryStream = Nothing
            Dim szError As String = String.Empty
            ' Captured before the loop sets LocalMode to False, so the master is told whether the
            ' transaction came from local mode.
            Dim bWasLocalMode As Boolean = objTrans.LocalMode

            Dim szStoreError As String = String.Empty

            ' Each pass resets the flags and the result to eOK. The loop ends on success, on a
            ' modified-locally reply, on a serialize failure, or when a comms failure is settled
            ' by going local; only Retry starts another pass.
            While bTrackStored = False
                szStoreError = String.Empty
                bCommsError = False
                bStoreLocal = False
                bForceStoreLocal = False
                objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eOK
                objStoreTrackResult.m_szError = String.Empty
                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack ConnectToTrackMasterWithJournal")
                ConnectToTrackMasterWithJournal(objJournal, False, False, False, Nothing, objCurrentClerk, objThisEcr, bUnattended, szAppPath)
                ' A connection result with no TCP client counts as a comms error, and its
                ' ErrorDescription becomes the store error text.
                If m_eTrackMasterResult.TcpTrackMaster IsNot Nothing Then
                    objMemoryStream = New MemoryStream
                    szError = String.Empty
                    ' TrackStatus and LocalMode are set before Serialize, so the copy sent to the
                    ' master is not marked local.
                    objTrans.TrackStatus = EposDatabase.cTransaction.eTrackStatus.eOK
                    objTrans.LocalMode = False
                    ' The code treats a Serialize result above 0 as success; only then is the
                    ' stream sent with the clerk, release, training, bill-release, was-local, and
                    ' print-group values.
                    If objTrans.Serialize(objMemoryStream, szError) > 0 Then
                        Dim objStoreTrackObj As cTCPClient2.cStoreTrackResult = m_eTrackMasterResult.TcpTrackMaster.StoreTrack(lClerkID, lClerkToRelease, objThisEcr.EcrLocation, objTrans, objMemoryStream, bIsTrainingTrack, bBillRelease, bWasLocalMode, lPrintGroupNo)
                        Select Case objStoreTrackObj.m_eErrorCode
                            Case cTCPClient2.cStoreTrackResult.eNumErrorCodes.eErrorNone
                                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "StoreTrack OK")
                                bTrackStored = True
                                bCommsError = False
                                bStoreLocal = False
                                bForceStoreLocal = False
                                szStoreError = String.Empty
                            ' The master refused because the track was changed locally since it
                            ' was last stored. CreatedOnMasterTerminal is cleared and the track is
                            ' stored locally without the force flag; attended terminals are shown
                            ' a 20-timeout message first.
                            Case cTCPClient2.cStoreTrackResult.eNumErrorCodes.eStoreLocalModifiedLocally
                                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Transaction Will Be Made Local As It Has Been Modified Since Last Store")
                                If bUnattended = False Then
                                    SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Error"), EposDatabase.cUsrTxt.Txt("Transaction Will Be Made Local As It Has Been Modified Since Last Store"), 20, objBaseForm, bUnattended)
                                End If
                                'Need to store modified local
                                objTrans.CreatedOnMasterTerminal = 0
                                bTrackStored = True
                                bCommsError = False
                                szStoreError = String.Empty
                                bStoreLocal = True
                                bForceStoreLocal = False
                            ' Any other error code counts as a comms failure carrying the master's
                            ' error text, which is handled after the Select.
                            Case Else
                                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Store Track " & CInt(objStoreTrackObj.m_eErrorCode))
                                bCommsError = True
                                szStoreError = objStoreTrackObj.m_szError
                        End Select
                    Else
                        EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Serialize Track " & szError)
                        If bUnattended = False Then
                            SafeShowMsgBox("Critical Error", "Cannot Serialize Track " & szError, 20, objBaseForm, bUnattended)
                        End If
                        objStoreTrackResult.m_eStatus = cStoreTrackResult.eStoreTrackStatus.eError
                        objStoreTrackResult.m_szError = "Cannot Serialize Track " & szError
                        bStoreLocal = False
                        bForceStoreLocal = False
                        bTrackStored = True
                        bCommsError = False
                        szStoreError = String.Empty
                    End If

                    ' The stream is closed after every attempt, whether or not serialization
                    ' worked.
                    EposDatabase.cUtilities.CloseMemoryStream(objMemoryStream)

                Else
                    EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Store Track To Master TM NULL " & szFilePath)
                    bCommsError = True
                    szStoreError = m_eTrackMasterResult.ErrorDescription
                End If

                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "In StoreTrack Out ConnectToTrackMasterWithJournal bCommsError = " & bCommsError)

                ' After a comms failure the connection is dropped. Then the user is offered Retry
                ' or Store Local, or, when errors are not to be shown, the track is stored locally
                ' without asking.
                If bCommsError = True Then
                    Disconnect()
                    If bShowCantConnectError = True Then
                        Dim szMasterTerminalComments As String = String.Empty
                        EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Store Track To Master " & szFilePath)
                        Dim szError2 As String = EposDatabase.cUsrTxt.Txt("Cannot Store Track To Master")
                        If szMasterTerminalComments.Length > 0 Then
                            szError2 = szError2 & vbNewLine & szMasterTerminalComments
                        End If
                        If szStoreError.Length > 0 Then
                            szError2 = szError2 & vbNewLine & szStoreError
                        End If
                        'must get master IP address
                        Dim objPopup As frmMsgBox = New frmMsgBox(EposDatabase.cUsrTxt.Txt("Critical Error"), szError2)
                        ' The popup closes itself when the master's address can be reached. Its
                        ' timeout picks button 1, Retry, so an unanswered prompt leads to another
                        ' attempt.
                        objPopup.AutoCloseOnConnect(MasterTerminal.IPAddress, 16000)
                        objPopup.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                        objPopup.ButtonText(1, "Retry")
                        objPopup.ButtonText(2, "Store Local")
                        Dim eButtonSelected As frmPopupBase.eButtonSelected
                        ' Unattended mode never shows the dialog and always takes button 2, Store
                        ' Local.
                        If bUnattended = True Then
                            eButtonSelected = frmPopupBase.eButtonSelected.eButton2
                        Else
                            objPopup.ShowDialog(objBaseForm)
                            eButtonSelected = objPopup.ButtonSelected
                        End If
                        objPopup.Dispose()
                        objPopup = Nothing
                        ' Only button 2 forces a local store; any other result, including an
                        ' auto-close, loops back for another attempt.
                        If eButtonSelected = frmPopupBase.eButtonSelected.eButton2 Then
                            bStoreLocal = True
                            bForceStoreLocal = True
                            bTrackStored = True
                            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Store Track To Master " & szFilePath & " User Selects Local")
                        Else
                            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Store Track To Master " & szFilePath & " User Selects Retry")
                            bTrackStored = False
                        End If
                    Else
                        ' With bShowCantConnectError False, a comms failure ends the loop as a
                        ' forced local store instead of prompting.
                        EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Cannot Store Track To Master " & szFilePath & " bShowCantConnectError = FALSE")
                        bTrackStored = True 'Pretend all is well !!!!
                        bStoreLocal = True
                        bForceStoreLocal = True
                    End If
                End If
            End While
        End If

        If bStoreLocal = True Then
            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Storing Local TTMStoreError: " & bForceStoreLocal & " Local: " & objTrans.LocalMode)

            ' Only a forced local store writes the "<<STORE TRACK LOCAL>>" journal entry, before
            ' StoreLocal runs.
            If bForceStoreLocal = True Then
                EposDatabase.cJournalFile.AddJournalEntry(szAppPath, _
                                                  "<<STORE TRACK LOCAL>>", _
                                                  EposDatabase.cTransaction.eManualJournalTypes.eTranServer, _
                                                  objThisEcr, objCurrentClerk, objTrans, True, 0, 0, objPosError, iSessionNo, 0)
            End If

            ' StoreLocal's result replaces the one built so far, so its status and error are what
            ' the caller gets.
            objStoreTrackResult = StoreLocal(objTrans, bBillRelease, lClerkID, lPrintGroupNo, objBaseForm, bForceStoreLocal, objThisEcr, bUnattended)
            If objStoreTrackResult.m_eStatus <> cStoreTrackResult.eStoreTrackStatus.eOK Then
                EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Storing Local Error: " & objStoreTrackResult.m_szError)
            End If
        End If

        ' The closing log includes the error text only when there is some.
        If objStoreTrackResult.m_szError.Length > 0 Then
            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Out StoreTrack Out ConnectToTrackMasterWithJournal Status = " & objStoreTrackResult.m_eStatus & " Error = " & objStoreTrackResult.m_szError & " StoreLocal: " & bStoreLocal)
        Else
            EposDatabase.cLog.Log(szAppPath, cLog.eLogType.eEventCallTracking, "Out StoreTrack Out ConnectToTrackMasterWithJournal Status = " & objStoreTrackResult.m_eStatus & " StoreLocal: " & bStoreLocal)
        End If

        Return objStoreTrackResult

    End Function

    ''' <summary>
    ''' Shows a message popup and returns the button chosen. When the base form needs Invoke, the
    ''' call is marshalled through InvokeShowMsgBox with the same arguments. Otherwise an OK popup
    ''' is shown modally and TopMost, with auto-close only for a timeout above 0.
    ''' </summary>
    Private Function SafeShowMsgBox(ByVal szTitle As String, _
                                   ByVal szMessage As String, _
                                   ByVal iTimeOut As Integer, _
                                   ByVal objBaseform As Form, _
                                   ByVal bUnattended As Boolean) As frmPopupBase.eButtonSelected
        ' With no base form, InvokeRequired is not checked and the popup is shown directly on the
        ' calling thread.
        Dim bUseInvoke As Boolean = False

        If objBaseform IsNot Nothing Then
            bUseInvoke = objBaseform.InvokeRequired
        End If

        If bUseInvoke = True Then
            Dim objResult As Object = Nothing
            Dim eResult As frmPopupBase.eButtonSelected

            ' Button 1 is the fallback when the marshalled call throws, returns Nothing, or
            ' returns something other than an eButtonSelected.
            eResult = frmPopupBase.eButtonSelected.eButton1

            Try
                ' Any exception from the marshalled call is caught and ignored, so the caller gets
                ' the button 1 fallback.
                objResult = objBaseform.Invoke(InvokeShowMsgBox, szTitle, szMessage, iTimeOut, objBaseform, bUnattended)
            Catch ex As Exception

            End Try
            If objResult IsNot Nothing Then
                If TypeOf (objResult) Is frmPopupBase.eButtonSelected Then
                    eResult = CType(objResult, frmPopupBase.eButtonSelected)
                End If
            End If
            Return eResult
        Else

            Dim objPopup As frmMsgBox = New frmMsgBox(szTitle, szMessage)
            objPopup.initOK()
            ' A timeout of 0 or less leaves the popup open until a button is pressed.
            If iTimeOut > 0 Then
                objPopup.SetAutoCloseTimeOut(iTimeOut, frmPopupBase.eButtonSelected.eButton1)
            End If
            objPopup.TopMost = True
            objPopup.ShowDialog(objBaseform)
            Dim eButtonSelected As frmPopupBase.eButtonSelected = objPopup.ButtonSelected
            objPopup.Dispose()
            objPopup = Nothing

            Return eButtonSelected
        End If


    End Function

End Class
