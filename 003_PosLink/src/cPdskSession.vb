' Answers pay-at-table enquiries from a payment client. Each request carries a stage number and a
' pipe-delimited message, and the answer is appended as JSON fields to a ByRef response string.
' HandlePayAtTableEnquiry dispatches each stage to one of four paths: a clerk PIN lookup,
' GetAvailableTracks for the bill list, LockTrack for reading or locking one track, or UnLockTrack
' for clearing locks. LockTrack and UnLockTrack read the tracking master table and deserialize the
' transaction file a track record points at. Amounts pass through PrepSubTotal, which strips and
' reapplies subtotal adjustments by raising PrepareSubTotal. The app path, log id, ECR record and
' clerk mode captured at construction are shared by every method.
Imports EposDatabase.cUtilities
Imports EposDatabase
Imports System.Windows.Forms
Imports CustomControl


Public Class cPdskSession

#Region "Structs and Enums"
    ''' <summary>
    ''' Stage codes arrive as numbers in szItemData and take implicit values, so RequestClerkId is
    ''' 1, GetTable 4, ContinueTransaction 13 and ReleaseTable 14. Only RequestClerkId,
    ''' RequestTableList, GetTable, ContinueTransaction and ReleaseTable are handled; any other
    ''' value answers "Unknown Command".
    ''' </summary>
    Public Enum PayAtTableStages
        None = 0 'unknown
        RequestClerkId '1
        RequestTableList '2
        ConfirmTable '3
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
        ReleaseTable 'we have an active table that we need to release
        PrintReceipt
    End Enum
