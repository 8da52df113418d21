' Answers pay-at-table requests from a card terminal session and appends the reply to a JSON
' response string. HandlePayAtTableEnquiry turns a stage number into an action and reads a
' pipe-separated payload. Table listing goes through GetAvailableTracks, which reads
' tracking-master rows, loads each track file and filters by waiter, track type and amount due.
' GetTable and ContinueTransaction call LockTrack, which checks the track and totals it through
' PrepSubTotal, while ReleaseTable clears the lock through UnLockTrack. All of these share the app
' path, the log type and the ECR record given to the constructor.
Imports System.Text
''' <summary>
''' This class handles pay at table requests for a session
''' </summary>
''' <remarks></remarks>
Public Class cPsdkSession

    ''' <summary>
    ''' Leaves out backup, training, engineer and suspended rows. GetAvailableTracks appends it
    ''' after a TrackType filter, while LockTrack and UnLockTrack write the same conditions inline,
    ''' so a change here does not reach those two queries.
    ''' </summary>
    Private Const SQLPARAM As String = " AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0"

    ''' <summary>
    ''' The stage arrives as a number and maps to these members by declared position (None=0,
    ''' RequestClerkId=1, RequestTableList=2, GetTable=4, ContinueTransaction=13, ReleaseTable=14),
    ''' so inserting or reordering members changes what the terminal must send. Only five stages are
    ''' handled, and every other value gets "Unknown Command".
    ''' </summary>
    Public Enum PayAtTableStages
        None
        RequestClerkId
        RequestTableList
        ConfirmTable
        GetTable
        TransactionPayPrompt
        EnterPaymentAmount
        PromptForGratuity
        EnterGratuityValue
        ConfimBillAmount
        SelectPaymentType
        ProcessTransaction
        WaitingForPayment
        ContinueTransaction
        ReleaseTable
        PrintReceipt
    End Enum

    ''' <summary>
    ''' Used as the log location and as the root that track file paths are built from.
    ''' </summary>
    Private m_szAppPath As String = ""
    ''' <summary>
    ''' Every log line this class writes goes under this one log type, which is also handed to
    ''' subtotal event handlers.
    ''' </summary>
    Private m_eLogId As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.eGenericWebsocket

    'Bill Manager Options
    Private m_bOnlyShowTracksWithBillPrinted As Boolean
    ''' <summary>
    ''' These three flags decide which track types GetAvailableTracks lists: clerk tracks, tables
    ''' and tabs.
    ''' </summary>
    Private m_bShowTables As Boolean = True
    Private m_bShowClerks As Boolean = True
    Private m_bShowTabs As Boolean = True

    ''' <summary>
    ''' Its EcrNo is the value LockTrack writes into EFTLockedByEcr, and it is passed to the
    ''' subtotal handlers as the current ECR.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec 'The ECR object for the session.
    ''' <summary>
    ''' Read by GetClerkForTrans to decide which clerk a track is totalled under.
    ''' </summary>
    Private m_eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType
    'Class constructor accepts the application path
    'and the ECR object for the session.
    Public Sub New(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec)

        ' objThisEcr is dereferenced straight away, so it must not be Nothing.
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_eBillManagerClerkType = objThisEcr.BillManagerClerkType

    End Sub

    ''' <summary>
    ''' szItemData carries the stage number and szResponseMessage carries the stage payload. Fields
    ''' are appended to szResponse, which the caller passes in and owns. Success replies for
    ''' RequestTableList and RequestClerkId add only ResponseData and no IsErrror field.
    ''' </summary>
    Public Sub HandlePayAtTableEnquiry(ByVal szItemData As String, ByVal szResponseMessage As String, ByRef szResponse As String)

        Dim eStage As PayAtTableStages

        ' A number that matches no handled stage falls through to Case Else.
        eStage = EposDatabase.cUtilities.StringToInt(szItemData)

        Select Case eStage
            Case PayAtTableStages.GetTable
                ' The payload is "trackType|offset|transPos". For example, "2|15|1" gives type 2,
                ' offset 15 and position 1. Parts beyond the third are ignored, and missing parts
                ' leave those fields untouched by this loop.
                Dim arrCheckBill() As String = szResponseMessage.Split(New Char() {"|"c})
                Dim objTrackInfo As cBillManager.cDecodeTableIDResult = New cBillManager.cDecodeTableIDResult
                For ctr As Integer = 0 To arrCheckBill.Length - 1
                    Select Case ctr
                        Case 0
                            objTrackInfo.m_eTrackType = EposDatabase.cUtilities.StringToInt(arrCheckBill(ctr))
                        Case 1
                            objTrackInfo.m_lOffset = EposDatabase.cUtilities.StringToLong(arrCheckBill(ctr))
                        Case 2
                            objTrackInfo.m_iTransPos = EposDatabase.cUtilities.StringToInt(arrCheckBill(ctr))
                    End Select
                Next
                Dim objLockResult As cLockTrackResult
                ' Passing True writes this ECR's number as the EFT lock, and the call fails if
                ' another EFT already holds the track.
                objLockResult = LockTrack(objTrackInfo, m_objThisEcr.EcrNo, True)
                If objLockResult.m_bError = False Then
                    szResponse &= EposDatabase.cUtilities.AddJSONField("IsErrror", "false", True, True)
                    ' The reply is "amount|GBP|refundFlag". For example, 23.5 on a sale gives
                    ' "23.5|GBP|False", with the decimal separator taken from the current culture.
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", CStr(objLockResult.m_dAmount) & "|GBP|" & CStr(objLockResult.m_bIsRefund), True, True)
                Else
                    ' The text LockTrack set, such as "Track Locked On Ecr: 3", goes back to the
                    ' terminal unchanged.
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "failed to lock track Error: " & objLockResult.m_szError)
                    szResponse &= EposDatabase.cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", objLockResult.m_szError, True, True)
                End If
            Case PayAtTableStages.ContinueTransaction
                Dim arrCheckBill() As String = szResponseMessage.Split(New Char() {"|"c})
                Dim objTrackInfo As cBillManager.cDecodeTableIDResult = New cBillManager.cDecodeTableIDResult
                For ctr As Integer = 0 To arrCheckBill.Length - 1
                    Select Case ctr
                        Case 0
                            objTrackInfo.m_eTrackType = EposDatabase.cUtilities.StringToInt(arrCheckBill(ctr))
                        Case 1
                            objTrackInfo.m_lOffset = EposDatabase.cUtilities.StringToLong(arrCheckBill(ctr))
                        Case 2
                            objTrackInfo.m_iTransPos = EposDatabase.cUtilities.StringToInt(arrCheckBill(ctr))
                    End Select
                Next
                Dim objLockResult As cLockTrackResult
                ' Same decode as GetTable, but False only re-checks and re-totals the track. An
                ' existing EFT lock is not treated as an error here, and no lock is written.
                objLockResult = LockTrack(objTrackInfo, m_objThisEcr.EcrNo, False)
                If objLockResult.m_bError = False Then
                    szResponse &= EposDatabase.cUtilities.AddJSONField("IsErrror", "false", True, True)
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", CStr(objLockResult.m_dAmount) & "|GBP|" & CStr(objLockResult.m_bIsRefund), True, True)
                Else
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "failed to lock track Error: " & objLockResult.m_szError)
                    szResponse &= EposDatabase.cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", objLockResult.m_szError, True, True)
                End If
            Case PayAtTableStages.ReleaseTable
                Dim arrCheckBill() As String = szResponseMessage.Split(New Char() {"|"c})
                Dim objTrackInfo As cBillManager.cDecodeTableIDResult = New cBillManager.cDecodeTableIDResult
                For ctr As Integer = 0 To arrCheckBill.Length - 1
                    Select Case ctr
                        Case 0
                            objTrackInfo.m_eTrackType = EposDatabase.cUtilities.StringToInt(arrCheckBill(ctr))
                        Case 1
                            objTrackInfo.m_lOffset = EposDatabase.cUtilities.StringToLong(arrCheckBill(ctr))
                        Case 2
                            objTrackInfo.m_iTransPos = EposDatabase.cUtilities.StringToInt(arrCheckBill(ctr))
                    End Select
                Next
                ' A track type still at None means the payload gave no usable type. Neither branch
                ' adds anything to szResponse, and the result of UnLockTrack is not inspected.
                If objTrackInfo.m_eTrackType <> EposDatabase.cTransaction.eTrackType.None Then
                    ' Passing 0 as the EFT number writes 0 into EFTLockedByEcr on every matching
                    ' row that is not already 0.
                    UnLockTrack(objTrackInfo, 0)
                Else
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Did not find track to unlock maybe it was finalised ?")
                End If
            Case PayAtTableStages.RequestTableList
                ' The payload is a waiter id. A value of 0 or less turns off waiter filtering in
                ' GetAvailableTracks, because that method filters only when the id is above 0.
                Dim lOnlyShowTracksForThisWaiterId As Long = EposDatabase.cUtilities.StringToLong(szResponseMessage)
                'Full read in the tracks and display
                Dim arrTracks As List(Of cPaymentSenseCloudBillItem) = GetAvailableTracks(lOnlyShowTracksForThisWaiterId, EposDatabase.cTransaction.eTrackType.None)

                'If something then send them...
                If arrTracks.Count > 0 Then
                    'Build a response message !!!
                    Dim szItemList As New StringBuilder
                    ' Each pay line becomes "type,transPos,offset,desc", and lines are separated
                    ' by "|". This order differs from the "type|offset|transPos" order that
                    ' GetTable and ContinueTransaction parse. If no item has lines, ResponseData
                    ' is empty and no error flag is set.
                    For Each objItem As cPaymentSenseCloudBillItem In arrTracks
                        If objItem.PaySenseLines.Count > 0 Then
                            For Each objPaySenseItem As cPaymentSenseCloudBillItem.PaymentSenseItem In objItem.PaySenseLines
                                If szItemList.Length > 0 Then
                                    szItemList.Append("|")
                                End If
                                szItemList.Append(CStr(CInt(objPaySenseItem.m_eTrackType)) & "," & CStr(objPaySenseItem.m_iTransPos) & "," & CStr(objPaySenseItem.m_lOffset) & "," & objPaySenseItem.m_szDesc)
                            Next
                        End If
                    Next
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", szItemList.ToString, True, True)
                Else
                    'no tracks 
                    szResponse &= EposDatabase.cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", "No Tracks", True, True)
                End If
            Case PayAtTableStages.RequestClerkId
                Dim lClerkNo As Long = EposDatabase.cUtilities.StringToLong(szResponseMessage)
                'Find and return the clerk Id
                Dim objClerk As EposDatabase.cClerkRec
                ' Converts the sign-on code typed on the terminal into the clerk's ClerkID.
                ' Nothing found is reported as "Invalid Pin".
                objClerk = New EposDatabase.cClerk().FindClerkBySignOnCode(lClerkNo)
                If objClerk IsNot Nothing Then
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", CStr(objClerk.ClerkID), True, True)
                Else
                    szResponse &= EposDatabase.cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", "Invalid Pin", True, True)
                End If
            Case Else
                ' Covers every stage not handled above, including None and the prompt and payment
                ' stages.
                szResponse &= EposDatabase.cUtilities.AddJSONField("IsErrror", "true", True, True)
                szResponse &= EposDatabase.cUtilities.AddJSONField("ResponseData", "Unknown Command", True, True)
        End Select
    End Sub

    ''' <summary>
    ''' Finds and then optionally locks a track.
    ''' </summary>
    ''' <param name="objTrackInfo">Passed track details to lock.</param>
    ''' <param name="iEftNo">EFT to lock the track to.</param>
    ''' <param name="bLockIt">If true then locks else only checks the track.</param>
    ''' <returns>A structure reocrd containing the locked track</returns>
    ''' <remarks></remarks>
    Private Function LockTrack(ByVal objTrackInfo As cBillManager.cDecodeTableIDResult, ByVal iEftNo As Integer, ByVal bLockIt As Boolean) As cLockTrackResult

        ' Opened at the end of the method on every path that gets this far.
        Dim objResp As cLockTrackResult = New cLockTrackResult
        Dim objTracking As EposDatabase.cTrackingMaster = New EposDatabase.cTrackingMaster
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In LockTrack For EFT No: " & CStr(iEftNo) & " Offset: " & CStr(objTrackInfo.m_lOffset) & " TrackType: " & CInt(objTrackInfo.m_eTrackType) & " TransPOS: " & CStr(objTrackInfo.m_iTransPos))
        ' Only the first matching row is examined, even if several rows share this Offset and
        ' TrackType, whereas UnLockTrack walks all of them.
        If objTracking.Open("Select * From " & objTracking.TableName & " Where Offset=" & objTrackInfo.m_lOffset & " AND TrackType=" & CInt(objTrackInfo.m_eTrackType) & " AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0 Order By Offset", False) = True Then

            If objTracking.EOF = False Then
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In LockTrack RecordID: " & objTracking.LongValue("ID"))
                objResp.m_objTrackRec = New EposDatabase.cTrackMasterRec
                ' The record is loaded before the lock checks because both checks read its fields.
                objResp.m_objTrackRec.InitFromDatabase(objTracking)

                'Check for existing lock
                If objResp.m_objTrackRec.m_iEFTLockedByECR > 0 Then
                    ' An EFT lock blocks only a locking call. A check-only call passes, which lets
                    ' ContinueTransaction re-read a track that GetTable already locked.
                    If bLockIt = True Then
                        objResp.m_bError = True
                        objResp.m_szError = "Track Locked On EFT: " & objResp.m_objTrackRec.m_iEFTLockedByECR
                    End If
                End If
                ' A track open on a till blocks both locking and checking.
                If objResp.m_objTrackRec.m_iOnEcr > 0 Then
                    objResp.m_bError = True
                    objResp.m_szError = "Track Locked On Ecr: " & objResp.m_objTrackRec.m_iOnEcr
                End If

                ' The track file is read only when no lock conflict was found, so a locked track
                ' is never deserialized here.
                If objResp.m_bError = False Then
                    'Load the track and re-order the sub-total list so we can check it is allowed.
                    Dim szFileName As String = objResp.m_objTrackRec.GetTrackPath(m_szAppPath)
                    Dim szError As String = String.Empty
                    Dim objTrans As EposDatabase.cTransaction = EposDatabase.cTransaction.Deserialize(szFileName, False, szError)

                    If objTrans IsNot Nothing Then
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "LockTrack Using FileName: " & szFileName)
                        If objTrans.ValidEFTTrack(True) = True Then
                            ' The requested position is set on this in-memory copy before it is
                            ' totalled. The copy is not written back to the file in this method.
                            objTrans.TransactionPos = objTrackInfo.m_iTransPos
                            objResp.m_bIsRefund = objTrans.RefundFlags.IsRefund
                            ' Passing True asks PrepSubTotal to remove the adjustment lines after
                            ' reading the total. The Decimal total is then converted to Double for
                            ' the reply.
                            objResp.m_dAmount = CDbl(PrepSubTotal(objTrans, objResp.m_objTrackRec, True))
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In LockTrack Track Not Valid")
                            objResp.m_bError = True
                            objResp.m_szError = "Track Not Allowed"
                        End If
                    Else
                        objResp.m_bError = True
                        objResp.m_szError = "Failed To Deserialize Track"
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "DeSerial Error: " & szError)
                    End If
                End If

                'Do the lock now
                If bLockIt = True AndAlso objResp.m_bError = False Then
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "LockTrack Setting EFTLockedByEcr To ECR: " & iEftNo)
                    objTracking.Edit()
                    objTracking.SetFields("EFTLockedByEcr", iEftNo)
                    If objTracking.Update = False Then
                        objResp.m_bError = True
                        objResp.m_szError = "Failed To Update TrackMaster"
                    End If
                End If

            Else 'No track found

                ' With no matching row, a check-only call returns no error and leaves
                ' m_objTrackRec unset, while a locking call reports "Track Not Found".
                If bLockIt = True Then
                    objResp.m_bError = True
                    objResp.m_szError = "Track Not Found"
                End If

            End If
        Else
            objResp.m_bError = True
            objResp.m_szError = "Failed To Open Tracking Table"
        End If
        ' Runs whether the open succeeded or failed, so the table is closed on every path.
        objTracking.Close()

        If objResp.m_bError = True Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out LockTrack For EFT No: " & CStr(iEftNo) & " Offset: " & CStr(objTrackInfo.m_lOffset) & " TrackType: " & CInt(objTrackInfo.m_eTrackType) & " ** ERROR: " & objResp.m_szError & " **")
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out LockTrack For EFT No: " & CStr(iEftNo) & " Offset: " & CStr(objTrackInfo.m_lOffset) & " TrackType: " & CInt(objTrackInfo.m_eTrackType) & " OK")
        End If

        Return objResp

    End Function

    ''' <summary>
    ''' iEftNo is the value written into EFTLockedByEcr, and ReleaseTable passes 0. The scan first
    ''' collects the IDs of matching rows whose value differs, then closes the query and reopens
    ''' each row by its ID to edit it. m_objTrackRec ends up holding the last row reopened.
    ''' </summary>
    Private Function UnLockTrack(ByVal objTrackInfo As cBillManager.cDecodeTableIDResult, ByVal iEftNo As Integer) As cLockTrackResult

        Dim objResp As cLockTrackResult = New cLockTrackResult
        Dim objTracking As EposDatabase.cTrackingMaster = New EposDatabase.cTrackingMaster
        Dim arrReadRecordIDs As ArrayList = New ArrayList
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack EFTNO: " & CStr(iEftNo) & " Offset: " & CStr(objTrackInfo.m_lOffset) & " TrackType: " & CInt(objTrackInfo.m_eTrackType))

        If objTracking.Open("Select * From " & objTracking.TableName & " Where Offset=" & objTrackInfo.m_lOffset & " AND TrackType=" & CInt(objTrackInfo.m_eTrackType) & " AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0 Order By Offset", False) = True Then
            If objTracking.EOF = False Then

                While objTracking.EOF = False
                    ' Rows already holding iEftNo are skipped. For example, with 0, only rows
                    ' currently locked to some EFT are collected.
                    If objTracking.LongValue("EFTLockedByEcr") <> iEftNo Then
                        arrReadRecordIDs.Add(objTracking.LongValue("ID"))
                    End If
                    objTracking.MoveNext()
                End While

            Else 'No track found
                objResp.m_bError = True
                objResp.m_szError = "Track Not Found"
            End If
        Else
            objResp.m_bError = True
            objResp.m_szError = "Failed To Open Tracking Table"
        End If
        objTracking.Close()

        If objResp.m_bError = False Then
            ' An empty list is not an error: a track that no EFT had locked returns OK after
            ' logging "Nothing To Unlock".
            If arrReadRecordIDs.Count > 0 Then
                For Each lRecordID As Long In arrReadRecordIDs
                    If objTracking.Open("Select * From " & objTracking.TableName & " Where ID=" & lRecordID, False) = True Then
                        If objTracking.EOF = False Then
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack RecordID: " & objTracking.LongValue("ID"))
                            objResp.m_objTrackRec = New EposDatabase.cTrackMasterRec
                            objResp.m_objTrackRec.InitFromDatabase(objTracking)

                            ' After the first failed Update sets m_bError, the remaining IDs are
                            ' still reopened and logged but are no longer edited.
                            If objResp.m_bError = False Then
                                'Do the Unlock now
                                objTracking.Edit()
                                objTracking.SetFields("EFTLockedByEcr", iEftNo)
                                If objTracking.Update = False Then
                                    objResp.m_bError = True
                                    objResp.m_szError = "Failed To Update TrackMaster"
                                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "UnLockTrack Failed To Update TrackMaster: " & objTracking.GetLastError.Description)
                                Else
                                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "UnLockTrack OK ID: " & lRecordID)
                                End If
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack There Is An Error")
                            End If
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack Failed To Find RecordID: " & lRecordID)
                        End If
                    Else
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack Failed To Open Table: " & objTracking.GetLastError.Description)
                    End If
                    ' Closed inside the loop, so the same tracking object can be reopened for the
                    ' next ID.
                    objTracking.Close()
                Next
            Else
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack Nothing To Unlock")
            End If
        End If

        If objResp.m_bError = True Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out UnLockTrack For EFT No: " & CStr(iEftNo) & " Offset: " & CStr(objTrackInfo.m_lOffset) & " TrackType: " & CInt(objTrackInfo.m_eTrackType) & " ** ERROR: " & objResp.m_szError & " **")
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out UnLockTrack For EFT No: " & CStr(iEftNo) & " Offset: " & CStr(objTrackInfo.m_lOffset) & " TrackType: " & CInt(objTrackInfo.m_eTrackType) & " OK")
        End If

        Return objResp

    End Function

    ''' <summary>
    ''' Public class for the subtotal event
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SubTotalEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The event arguments carry the transaction, clerk, ECR and log type, so handlers can
        ''' change the transaction before PrepSubTotal reads its total.
        ''' </summary>
        Public Property AppPath As String
        Public Property Transaction As EposDatabase.cTransaction
        Public Property CurrentClerk As EposDatabase.cClerkRec
        Public Property CurrentEcr As EposDatabase.cECRRec
        Public Property LogId As EposDatabase.cLog.eLogType
        Public Property objKeyEventArgs As PosLinkKeyEventArgs

    End Class
    ''' <summary>
    ''' e is passed ByRef, but PrepSubTotal reads the total from its own objTrans afterwards, so
    ''' replacing e in a handler does not affect the result.
    ''' </summary>
    Public Event PrepareSubTotal(ByVal sender As Object, ByRef e As SubTotalEventArgs)

    ''' <summary>
    ''' Raises the PrepareSubTotal Event so the track can be prepped before the tenders require it
    ''' </summary>
    ''' <param name="objTrans"></param>
    ''' <param name="objTrackRec"></param>
    ''' <param name="bRemoveAjustmentsAfterApply"></param>
    ''' <remarks></remarks>
    Public Function PrepSubTotal(ByRef objTrans As EposDatabase.cTransaction, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal bRemoveAjustmentsAfterApply As Boolean) As Decimal

        ' The steps run in order: pick the clerk, clear adjustment lines, raise the event, read
        ' TotalToPay(False), then optionally clear the adjustments again. With no subscriber, the
        ' event does nothing and the total is the track without its adjustment lines.
        Dim objEventArgs As PosLinkKeyEventArgs = New PosLinkKeyEventArgs

        ' The clerk may come back as Nothing, and it is passed on in that state.
        Dim objClerk As EposDatabase.cClerkRec = GetClerkForTrans(objTrans, objTrackRec, m_eLogId)

        'Get the currency
        Dim objGlobal As EposDatabase.cGlobalSettings = New EposDatabase.cGlobalSettings
        ' Only the formatted currency symbol is used, passed into both removal calls.
        Dim objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = DirectCast(objGlobal.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings), EposDatabase.cGlobalSettings.cCurrencySettings)

        Dim objDontUse As CustomControl.frmRearScreen = Nothing 'The rear screen is not used here so nothing
        ' Adjustment lines are removed before the event, so handlers start from the track without
        ' them.
        objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, m_eLogId, Nothing, objCurrencySettings.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, objDontUse, Nothing, Nothing, False, 0)

        Dim objSubTotalEvent As SubTotalEventArgs = New SubTotalEventArgs
        objSubTotalEvent.AppPath = m_szAppPath
        objSubTotalEvent.Transaction = objTrans
        objSubTotalEvent.CurrentClerk = objClerk
        objSubTotalEvent.CurrentEcr = m_objThisEcr
        objSubTotalEvent.objKeyEventArgs = objEventArgs
        objSubTotalEvent.LogId = m_eLogId

        ' Handlers run synchronously on this thread before the total is read.
        RaiseEvent PrepareSubTotal(Me, objSubTotalEvent)

        ' Assigning to the function name sets the return value now, so the later removal does not
        ' change the figure returned.
        PrepSubTotal = objTrans.TotalToPay(False)

        If bRemoveAjustmentsAfterApply = True Then
            ' With False, any adjustments the handlers added stay on objTrans for the caller.
            objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, m_eLogId, Nothing, objCurrencySettings.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)
        End If

    End Function

    Private Function GetClerkForTrans(ByVal objTrans As EposDatabase.cTransaction, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal eLogID As EposDatabase.cLog.eLogType) As EposDatabase.cClerkRec

        Dim objClerk As EposDatabase.cClerkRec
        Dim objClerkSystem As EposDatabase.cClerk = New EposDatabase.cClerk
        'WARNING DO NOT USE THE GLOBAL CLERK TO AVOID ANY CHANGES TO IT
        objClerk = Nothing
        ' The ECR's bill-manager setting picks the source. LastClerk uses the transaction's last
        ' active clerk, and TrackOwner looks up the first clerk who sold on the track. Any other
        ' setting falls to the default below.
        Select Case m_eBillManagerClerkType
            Case EposDatabase.cECRRec.eBillMgrClerkType.LastClerk
                EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")
                objClerk = objTrans.LastActiveClerk
            Case EposDatabase.cECRRec.eBillMgrClerkType.TrackOwner
                If objTrackRec IsNot Nothing Then
                    EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " & objTrackRec.m_lFirstClerkSoldItem)
                    ' A first-clerk number of 0 or less skips the lookup and leads to the
                    ' fallback.
                    If objTrackRec.m_lFirstClerkSoldItem > 0 Then
                        objClerk = objClerkSystem.FindCache(objTrackRec.m_lFirstClerkSoldItem)
                        If objClerk Is Nothing Then
                            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " & objTrackRec.m_lFirstClerkSoldItem)
                        End If
                    End If
                End If
        End Select

        ' This fallback also covers a TrackOwner lookup that found nothing, or a missing
        ' objTrackRec. The result can still be Nothing if the transaction has no last active
        ' clerk.
        If objClerk Is Nothing Then
            'Using default option (Last Clerk)
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")
            objClerk = objTrans.LastActiveClerk
        End If

        If objClerk IsNot Nothing Then
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " & objClerk.ClerkNumberAndName)
        Else
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")
        End If

        Return objClerk

    End Function

    ''' <summary>
    ''' Returns one bill item per listed track, in Offset order. lWaiterId above 0 filters by
    ''' waiter. eFilterType None lists every eligible unlocked track, and any other type restricts
    ''' the query to that type.
    ''' </summary>
    Public Function GetAvailableTracks(ByVal lWaiterId As Long, ByVal eFilterType As EposDatabase.cTransaction.eTrackType) As List(Of cPaymentSenseCloudBillItem)

        Dim objDB As EposDatabase.cTrackingMaster = New EposDatabase.cTrackingMaster
        Dim arrCloudTracks As List(Of cPaymentSenseCloudBillItem) = New List(Of cPaymentSenseCloudBillItem)

        Dim objTrans As EposDatabase.cTransaction
        Dim bGetBillDataResult As Boolean

        Dim bAddToBillList As Boolean = False
        Dim objItem As cPaymentSenseCloudBillItem
        Dim bSkipBillPrinted As Boolean
        ' Descriptions seen on clerk tracks so far in this call, used to drop later clerk tracks
        ' that repeat one.
        Dim arrCloudKeys As Hashtable = New Hashtable

        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In GetAvailableTracks OnlyShowTracksWithBillPrinted: " & m_bOnlyShowTracksWithBillPrinted & " ShowClerks: " & m_bShowClerks & " ShowTables: " & m_bShowTables & " ShowTabs: " & m_bShowTabs & " WaiterID: " & lWaiterId)

        Dim szSQL As String = "Select * From " & objDB.TableName

        'Only get the tracks we need
        If eFilterType <> EposDatabase.cTransaction.eTrackType.None Then
            ' This branch does not exclude tracks open on an ECR or locked by an EFT, whereas the
            ' None branch below does.
            szSQL &= " WHERE TrackType=" & CInt(eFilterType) & SQLPARAM
        Else
            ' For example, with None the query lists only rows where OnEcr and EFTLockedByEcr are
            ' both 0.
            szSQL &= " WHERE OnEcr=0 AND EFTLockedByEcr=0 AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0"
        End If

        If objDB.Open(szSQL & " Order By Offset", False) = True Then

            ' MoveNext runs at the end of every pass, including for skipped tracks, so the loop
            ' always advances.
            While objDB.EOF = False
                'Need to read data from the track to determine what we need
                Dim objTrackRec As EposDatabase.cTrackMasterRec = New EposDatabase.cTrackMasterRec
                objTrackRec.InitFromDatabase(objDB)

                objItem = New cPaymentSenseCloudBillItem
                objItem.AddTrack(objDB)

                ' When bSkipBillPrinted is True, the track goes on to be read. With the option
                ' off, every track qualifies. With it on, only tracks whose bill-printed time has
                ' a year after 1900 do, and the rest are passed over without a log line.
                bSkipBillPrinted = False
                If m_bOnlyShowTracksWithBillPrinted = True Then
                    If objItem.TimeBillPrinted.Year > 1900 Then
                        bSkipBillPrinted = True
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Ignore Track " & objTrackRec.TrackDescription & " As Bill Printed Time is: " & EposDatabase.cUtilities.MakeDateTimeString(objItem.TimeBillPrinted))
                    End If
                Else
                    bSkipBillPrinted = True
                End If

                If bSkipBillPrinted = True Then
                    ' An empty path is logged and the track is skipped.
                    Dim szTrackData As String = objItem.TrackRec.GetTrackPath(m_szAppPath)
                    If szTrackData.Length > 0 Then
                        objTrans = EposDatabase.cTransaction.Deserialize(szTrackData, False, Nothing)
                        If objTrans IsNot Nothing Then
                            ' Tracks failing ValidEFTTrack are logged and left out.
                            If objTrans.ValidEFTTrack(True) = True Then
                                bGetBillDataResult = True
                                ' For example, with waiter 5, a clerk track with offset 5 is kept,
                                ' while a table whose LastStoredClerk is 7 or 0 is dropped.
                                If lWaiterId > 0 Then
                                    'Filter by waiter id
                                    'Checking if the lWaiterId is greater than 0. This means we are using Pay at Table.
                                    If lWaiterId > 0 Then
                                        ' Clerk tracks are matched by offset, while all other
                                        ' track types are matched by LastStoredClerk.
                                        If objTrans.TrackType = EposDatabase.cTransaction.eTrackType.Clerk Then
                                            'Clerk tracks are matched on the offset
                                            If objTrans.Offset <> lWaiterId Then
                                                bGetBillDataResult = False
                                            End If
                                        Else
                                            If objTrans.LastStoredClerk > 0 Then
                                                If lWaiterId <> objTrans.LastStoredClerk Then
                                                    bGetBillDataResult = False
                                                End If
                                            Else
                                                'No Waiter Id
                                                bGetBillDataResult = False
                                            End If
                                        End If
                                    Else
                                        'No Waiter Id
                                        bGetBillDataResult = False
                                    End If
                                End If
                                If bGetBillDataResult = True Then
                                    ' The transaction is added to the item before the type checks,
                                    ' so its pay lines are available to the duplicate check below.
                                    objItem.AddTrans(objTrans, 0)
                                    bAddToBillList = False
                                    ' Engineer clerk tracks are never listed, even when clerk
                                    ' tracks are shown.
                                    If m_bShowClerks = True AndAlso objItem.TrackRec.m_Type = EposDatabase.cTransaction.eTrackType.Clerk AndAlso objItem.TrackRec.IsEngineerTrack = False Then
                                        bAddToBillList = True
                                    End If
                                    If m_bShowTables = True AndAlso objItem.TrackRec.m_Type = EposDatabase.cTransaction.eTrackType.Table Then
                                        bAddToBillList = True
                                    End If
                                    If m_bShowTabs = True AndAlso objItem.TrackRec.m_Type = EposDatabase.cTransaction.eTrackType.Tab Then
                                        bAddToBillList = True
                                    End If

                                    'Only show tracks if they have something to pay for.
                                    If bAddToBillList = True AndAlso eFilterType = EposDatabase.cTransaction.eTrackType.None AndAlso objTrans.TotalToPay() <= 0 Then
                                        bAddToBillList = False
                                    End If

                                    ' If any line of a clerk track repeats an earlier description,
                                    ' the whole track is dropped. Descriptions of its lines
                                    ' checked before the repeat are still recorded.
                                    If bAddToBillList = True AndAlso objTrans.TrackType = EposDatabase.cTransaction.eTrackType.Clerk Then
                                        For Each objPayAtTableLine As cPaymentSenseCloudBillItem.PaymentSenseItem In objItem.PaySenseLines
                                            If arrCloudKeys.ContainsKey(objPayAtTableLine.m_szDesc) = False Then
                                                arrCloudKeys.Add(objPayAtTableLine.m_szDesc, objPayAtTableLine.m_szDesc)
                                            Else
                                                bAddToBillList = False
                                            End If
                                        Next
                                    End If

                                    If bAddToBillList = True Then
                                        arrCloudTracks.Add(objItem)
                                    End If
                                Else
                                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Ignore Track " & objTrackRec.TrackDescription & " Clerk Not OK LastStoredClerk: " & objTrans.LastStoredClerk & " Track: " & objTrans.TrackDescription & " Bill: " & objTrans.BillNo)
                                End If
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Ignore Track " & objTrackRec.TrackDescription)
                            End If
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " DoGetBillList Failed to deserialize in GETBILLLIST " & objItem.TrackRec.GetTrackPath(m_szAppPath))
                        End If
                    Else
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " DoGetBillList Failed to find file for track")
                    End If
                End If
                objDB.MoveNext()
            End While
        Else
            ' On an open failure the method returns an empty list, which RequestTableList reports
            ' as "No Tracks".
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " Failed to Open Tracking Table: " & objDB.GetLastError.Description)
        End If
        objDB.Close()

        Return arrCloudTracks

    End Function

End Class