#End Region

    ''' <summary>
    ''' Used both as the log location and as the root passed to GetTrackPath when locating track
    ''' files.
    ''' </summary>
    Private m_szAppPath As String = ""
    Private m_eLogId As cLog.eLogType = cLog.eLogType.PosLink

    ''' <summary>
    ''' Starts with " AND", so it can only follow an existing WHERE clause; it keeps backup,
    ''' training, engineer and suspended tracks out of every lookup.
    ''' </summary>
    Private Const SQLPARAM As String = " AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0"

    ''' <summary>
    ''' When True, GetAvailableTracks lists a track only if its bill-printed time has a year after
    ''' 1900.
    ''' </summary>
    Private m_bOnlyShowTracksWithBillPrinted As Boolean

    ''' <summary>
    ''' These three flags decide which track types GetAvailableTracks may list: clerk, table and tab
    ''' tracks respectively.
    ''' </summary>
    Private m_bShowTables As Boolean = True
    Private m_bShowClerks As Boolean = True
    Private m_bShowTabs As Boolean = True

    ''' <summary>
    ''' Its EcrNo becomes the lock owner written by GetTable, and the record is handed to adjustment
    ''' removal and to PrepareSubTotal handlers.
    ''' </summary>
    Private m_objThisEcr As cECRRec

    ''' <summary>
    ''' Copied once in the constructor; GetClerkForTrans uses it to choose which clerk applies
    ''' subtotal adjustments.
    ''' </summary>
    Private m_eBillManagerClerkType As cECRRec.eBillMgrClerkType

    ''' <summary>
    ''' Raised by PrepSubTotal after old adjustment lines are removed; handlers add lines to the
    ''' passed transaction, and the total is read only after all handlers return.
    ''' </summary>
    Public Event PrepareSubTotal(ByVal sender As Object, ByVal e As SubTotalEventArgs)

    Public Sub New(szAppPath As String, objThisEcr As cECRRec)
        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_eBillManagerClerkType = objThisEcr.BillManagerClerkType
    End Sub

    ''' <summary>
    ''' Decodes the stage, runs the matching lookup, and appends "IsErrror" and "ResponseData"
    ''' fields to szResponse. Some success paths write only "ResponseData", so the client must treat
    ''' a missing "IsErrror" as success.
    ''' </summary>
    Public Sub HandlePayAtTableEnquiry(szItemData As String, szResponseMessage As String, ByRef szResponse As String)
        ' The number is cast to the enum without a range check; unmatched values fall to Case
        ' Else.
        Dim eStage As PayAtTableStages = CType(cUtilities.StringToInt(szItemData), PayAtTableStages)
        Select Case eStage
            Case PayAtTableStages.GetTable
                'get track info
                Dim szItems As String() = szResponseMessage.Split("|"c)
                Dim objTrackInfo As New cBillManager.cDecodeTableIDResult
                For iLoop As Integer = 0 To szItems.Length - 1
                    Select Case iLoop
                        Case 0
                            objTrackInfo.m_eTrackType = CType(cUtilities.StringToInt(szItems(iLoop)), cTransaction.eTrackType)
                        Case 1
                            objTrackInfo.m_lOffset = cUtilities.StringToLong(szItems(iLoop))
                        Case 2
                            objTrackInfo.m_iTransPos = cUtilities.StringToInt(szItems(iLoop))
                    End Select
                Next
                ' GetTable locks the track to this ECR's number, so a second device asking for the
                ' same track gets "Track Locked On EFT".
                Dim objLockTrackResult As cLockTrackResult = LockTrack(objTrackInfo, Me.m_objThisEcr.EcrNo, True)
                If objLockTrackResult.m_bError = False Then
                    szResponse &= cUtilities.AddJSONField("IsErrror", "false", True, True)
                    ' ResponseData is amount, the literal "GBP" and the refund flag joined by
                    ' pipes; a 12.50 non-refund gives "12.50|GBP|False".
                    szResponse &= cUtilities.AddJSONField("ResponseData", objLockTrackResult.m_dAmount & "|GBP|" & objLockTrackResult.m_bIsRefund, True, True)
                Else
                    cLog.Log(m_szAppPath, m_eLogId, "failed to lock track Error: " & objLockTrackResult.m_szError)
                    szResponse &= cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= cUtilities.AddJSONField("ResponseData", objLockTrackResult.m_szError, True, True)
                End If

            ' Same parsing as GetTable, but LockTrack runs with bLockIt False: no lock is written,
            ' and an existing EFT lock, a zero amount or a missing record are not errors. A track
            ' open on an ECR still fails.
            Case PayAtTableStages.ContinueTransaction
                'get track info
                Dim szItems As String() = szResponseMessage.Split("|"c)
                Dim objTrackInfo As New cBillManager.cDecodeTableIDResult
                For iLoop As Integer = 0 To szItems.Length - 1
                    Select Case iLoop
                        Case 0
                            objTrackInfo.m_eTrackType = CType(cUtilities.StringToInt(szItems(iLoop)), cTransaction.eTrackType)
                        Case 1
                            objTrackInfo.m_lOffset = cUtilities.StringToLong(szItems(iLoop))
                        Case 2
                            objTrackInfo.m_iTransPos = cUtilities.StringToInt(szItems(iLoop))
                    End Select
                Next
                Dim objLockTrackResult As cLockTrackResult = LockTrack(objTrackInfo, Me.m_objThisEcr.EcrNo, False)
                If objLockTrackResult.m_bError = False Then
                    szResponse &= cUtilities.AddJSONField("IsErrror", "false", True, True)
                    szResponse &= cUtilities.AddJSONField("ResponseData", objLockTrackResult.m_dAmount & "|GBP|" & objLockTrackResult.m_bIsRefund, True, True)
                Else
                    cLog.Log(m_szAppPath, m_eLogId, "failed to lock track Error: " & objLockTrackResult.m_szError)
                    szResponse &= cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= cUtilities.AddJSONField("ResponseData", objLockTrackResult.m_szError, True, True)
                End If

            ' Parsed like the other track stages; only the track type decides whether an unlock is
            ' attempted.
            Case PayAtTableStages.ReleaseTable
                'we have an active table that we need to release
                Dim szItems As String() = szResponseMessage.Split("|"c)
                Dim objTrackInfo As New cBillManager.cDecodeTableIDResult
                For iLoop As Integer = 0 To szItems.Length - 1
                    Select Case iLoop
                        Case 0
                            objTrackInfo.m_eTrackType = CType(cUtilities.StringToInt(szItems(iLoop)), cTransaction.eTrackType)
                        Case 1
                            objTrackInfo.m_lOffset = cUtilities.StringToLong(szItems(iLoop))
                        Case 2
                            objTrackInfo.m_iTransPos = cUtilities.StringToInt(szItems(iLoop))
                    End Select
                Next
                ' UnLockTrack's result is not inspected, so failures appear only in the log.
                ' Passing 0 as the EFT number writes 0 into EFTLockedByEcr, clearing the lock.
                If objTrackInfo.m_eTrackType <> cTransaction.eTrackType.None Then
                    'unlock
                    UnLockTrack(objTrackInfo, 0)
                Else
                    cLog.Log(m_szAppPath, m_eLogId, "Did not find track to unlock maybe it was finalised ?")
                End If

            Case PayAtTableStages.RequestTableList
                'get list of current items
                Dim lID As Int64 = cUtilities.StringToLong(szResponseMessage)


                ' Passes 0 as the track-type filter, so the query is expected to take the branch
                ' that returns only unlocked tracks.
                Dim objBillList As List(Of cPaymentSenseCloudBillItem) = GetAvailableTracks(lID, 0)

                If objBillList.Count > 0 Then
                    ' Builds "trackType,transPos,offset,desc" entries joined by "|". The field
                    ' order differs from the "trackType|offset|transPos" order the client sends
                    ' back, e.g. "2,0,15,Table 15|3,0,4,Tab 4".
                    Dim objStringBuilder As New Text.StringBuilder
                    For Each objTabTableItem As cPaymentSenseCloudBillItem In objBillList
                        If objTabTableItem.PaySenseLines.Count > 0 Then
                            For Each objItem As cPaymentSenseCloudBillItem.PaymentSenseItem In objTabTableItem.PaySenseLines
                                If objStringBuilder.Length > 0 Then
                                    objStringBuilder.Append("|")
                                End If
                                objStringBuilder.Append(CInt(objItem.m_eTrackType) & "," & objItem.m_iTransPos & "," & objItem.m_lOffset & "," & objItem.m_szDesc)
                            Next
                        End If
                    Next
                    ' No "IsErrror" field is written here. If every bill item has zero lines,
                    ' ResponseData is an empty string rather than the "No Tracks" error.
                    szResponse &= cUtilities.AddJSONField("ResponseData", objStringBuilder.ToString, True, True)
                Else
                    szResponse &= cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= cUtilities.AddJSONField("ResponseData", "No Tracks", True, True)
                End If

            Case PayAtTableStages.RequestClerkId
                ' The PIN is matched as a clerk sign-on code, and the clerk's ClerkID is returned
                ' for later RequestTableList calls.
                Dim lSignOnCode As Int64 = StringToLong(szResponseMessage)
                Dim objClerkRec As cClerkRec = New cClerk().FindClerkBySignOnCode(lSignOnCode)
                If objClerkRec IsNot Nothing Then
                    szResponse &= cUtilities.AddJSONField("ResponseData", CStr(objClerkRec.ClerkID), True, True)
                Else
                    szResponse &= cUtilities.AddJSONField("IsErrror", "true", True, True)
                    szResponse &= cUtilities.AddJSONField("ResponseData", "Invalid Pin", True, True)
                End If

            Case Else
                szResponse &= cUtilities.AddJSONField("IsErrror", "true", True, True)
                szResponse &= cUtilities.AddJSONField("ResponseData", "Unknown Command", True, True)
        End Select
    End Sub


    ''' <summary>
    ''' Reads the first matching track record, checks it is free, deserializes its transaction and
    ''' computes the amount after adjustments. If bLockIt is set and nothing failed, it stamps
    ''' EFTLockedByEcr with iEftNo. The result carries the track record, amount, refund flag and
    ''' error text.
    ''' </summary>
    Private Function LockTrack(objTrackInfo As cBillManager.cDecodeTableIDResult, iEftNo As Integer, bLockIt As Boolean) As cLockTrackResult
        Dim objReturn As New cLockTrackResult
        Dim objTrackingTable As New cTrackingMaster

        cLog.Log(m_szAppPath, m_eLogId, "In LockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & CType(objTrackInfo.m_eTrackType, Integer) & " TransPOS: " & objTrackInfo.m_iTransPos)
        ' Offset and track type identify one track; only the first row returned is examined.
        If objTrackingTable.Open("Select * From " & objTrackingTable.TableName & " Where Offset=" & objTrackInfo.m_lOffset & " AND TrackType=" & CType(objTrackInfo.m_eTrackType, Integer) & cPdskSession.SQLPARAM & " Order By Offset", False) = True Then
            If objTrackingTable.EOF = False Then
                cLog.Log(m_szAppPath, m_eLogId, "In LockTrack RecordID: " & objTrackingTable.LongValue("ID"))
                objReturn.m_objTrackRec = New cTrackMasterRec
                objReturn.m_objTrackRec.InitFromDatabase(objTrackingTable)

                ' An existing EFT lock blocks only a new lock, so ContinueTransaction can re-read
                ' a track the same terminal locked earlier.
                If objReturn.m_objTrackRec.m_iEFTLockedByECR > 0 Then
                    If bLockIt = True Then
                        objReturn.m_bError = True
                        objReturn.m_szError = "Track Locked On EFT: " & objReturn.m_objTrackRec.m_iEFTLockedByECR
                    End If
                End If

                ' A track open on a till blocks both locking and continuing.
                If objReturn.m_objTrackRec.m_iOnEcr > 0 Then
                    objReturn.m_bError = True
                    objReturn.m_szError = "Track Locked On Ecr: " & objReturn.m_objTrackRec.m_iOnEcr
                End If

                If objReturn.m_bError = False Then
                    Dim szFile As String = objReturn.m_objTrackRec.GetTrackPath(Me.m_szAppPath)
                    Dim szError As String = String.Empty
                    ' The transaction is deserialized only when the record checks passed. Its file
                    ' path comes from the track record and the app path.
                    Dim objTransaction As cTransaction = cTransaction.Deserialize(szFile, False, szError)
                    If objTransaction IsNot Nothing Then
                        cLog.Log(m_szAppPath, Me.m_eLogId, "LockTrack Using FileName: " & szFile)
                        If objTransaction.ValidEFTTrack(True) Then
                            'set pos in track ?
                            objTransaction.TransactionPos = objTrackInfo.m_iTransPos
                            ' The raw total decides the zero check before any adjustments are
                            ' applied.
                            objReturn.m_dAmount = objTransaction.TotalToPay(False)
                            'set refund flag
                            objReturn.m_bIsRefund = objTransaction.RefundFlags.IsRefund
                            ' Positive totals get adjustments applied and the amount re-read. For
                            ' example, if a handler adds a 2.00 service line, 20.00 becomes 22.00.
                            ' PrepSubTotal runs with bRemoveAjustmentsAfterApply False, so the
                            ' added lines remain in this copy.
                            If objReturn.m_dAmount > 0 Then
                                PrepSubTotal(objTransaction, objReturn.m_objTrackRec, False)
                                objReturn.m_dAmount = objTransaction.TotalToPay(False)
                            Else
                                ' A zero or negative total fails only when locking; continuing
                                ' returns the amount unchanged.
                                If bLockIt Then
                                    objReturn.m_bError = True
                                    objReturn.m_szError = "Track Amount Zero"
                                End If
                            End If
                        Else
                            cLog.Log(m_szAppPath, Me.m_eLogId, "In LockTrack Track Not Valid")
                            objReturn.m_bError = True
                            objReturn.m_szError = "Track Not Allowed"
                        End If
                    Else
                        objReturn.m_bError = True
                        objReturn.m_szError = "Failed To Deserialize Track"
                        cLog.Log(m_szAppPath, Me.m_eLogId, "DeSerial Error: " & szError)
                    End If
                End If

                ' The lock is written only after every check passed. The table is still positioned
                ' on the record read above, so Edit updates that row.
                If bLockIt Then
                    If objReturn.m_bError = False Then
                        cLog.Log(m_szAppPath, Me.m_eLogId, "LockTrack Setting EFTLockedByEcr To ECR: " & iEftNo)
                        objTrackingTable.Edit()
                        objTrackingTable.Fields("EFTLockedByEcr") = iEftNo
                        If objTrackingTable.Update() = False Then
                            objReturn.m_bError = True
                            objReturn.m_szError = "Failed To Update TrackMaster"
                        End If
                    End If
                End If
            Else
                ' A missing track is an error only when locking; continuing returns a default
                ' result with no error.
                If bLockIt = True Then
                    objReturn.m_bError = True
                    objReturn.m_szError = "Track Not Found"
                End If
            End If
        Else
            objReturn.m_bError = True
            objReturn.m_szError = "Failed To Open Tracking Table"
        End If
        ' Closed on every path, including failed opens.
        objTrackingTable.Close()

        If objReturn.m_bError = True Then
            cLog.Log(m_szAppPath, Me.m_eLogId, "Out LockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & CType(objTrackInfo.m_eTrackType, Integer) & " ** ERROR: " & objReturn.m_szError & " **")
        Else
            cLog.Log(m_szAppPath, Me.m_eLogId, "Out LockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & CType(objTrackInfo.m_eTrackType, Integer) & " OK")
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Works in two passes. It first collects the IDs of every matching record whose EFTLockedByEcr
    ''' differs from iEftNo, then closes, reopens each record by ID and writes iEftNo. With iEftNo
    ''' 0, records locked by 3 and 0 lead to only the first being rewritten.
    ''' </summary>
    Private Function UnLockTrack(objTrackInfo As cBillManager.cDecodeTableIDResult, iEftNo As Integer) As cLockTrackResult
        Dim objReturn As New cLockTrackResult
        Dim objTrackingTable As New cTrackingMaster
        Dim objRecIds As New ArrayList

        cLog.Log(m_szAppPath, Me.m_eLogId, "In UnLockTrack EFTNO: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & CType(objTrackInfo.m_eTrackType, Integer))
        If objTrackingTable.Open("Select * From " & objTrackingTable.TableName & " Where Offset=" & objTrackInfo.m_lOffset & " AND TrackType=" & CType(objTrackInfo.m_eTrackType, Integer) & cPdskSession.SQLPARAM & " Order By Offset", False) = True Then
            If objTrackingTable.EOF = False Then
                ' Unlike LockTrack, every matching row is considered, not just the first.
                While objTrackingTable.EOF = False
                    If objTrackingTable.LongValue("EFTLockedByEcr") <> iEftNo Then
                        objRecIds.Add(objTrackingTable.LongValue("ID"))
                    End If
                    objTrackingTable.MoveNext()
                End While
            Else
                objReturn.m_bError = True
                objReturn.m_szError = "Track Not Found"
            End If
        Else
            objReturn.m_bError = True
            objReturn.m_szError = "Failed To Open Tracking Table"
        End If
        ' The same table object is reused for the per-ID queries, so it must be closed before they
        ' start.
        objTrackingTable.Close()

        If objReturn.m_bError = False Then
            If objRecIds.Count > 0 Then
                For Each iRecID As Int64 In objRecIds
                    If objTrackingTable.Open("Select * From " & objTrackingTable.TableName & " Where ID=" & iRecID, False) = True Then
                        If objTrackingTable.EOF = False Then
                            cLog.Log(m_szAppPath, Me.m_eLogId, "In UnLockTrack RecordID: " & objTrackingTable.LongValue("ID"))
                            objReturn.m_objTrackRec = New cTrackMasterRec
                            objReturn.m_objTrackRec.InitFromDatabase(objTrackingTable)

                            ' Once one update fails, m_bError stays True and the remaining records
                            ' are only logged, not edited. m_objTrackRec ends holding the last
                            ' record read.
                            If objReturn.m_bError = False Then
                                objTrackingTable.Edit()
                                objTrackingTable.Fields("EFTLockedByEcr") = iEftNo
                                If objTrackingTable.Update() = False Then
                                    objReturn.m_bError = True
                                    objReturn.m_szError = "Failed To Update TrackMaster"
                                    cLog.Log(m_szAppPath, Me.m_eLogId, "UnLockTrack Failed To Update TrackMaster: " & objTrackingTable.GetLastError().Description)
                                Else
                                    cLog.Log(m_szAppPath, Me.m_eLogId, "UnLockTrack OK ID: " & iRecID)
                                End If
                            Else
                                cLog.Log(m_szAppPath, Me.m_eLogId, "In UnLockTrack There Is An Error")
                            End If
                        Else
                            cLog.Log(m_szAppPath, Me.m_eLogId, "In UnLockTrack Failed To Find RecordID: " & iRecID)
                        End If
                    Else
                        cLog.Log(m_szAppPath, Me.m_eLogId, "In UnLockTrack Failed To Open Table: " & objTrackingTable.GetLastError().Description)
                    End If
                    objTrackingTable.Close()
                Next
            Else
                cLog.Log(m_szAppPath, Me.m_eLogId, "In UnLockTrack Nothing To Unlock")
            End If
        End If

        If objReturn.m_bError = True Then
            cLog.Log(m_szAppPath, Me.m_eLogId, "Out UnLockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & CType(objTrackInfo.m_eTrackType, Integer) & " ** ERROR: " & objReturn.m_szError & " **")
        Else
            cLog.Log(m_szAppPath, Me.m_eLogId, "Out UnLockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & CType(objTrackInfo.m_eTrackType, Integer) & " OK")
        End If

        Return objReturn
    End Function
    ''' <summary>
    ''' Removes previously auto-added adjustment lines, raises PrepareSubTotal so handlers can add
    ''' fresh ones, then reads the total. Stripping first means repeated calls do not stack
    ''' adjustments. The returned total includes the adjustments even when
    ''' bRemoveAjustmentsAfterApply removes them again afterwards.
    ''' </summary>
    Public Function PrepSubTotal(ByRef objTrans As cTransaction, objTrackRec As cTrackMasterRec, bRemoveAjustmentsAfterApply As Boolean) As Decimal
        ' Handlers receive a new, empty key-event object.
        Dim objEvent As New PosLinkKeyEventArgs
        ' The clerk is chosen per the bill-manager clerk mode and may be Nothing; it is passed
        ' both to removal and to handlers.
        Dim objClerkRec As cClerkRec = GetClerkForTrans(objTrans, objTrackRec, m_eLogId)

        ' The formatted currency symbol is needed by the line-removal call.
        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings = CType(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.Currency), cGlobalSettings.cCurrencySettings)
        'First remove all lines from the transaction the were auto added From the trans events
        objTrans.RemoveSubTotalAdjustmentLines(Me.m_szAppPath, Me.m_eLogId, Nothing, objCurrencySettings.CurrencySymbolFormatted, objClerkRec, Me.m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0L)

        Dim objArgs As New cPdskSession.SubTotalEventArgs
        objArgs.AppPath = Me.m_szAppPath
        objArgs.Transaction = objTrans
        objArgs.CurrentClerk = objClerkRec
        objArgs.CurrentEcr = m_objThisEcr
        objArgs.objKeyEventArgs = objEvent
        objArgs.LogId = m_eLogId
        RaiseEvent PrepareSubTotal(Me, objArgs)

        ' Read before any second removal, so the caller sees the adjusted amount.
        Dim m As Decimal = objTrans.TotalToPay(False)
        If bRemoveAjustmentsAfterApply = True Then
            objTrans.RemoveSubTotalAdjustmentLines(Me.m_szAppPath, Me.m_eLogId, Nothing, objCurrencySettings.CurrencySymbolFormatted, objClerkRec, Me.m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0L)
        End If

        Return m
    End Function

    ''' <summary>
    ''' LastActiveClerk mode uses the transaction's last active clerk. Owner mode looks up the first
    ''' clerk who sold an item on the track through the clerk cache. Any other mode, missing track
    ''' record, non-positive owner id or failed lookup falls back to the last active clerk. The
    ''' result can still be Nothing, which is logged.
    ''' </summary>
    Private Function GetClerkForTrans(objTrans As cTransaction, objTrackRec As cTrackMasterRec, eLogID As cLog.eLogType) As cClerkRec
        Dim objClerkRec As cClerkRec = Nothing
        Dim objClerkTable As New cClerk
        Select Case Me.m_eBillManagerClerkType
            Case cECRRec.eBillMgrClerkType.LastActiveClerk
                cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")
                objClerkRec = objTrans.LastActiveClerk
            Case cECRRec.eBillMgrClerkType.Owner
                If objTrackRec IsNot Nothing Then
                    cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " & CStr(objTrackRec.m_lFirstClerkSoldItem))
                    ' An owner id of 0 or less means no owner is recorded, so the fallback
                    ' applies.
                    If objTrackRec.m_lFirstClerkSoldItem > 0 Then
                        objClerkRec = objClerkTable.FindCache(objTrackRec.m_lFirstClerkSoldItem)
                        If objClerkRec Is Nothing Then
                            cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " & CStr(objTrackRec.m_lFirstClerkSoldItem))
                        End If
                    End If
                End If
        End Select
        If objClerkRec Is Nothing Then
            cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")
            objClerkRec = objTrans.LastActiveClerk
        End If

        If objClerkRec IsNot Nothing Then
            cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " & objClerkRec.ClerkNumberAndName)
        Else
            cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")
        End If
        Return objClerkRec
    End Function


    ''' <summary>
    ''' For each track row it builds a bill item, applies the bill-printed check, deserializes and
    ''' validates the transaction, then applies the waiter filter, type flags and zero-total rule.
    ''' Clerk tracks with duplicate descriptions are dropped. Rows that fail any step are logged and
    ''' skipped; the list is empty if the table cannot be opened.
    ''' </summary>
    Public Function GetAvailableTracks(lWaiterId As Int64, eFilterType As cTransaction.eTrackType) As List(Of cPaymentSenseCloudBillItem)
        Dim objTrackingTable As New cTrackingMaster
        Dim objBillList As New List(Of cPaymentSenseCloudBillItem)

        Dim bAdd As Boolean = False
        Dim bError As Boolean
        Dim objTrans As cTransaction
        Dim szDebug As String

        Dim objBillItem As cPaymentSenseCloudBillItem
        Dim objPaySenseInfo As cTrackMasterRec
        Dim objTabTableItemsNames As New Hashtable


        cLog.Log(m_szAppPath, Me.m_eLogId, "In GetAvailableTracks OnlyShowTracksWithBillPrinted: " & m_bOnlyShowTracksWithBillPrinted & " ShowClerks: " & m_bShowClerks & " ShowTables: " & m_bShowTables & " ShowTabs: " & m_bShowTabs & " WaiterID: " & lWaiterId)
        Dim sql As String = "Select * From " & objTrackingTable.TableName
        ' With a type filter, tracks open on a till or EFT-locked are not excluded by the query.
        ' Without one, only tracks with OnEcr=0 and EFTLockedByEcr=0 are returned.
        If eFilterType <> cTransaction.eTrackType.None Then
            sql &= " WHERE TrackType=" & CType(eFilterType, Integer) & cPdskSession.SQLPARAM
        Else
            sql &= " WHERE OnEcr=0 AND EFTLockedByEcr=0 AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0"
        End If

        If objTrackingTable.Open(sql & " Order By Offset", False) = True Then
            While objTrackingTable.EOF = False
                objPaySenseInfo = New cTrackMasterRec
                objPaySenseInfo.InitFromDatabase(objTrackingTable)

                objBillItem = New cPaymentSenseCloudBillItem
                objBillItem.AddTrack(objTrackingTable)

                bAdd = False
                'Do we need to check against the bill printed flag?
                If m_bOnlyShowTracksWithBillPrinted = True Then
                    ' A year of 1900 or earlier counts as not printed; an unset DateTime has year
                    ' 1, so such tracks are excluded.
                    If objBillItem.TimeBillPrinted.Year > 1900 Then
                        bAdd = True
                        cLog.Log(m_szAppPath, Me.m_eLogId, "Ignore Track " & objPaySenseInfo.TrackDescription & " As Bill Printed Time is: " & cUtilities.MakeDateTimeString(objBillItem.TimeBillPrinted))
                    End If
                Else
                    bAdd = True
                End If

                If bAdd Then
                    szDebug = objBillItem.TrackRec.GetTrackPath(Me.m_szAppPath)
                    bError = False
                    objTrans = cTransaction.Deserialize(szDebug, bError, Nothing)
                    If objTrans IsNot Nothing Then
                        If objTrans.ValidEFTTrack(True) = True Then
                            Dim bAddTrans As Boolean = True
                            ' Clerk tracks match when their offset equals the waiter id; other
                            ' tracks match on LastStoredClerk. A track with no stored clerk is
                            ' dropped. For waiter 7, clerk track offset 7 is kept and a table
                            ' track with LastStoredClerk 0 is dropped.
                            If lWaiterId > 0 Then
                                If lWaiterId > 0 Then
                                    If objTrans.TrackType = cTransaction.eTrackType.ClerkTrack Then
                                        If objTrans.Offset <> lWaiterId Then
                                            bAddTrans = False
                                        End If
                                    Else
                                        If objTrans.LastStoredClerk > 0 Then
                                            If lWaiterId <> objTrans.LastStoredClerk Then
                                                bAddTrans = False
                                            End If
                                        Else
                                            bAddTrans = False
                                        End If
                                    End If
                                Else
                                    'filtering on clerk but This track has no clerk yet
                                    bAddTrans = False
                                End If
                            End If


                            If bAddTrans = True Then
                                ' Adds the transaction's lines to the bill item; those lines are
                                ' what the duplicate check below and RequestTableList read.
                                objBillItem.AddTrans(objTrans, 0)
                                Dim bOK As Boolean = False
                                ' The track is shown if any enabled flag matches its type;
                                ' engineer clerk tracks are never shown through the clerk flag.
                                If m_bShowClerks = True AndAlso objBillItem.TrackRec.m_Type = cTransaction.eTrackType.ClerkTrack AndAlso objBillItem.TrackRec.IsEngineerTrack = False Then
                                    bOK = True
                                End If
                                If m_bShowTables = True AndAlso objBillItem.TrackRec.m_Type = cTransaction.eTrackType.TableTrack Then
                                    bOK = True
                                End If
                                If m_bShowTabs = True AndAlso objBillItem.TrackRec.m_Type = cTransaction.eTrackType.TabTrack Then
                                    bOK = True
                                End If
                                ' Non-positive totals are dropped only for the unfiltered listing.
                                If bOK = True AndAlso eFilterType = cTransaction.eTrackType.None AndAlso objTrans.TotalToPay() <= 0 Then
                                    bOK = False
                                End If

                                ' Only clerk tracks are checked for duplicates. If any line's
                                ' description was already seen, the whole bill item is dropped.
                                ' Its earlier, unseen descriptions are still recorded, so later
                                ' tracks sharing them are dropped too.
                                If bOK AndAlso objTrans.TrackType = cTransaction.eTrackType.ClerkTrack Then
                                    For Each objItem As cPaymentSenseCloudBillItem.PaymentSenseItem In objBillItem.PaySenseLines
                                        If objTabTableItemsNames.ContainsKey(objItem.m_szDesc) = False Then
                                            objTabTableItemsNames.Add(objItem.m_szDesc, objItem.m_szDesc)
                                        Else
                                            bOK = False
                                        End If
                                    Next
                                End If

                                If bOK Then
                                    objBillList.Add(objBillItem)
                                End If
                            Else
                                ' Reached when the waiter filter rejected the track; the log shows
                                ' the stored clerk for comparison.
                                cLog.Log(m_szAppPath, Me.m_eLogId, "Ignore Track " & objPaySenseInfo.TrackDescription & " Clerk Not OK LastStoredClerk: " & objTrans.LastStoredClerk & " Track: " & objTrans.TrackDescription & " Bill: " & objTrans.BillNo)
                            End If
                        Else
                            cLog.Log(m_szAppPath, Me.m_eLogId, "Ignore Track " & objPaySenseInfo.TrackDescription)
                        End If
                    Else
                        cLog.Log(m_szAppPath, Me.m_eLogId, " DoGetBillList Failed to deserialize in GETBILLLIST " & objBillItem.TrackRec.GetTrackPath(Me.m_szAppPath))
                    End If
                End If

                objTrackingTable.MoveNext()
            End While
        Else
            cLog.Log(m_szAppPath, Me.m_eLogId, " Failed to Open Tracking Table: " & objTrackingTable.GetLastError().Description)
        End If
        objTrackingTable.Close()

        Return objBillList
    End Function

#Region "Public Classes"
    ''' <summary>
    ''' The Transaction property holds the same object PrepSubTotal totals afterwards, so lines a
    ''' handler adds to it are counted in the returned amount.
    ''' </summary>
    Public Class SubTotalEventArgs
        Inherits System.EventArgs
        Public Property AppPath As String
        Public Property Transaction As cTransaction
        Public Property CurrentClerk As cClerkRec
        Public Property CurrentEcr As cECRRec
        Public Property LogId As cLog.eLogType
        Public Property objKeyEventArgs As PosLinkKeyEventArgs
    End Class
#End Region
End Class
