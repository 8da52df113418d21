' Links this till to a cloud card-terminal service over a WebSocket and answers the service's
' JSON-RPC requests about open tracks (clerk tracks, table bills and tabs). Init only stores
' settings and has to run before Start, which builds a wss URL from the stored interface record
' and connects; from then on the onMsg handler dispatches each incoming method to list tracks,
' lock one and quote its amount in pence, return receipt lines, unlock it, spool a terminal
' report, or apply a finished payment. A track is a row in the tracking table plus a serialized
' transaction file found through GetTrackPath, and the EFT lock is the row's EFTLockedByEcr
' column. LockTrack writes the till's ECR number there, while UnLockTrack, ReleaseTrackLocks and a
' completed payment set it back to 0. GetTransaction and ProcessPaySenseCloudBillResult read and
' rewrite track files inside the shared m_TrackUpdateLock.
Imports System.Text
Imports System.Threading

Public Class cPaymentSenseCloud
    ''' <summary>
    ''' Stays Nothing until Start creates it and goes back to Nothing in Close; WithEvents is what
    ''' routes the socket's onOpen, onMsg and onClose events to the handlers below, and the send
    ''' path in onMsg checks it for Nothing before replying.
    ''' </summary>
    Private WithEvents m_objWebSocket As cWebSocket = Nothing
    Private m_szAppPath As String
    Private m_iCashMediaNo As Integer
    Private m_iEFTMediaNo As Integer
    Private m_bRecieptOn As Boolean
    Private m_bShowTables As Boolean
    Private m_bShowTabs As Boolean
    Private m_objThisEcr As EposDatabase.cECRRec
    ''' <summary>
    ''' Log category passed with every log write in this class, so all integration traffic, lock
    ''' changes and payment steps land in one log stream.
    ''' </summary>
    Private m_eLogId As EposDatabase.cLog.eLogType = EposDatabase.cLog.eLogType.EftIntegration
    ''' <summary>
    ''' Chooses how GetClerkForTrans picks the clerk that subtotals and payments are booked under:
    ''' the last active clerk or the track owner.
    ''' </summary>
    Private m_eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType
    ''' <summary>
    ''' Printer number handed to PrintBill when building receipt lines and to GetReceiptStatus when
    ''' a payment is applied.
    ''' </summary>
    Private m_iBillManagerPrinterNo As Integer
    Private m_bReceiptAlwaysOn As Boolean
    ''' <summary>
    ''' Starts True and is never reassigned in this class; it is only forwarded to PrintBill.
    ''' </summary>
    Private m_bInternetOK As Boolean = True
    ''' <summary>
    ''' Read in GetPaymentSenseCloudAvailableTracks: when True, only tracks whose bill-printed time
    ''' has a year after 1900 get past the first check; when False every track goes on to the later
    ''' checks.
    ''' </summary>
    Private m_bOnlyShowTracksWithBillPrinted As Boolean
    Private m_bShowClerks As Boolean
    Private m_objEngine As cEposEngine

    ''' <summary>
    ''' Appended to every single-track lookup and to the filtered list query so backup, training,
    ''' engineer and suspended-sale tracks are never found, locked, paid or unlocked through this
    ''' interface.
    ''' </summary>
    Private Const SQLPARAM As String = " AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0"

    ''' <summary>
    ''' Shared, so every instance in the process queues on the same object; only GetTransaction and
    ''' ProcessPaySenseCloudBillResult take it, while LockTrack and UnLockTrack change rows without
    ''' it.
    ''' </summary>
    Private Shared m_TrackUpdateLock As New Object

    ''' <summary>
    ''' Copies the settings into fields and does nothing else; Start and every message handler read
    ''' these fields, and Start dereferences m_objThisEcr, so Init has to run first.
    ''' </summary>
    Public Sub Init(ByVal objEngine As cEposEngine, ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType,
                    ByVal iBillManagerPrinterNo As Integer, ByVal bOnlyShowTracksWithBillPrinted As Boolean, ByVal bReceiptAlwaysOn As Boolean, ByVal bShowClerks As Boolean,
                    ByVal bRecieptOn As Boolean, ByVal bShowTables As Boolean, ByVal bShowTabs As Boolean,
                    ByVal iCashMediaNo As Integer, ByVal iEFTMediaNo As Integer)
        m_szAppPath = szAppPath
        m_iCashMediaNo = iCashMediaNo
        m_iEFTMediaNo = iEFTMediaNo
        m_objEngine = objEngine
        m_bRecieptOn = bRecieptOn
        m_bShowClerks = bShowClerks
        m_bShowTables = bShowTables
        m_bShowTabs = bShowTabs
        m_eBillManagerClerkType = eBillManagerClerkType
        m_iBillManagerPrinterNo = iBillManagerPrinterNo
        m_bOnlyShowTracksWithBillPrinted = bOnlyShowTracksWithBillPrinted
        m_bReceiptAlwaysOn = bReceiptAlwaysOn
        m_objThisEcr = objThisEcr
    End Sub
    ''' <summary>
    ''' Creates the socket only on the first call and reuses it afterwards, then rebuilds the
    ''' connection string from the current interface record each time. An unparsable URL returns an
    ''' error result without touching the socket.
    ''' </summary>
    Public Function Start() As cWebSocket.cResult
        If (m_objWebSocket Is Nothing) Then
            m_objWebSocket = New cWebSocket("PaymentSence")
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Init New Web Socket")
        End If


        ' Interface settings (URL, API key, installer id, timeout) come from the stored record for
        ' this interface type.
        Dim objInterface As EposDatabase.cInterfaces.cPaymentSenseCloud = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePaymentSenseCloud)
        Dim objUri As Uri

        ' Parsing into a Uri only checks that the URL is well formed; a failure leaves objUri as
        ' Nothing, which sends Start down the "Invalid URL" branch at the end.
        Try
            objUri = New Uri(objInterface.URL)
        Catch ex As Exception
            objUri = Nothing
        End Try

        ' The same fixed value goes out as software-house-id and also stands in for installer-id
        ' whenever the stored InstallerId is blank or all spaces.
        Dim szSoftwareHouseID As String = "YOUR_SOFTWARE_HOUSE_ID"
        Dim szInstallerID As String = Trim(objInterface.InstallerId)
        If (szInstallerID.Length = 0) Then
            szInstallerID = szSoftwareHouseID
        End If

        If (objUri IsNot Nothing) Then
            ' Only the base URL is lowercased, and this happens before the scheme swap so that
            ' "HTTPS" or "HTTP" in any case is matched. The API key and installer id are appended
            ' later and keep their case. A base ending in "/Base" becomes
            ' ".../base/pat?token=<key>&api-version=v1&software-house-id=<id>&installer-id=<id>"
            ' with the scheme changed to wss.
            Dim szConnectionString As String = objInterface.URL.ToLower()
            If (szConnectionString.EndsWith("/") = False) Then szConnectionString &= "/"
            ' Both http and https map to wss, so a plain-http base still gets a secure socket; a
            ' URL that already uses another scheme passes through unchanged.
            szConnectionString = szConnectionString.Replace("https://", "wss://")
            szConnectionString = szConnectionString.Replace("http://", "wss://")
            szConnectionString &= "pat"
            szConnectionString &= "?token=" & objInterface.APIKey
            szConnectionString &= "&api-version=v1"
            szConnectionString &= "&software-house-id=" & szSoftwareHouseID
            szConnectionString &= "&installer-id=" & szInstallerID

            m_objWebSocket.ConnectionString = Trim(szConnectionString)
            m_objWebSocket.TimeOut = objInterface.TimeOut
            m_objWebSocket.KeepAlive = True


            ' On a failed connect nothing is written to the command file; only a success records
            ' the interface settings in this till's PosLink command file for the current business
            ' date.
            Dim objRes As cWebSocket.cResult = m_objWebSocket.Connect(m_szAppPath, m_eLogId)
            If (objRes.m_bError) Then
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Connect Result ERROR: " & objRes.m_szError)
            Else
                Dim objCommandFile As New EposDatabase.cPosLinkCommandFile(gblOptions.szAppPath, m_objThisEcr.EcrNo, m_objThisEcr.BusinessDate, EposDatabase.cPosLinkCommandFile.eNumPosLinkCommands.ePaymentSenseCloudInterface, m_objThisEcr, 0)
                objCommandFile.RecordPaymentSenseCloudInterface(objInterface)
                objCommandFile.Close()
                ' The logged URL is cut just before "?token=" so the API key is never written to
                ' the log; IndexOf always finds the marker because it was appended above.
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Connect Result OK URL: " & szConnectionString.Substring(0, szConnectionString.IndexOf("?token=")))
            End If
            Return objRes
        Else
            Dim objRes As New cWebSocket.cResult
            objRes.m_bError = True
            objRes.m_szError = "Invalid URL"
            Return objRes
        End If
    End Function
    ''' <summary>
    ''' Holds the receipt-on choice that ProcessPaySenseCloudBillResult passes to GetReceiptStatus
    ''' for each completed payment.
    ''' </summary>
    Public Property RecieptOn() As Boolean
        Get
            Return m_bRecieptOn
        End Get
        Set(ByVal value As Boolean)
            If (value <> m_bRecieptOn) Then
                m_bRecieptOn = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs whenever the socket reports closing, with or without an error, and always clears EFT
    ''' locks afterwards. This keeps a dropped connection from leaving tracks locked when the
    ''' terminal can no longer unlock them.
    ''' </summary>
    Private Sub m_objWebSocket_onClose(sender As Object, e As cWebSocket.WebSocketErrorArgs) Handles m_objWebSocket.onClose
        If (e.m_szError.Length > 0) Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket Closed Error: " & e.m_szError)
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket Closed OK")
        End If
        ReleaseTrackLocks()
    End Sub
    ''' <summary>
    ''' Clears EFTLockedByEcr on every locked row in the tracking table, whichever ECR number set
    ''' it, not only rows locked by this till.
    ''' </summary>
    Private Sub ReleaseTrackLocks()
        'This function is executed when the websocket is closed.
        'Just in case and posible EFT locked tracks need to be unlocked !!
        Dim objTrackMaster As New EposDatabase.cTrackingMaster

        objTrackMaster.Execute("UPDATE " & objTrackMaster.TableName & " SET EFTLockedByEcr=0 Where EFTLockedByEcr <> 0", True)
    End Sub
    ''' <summary>
    ''' Abort comes before Close and the field is then set to Nothing, so the next Start builds a
    ''' fresh socket and a late onMsg finds no socket to reply on.
    ''' </summary>
    Public Sub Close()
        If (m_objWebSocket IsNot Nothing) Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Close Web Socket")
            m_objWebSocket.Abort()
            m_objWebSocket.Close()
            m_objWebSocket = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Loads the transaction for a decoded table id: it finds the first tracking row with that
    ''' offset and track type (filtered by SQLPARAM), deserializes its track file and sets the
    ''' requested transaction position. It returns Nothing when the row is missing, the table fails
    ''' to open, or deserialization fails.
    ''' </summary>
    Private Function GetTransaction(ByVal objTrackInfo As cBillManager.cDecodeTableIDResult) As EposDatabase.cTransaction
        Dim objTrans As EposDatabase.cTransaction = Nothing

        ' The read happens inside the shared lock so it never overlaps the payment path, which
        ' rewrites the same track file under this lock.
        SyncLock m_TrackUpdateLock
            Dim objTrackMaster As New EposDatabase.cTrackingMaster

            If (objTrackMaster.Open("Select * From " & objTrackMaster.TableName & " Where Offset=" & CStr(objTrackInfo.m_lOffset) & " AND TrackType=" & CStr(objTrackInfo.m_eTrackType) & SQLPARAM &
                    " Order By Offset", False) = True) Then
                If (objTrackMaster.EOF = False) Then
                    Dim objTrackMasterRec As New EposDatabase.cTrackMasterRec

                    objTrackMasterRec.InitFromDatabase(objTrackMaster)
                    Dim szErrorMsg As String = String.Empty
                    objTrans = EposDatabase.cTransaction.Deserialize(objTrackMasterRec.GetTrackPath(m_szAppPath), False, szErrorMsg)
                End If
            End If
            objTrackMaster.Close()
        End SyncLock
        ' TransactionPos is set on the in-memory copy only; nothing is written back here.
        If (objTrans IsNot Nothing) Then
            objTrans.TransactionPos = objTrackInfo.m_iTransPos
        End If
        Return objTrans
    End Function
    ''' <summary>
    ''' Turns the terminal's tableId back into track type, offset and transaction position. All
    ''' digits gives a Bill track at position 0 ("12" becomes Bill 12/0). A CLK, TBL or TAB prefix
    ''' sets Clerk, Bill or Tab, and the rest is parsed as "offset" or "offset/pos" ("TAB7/2"
    ''' becomes Tab 7/2). Any other text is matched against clerk-track descriptions, falling back
    ''' to a Bill parse. Every path assigns a track type, so a caller's Nothing check can only fail
    ''' on a matched list item.
    ''' </summary>
    Public Function DecodePaymentSenseCloudTableID(ByVal szTableID As String) As cBillManager.cDecodeTableIDResult
        Dim objRes As New cBillManager.cDecodeTableIDResult

        If (EposDatabase.cUtilities.AllNumbers(szTableID) = True) Then
            objRes.m_iTransPos = 0
            objRes.m_eTrackType = EposDatabase.cTransaction.eTrackType.Bill
            objRes.m_lOffset = EposDatabase.cUtilities.StringToLong(szTableID)
        Else
            Dim bFound As Boolean = False
            '*** Early version of interface might send things like CLK123 so strip of the clk !! ***
            If (szTableID.ToUpper.StartsWith("CLK") = True) Then
                objRes.m_eTrackType = EposDatabase.cTransaction.eTrackType.Clerk
                szTableID = Mid(szTableID, 4)
                bFound = True
            End If
            If (szTableID.ToUpper.StartsWith("TBL") = True) Then
                objRes.m_eTrackType = EposDatabase.cTransaction.eTrackType.Bill
                szTableID = Mid(szTableID, 4)
                bFound = True
            End If
            If (szTableID.ToUpper.StartsWith("TAB") = True) Then
                objRes.m_eTrackType = EposDatabase.cTransaction.eTrackType.Tab
                szTableID = Mid(szTableID, 4)
                bFound = True
            End If
            If (bFound = False) Then
                ' Waiter 0 turns off clerk filtering and the Clerk filter limits the query to
                ' clerk tracks; this list only has entries when m_bShowClerks is on, because
                ' GetPaymentSenseCloudAvailableTracks drops clerk tracks otherwise.
                Dim objList As ArrayList = GetPaymentSenseCloudAvailableTracks(0, EposDatabase.cTransaction.eTrackType.Clerk)

                If (objList.Count > 0) Then
                    For Each objItem As cPaymentSenseCloudBillItem In objList
                        If (objItem.PaySenseLines.Count > 0) Then
                            For Each objPayItem As cPaymentSenseCloudBillItem.PaymentSenseItem In objItem.PaySenseLines
                                ' The match is an exact, case-sensitive comparison with the
                                ' descriptions that tablelistrequest sent to the terminal.
                                If (objPayItem.m_szDesc = szTableID) Then
                                    objRes.m_eTrackType = objPayItem.m_eTrackType
                                    objRes.m_lOffset = objPayItem.m_lOffset
                                    objRes.m_iTransPos = objPayItem.m_iTransPos
                                    bFound = True
                                    ' Returns at the first match, so if two descriptions were
                                    ' equal the earlier track in offset order would win; the list
                                    ' builder drops duplicate clerk descriptions to prevent that.
                                    Return objRes
                                End If
                            Next
                        End If
                    Next
                End If
                If (bFound = False) Then objRes.m_eTrackType = EposDatabase.cTransaction.eTrackType.Bill
                ' The offset is still unset at this point because no branch above assigned it, so
                ' this parse always runs for unmatched text.
                If (objRes.m_lOffset = 0) Then
                    '*** Two versions of table refs, the first has the track info added. eg BILLREF/[trackPOS]  OR Just the Bill Ref ***
                    If (szTableID.IndexOf("/") > -1) Then
                        Dim arrInfo() As String = szTableID.Split({"/"c})
                        ' Text with more than one "/" (for example "5/1/2") fails the two-part
                        ' test and leaves offset and position unset.
                        If (arrInfo.Length = 2) Then
                            'This is new version offset is sent with the trackoffset added
                            objRes.m_lOffset = EposDatabase.cUtilities.StringToLong(arrInfo(0))
                            objRes.m_iTransPos = EposDatabase.cUtilities.StringToLong(arrInfo(1))
                        End If
                    Else
                        objRes.m_iTransPos = 0
                        objRes.m_lOffset = EposDatabase.cUtilities.StringToLong(szTableID)
                    End If
                End If
            Else
                ' Same offset or offset/position parse as the unmatched branch, applied to the
                ' text left after the prefix was removed; "CLK4" gives Clerk offset 4 at position
                ' 0.
                If (szTableID.IndexOf("/") > -1) Then
                    Dim arrInfo() As String = szTableID.Split({"/"c})
                    If (arrInfo.Length = 2) Then
                        'This is new version offset is sent with the trackoffset added
                        objRes.m_lOffset = EposDatabase.cUtilities.StringToLong(arrInfo(0))
                        objRes.m_iTransPos = EposDatabase.cUtilities.StringToLong(arrInfo(1))
                    End If
                Else
                    objRes.m_iTransPos = 0
                    objRes.m_lOffset = EposDatabase.cUtilities.StringToLong(szTableID)
                End If
            End If
        End If
        Return objRes
    End Function
    ''' <summary>
    ''' Builds the JSON-RPC reply for a receipt request into szJSON, which is passed ByRef so onMsg
    ''' can send it. The reply is
    ''' {"jsonrpc":"2.0","result":{"receiptLines":[{"value":"&lt;line&gt;","type":"TEXT"},...]},"id":&lt;id&gt;}.
    ''' If the track cannot be loaded or no print document comes back, result is an empty object and
    ''' the id is still echoed.
    ''' </summary>
    Private Sub PerformReceiptJob(ByRef szJSON As String, ByVal szTableID As String, ByVal lID As Long)
        Dim objRes As cBillManager.cDecodeTableIDResult = DecodePaymentSenseCloudTableID(szTableID)
        Dim objTrans As EposDatabase.cTransaction

        ' szJSON is cleared first, so any text the caller had already put in the reply is
        ' discarded.
        szJSON = String.Empty
        szJSON &= "{"
        szJSON &= """jsonrpc"": ""2.0"","
        szJSON &= """result"": {"
        objTrans = GetTransaction(objRes)
        Dim objPrintRes As cPrinting.cPrintResult = Nothing
        If (objTrans IsNot Nothing) Then
            Dim objClerk As EposDatabase.cClerkRec = objTrans.LastActiveClerk
            ' The bill is rendered through the normal bill printing path for the bill-manager
            ' printer, with the transaction's last active clerk, so the terminal receipt matches
            ' the till's own bill layout.
            objPrintRes = cPrinting.PrintBill(Nothing, objTrans, 1, False, objClerk, True, cPrinting.eStubPrintOptions.eNone, False, m_iBillManagerPrinterNo, 0, Nothing, True, False, m_objThisEcr, cPrinting.eNumSendType.ePrinter,
                                                                        m_bInternetOK, Nothing, Nothing, Nothing, True, True)
        End If
        If (objPrintRes IsNot Nothing) Then
            If (objPrintRes.PrintDocument IsNot Nothing) Then
                ' The document is rendered as text for a fixed printer model and split on line
                ' feeds, so each printed line becomes one receiptLines entry.
                Dim szArray() As String = objPrintRes.PrintDocument.PrintText(Nothing, EposDatabase.cPrinters.eNumPrinterModels.ePC436, False, cPrintDocument.eFormatLineEndMarker.eCr).Split(vbLf)
                szJSON &= """receiptLines"": ["
                Dim objString As New StringBuilder
                For Each szLine As String In szArray
                    If (objString.Length > 0) Then
                        objString.Append(",")
                    End If
                    ' The character with code 128 is removed from each line before it is escaped
                    ' and put into the JSON string.
                    szLine = szLine.Replace(Chr(128), "")

                    EposDatabase.cUtilities.FixJsonChars(szLine)
                    objString.Append("{")
                    objString.Append("""value"": """ & szLine & """,")
                    objString.Append("""type"": ""TEXT""")
                    objString.Append("}")
                Next
                szJSON &= objString.ToString
                szJSON &= "]"
            End If
        End If
        szJSON &= "},"
        szJSON &= """id"": " & CStr(lID)
        szJSON &= "}"

    End Sub
    ''' <summary>
    ''' Prices the transaction as the engine would at subtotal: old subtotal adjustment lines are
    ''' cleared, PrepareSubTotal is run for the chosen clerk, and TotalToPay is read. The
    ''' adjustments are removed again only when asked. The transaction object is changed in place
    ''' and nothing is saved to disk here.
    ''' </summary>
    Public Function PrepSubTotal(ByRef objTrans As EposDatabase.cTransaction, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal bRemoveAjustmentsAfterApply As Boolean) As Decimal
        Dim e As New PosLinkKeyEventArgs
        Dim objClerk As EposDatabase.cClerkRec = GetClerkForTrans(objTrans, objTrackRec, m_eLogId)
        Dim objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrency)

        ' Existing adjustments are removed first so running PrepareSubTotal again does not stack a
        ' second set of adjustments on the total.
        objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, m_eLogId, Nothing, objCurrencySettings.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)

        m_objEngine.PrepareSubTotal(Nothing, m_szAppPath, False, objTrans, objClerk, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, e, True, False, True, True, m_eLogId)

        Dim cCur As Decimal = objTrans.TotalToPay(False)

        ' LockTrack and the payment path both pass False, so the adjustments stay on the in-memory
        ' transaction that the quoted amount and the later media lines are based on.
        If (bRemoveAjustmentsAfterApply = True) Then
            objTrans.RemoveSubTotalAdjustmentLines(m_szAppPath, m_eLogId, Nothing, objCurrencySettings.CurrencySymbolFormatted, objClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)
        End If
        Return cCur
    End Function
    ''' <summary>
    ''' Validates one track for card payment and, if it passes, records iEftNo in its EFTLockedByEcr
    ''' column, returning the amount due. It fails if the track is missing, is EFT-locked or open on
    ''' an ECR, cannot be deserialized, is not a valid EFT track, or has no positive amount. When
    ''' both locks are set, the OnEcr message wins because it is assigned last. It does not take
    ''' m_TrackUpdateLock.
    ''' </summary>
    Private Function LockTrack(ByVal objTrackInfo As cBillManager.cDecodeTableIDResult, ByVal iEftNo As Integer) As cLockTrackResult
        Dim objRes As New cLockTrackResult
        Dim objTrackMaster As New EposDatabase.cTrackingMaster
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In LockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & objTrackInfo.m_eTrackType & " TransPOS: " & objTrackInfo.m_iTransPos)
        If (objTrackMaster.Open("Select * From " & objTrackMaster.TableName & " Where Offset=" & CStr(objTrackInfo.m_lOffset) & " AND TrackType=" & CStr(objTrackInfo.m_eTrackType) & SQLPARAM &
                " Order By Offset", False) = True) Then
            If (objTrackMaster.EOF = False) Then
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In LockTrack RecordID: " & objTrackMaster.LongValue("ID"))

                objRes.m_objTrackRec = New EposDatabase.cTrackMasterRec
                objRes.m_objTrackRec.InitFromDatabase(objTrackMaster)
                ' Any non-zero lock blocks the request, including a lock held by this same till,
                ' so a repeated lock request for a track is refused until it is unlocked.
                If (objRes.m_objTrackRec.m_iEFTLockedByECR > 0) Then
                    objRes.m_bError = True
                    objRes.m_szError = "Track Locked On EFT: " & objRes.m_objTrackRec.m_iEFTLockedByECR
                End If
                If (objRes.m_objTrackRec.m_iOnEcr > 0) Then
                    objRes.m_bError = True
                    objRes.m_szError = "Track Locked On Ecr: " & objRes.m_objTrackRec.m_iOnEcr
                End If
                If (objRes.m_bError = False) Then
                    Dim szTrackPath As String = objRes.m_objTrackRec.GetTrackPath(m_szAppPath)

                    Dim szErrorMsg As String = String.Empty
                    Dim objTrans As EposDatabase.cTransaction = EposDatabase.cTransaction.Deserialize(szTrackPath, False, szErrorMsg)

                    If (objTrans IsNot Nothing) Then
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "LockTrack Using FileName: " & szTrackPath)

                        ' The amount is read once without a subtotal only to reject zero or
                        ' negative totals, then read again after PrepSubTotal; for example a 20.00
                        ' bill with a 10% adjustment would be quoted as 22.00. The adjusted
                        ' transaction is not stored back to the track file.
                        If (objTrans.ValidEFTTrack(True) = True) Then
                            objTrans.TransactionPos = objTrackInfo.m_iTransPos
                            objRes.m_dAmount = CDbl(objTrans.TotalToPay(False))
                            If (objRes.m_dAmount > 0) Then
                                PrepSubTotal(objTrans, objRes.m_objTrackRec, False)
                                objRes.m_dAmount = CDbl(objTrans.TotalToPay(False))
                            Else
                                objRes.m_bError = True
                                objRes.m_szError = "Track Amount Zero"
                            End If
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In LockTrack Track Not Valid")
                            objRes.m_bError = True
                            objRes.m_szError = "Track Not Allowed"
                        End If
                    Else
                        objRes.m_bError = True
                        objRes.m_szError = "Failed To Deserialize Track"
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "DeSerial Error: " & szErrorMsg)
                    End If
                End If
                If (objRes.m_bError = False) Then
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "LockTrack Setting EFTLockedByEcr To ECR: " & iEftNo)
                    ' The lock is written through the same open recordset row that was just
                    ' checked, and a failed Update turns the whole call into an error even though
                    ' all the checks passed.
                    objTrackMaster.Edit()
                    objTrackMaster.SetFields("EFTLockedByEcr", iEftNo)
                    If (objTrackMaster.Update() = False) Then
                        objRes.m_bError = True
                        objRes.m_szError = "Failed To Update TrackMaster"
                    End If
                End If
            Else
                objRes.m_bError = True
                objRes.m_szError = "Track Not Found"
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = "Failed To Open Tracking Table"
        End If
        objTrackMaster.Close()
        ' Each outcome writes a closing log line with the same identifiers as the opening one, so
        ' lock attempts can be paired in the log.
        If (objRes.m_bError = True) Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out LockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & objTrackInfo.m_eTrackType & " ** ERROR: " & objRes.m_szError & " **")
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out LockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & objTrackInfo.m_eTrackType & " OK")
        End If
        Return objRes
    End Function
    ''' <summary>
    ''' Handles every frame from the service. It reads the common JSON-RPC fields, dispatches on the
    ''' method name, and then sends the reply if one was built; only table lists, lock answers and
    ''' receipts produce a reply. Frames without a method are treated as error responses, and three
    ''' error codes request a reconnect. Any exception is logged and swallowed, so a failing request
    ''' gets no reply.
    ''' </summary>
    Private Sub m_objWebSocket_onMsg(sender As Object, e As cWebSocket.WebStocketEventArgs) Handles m_objWebSocket.onMsg
        Try
            Dim bReconnect As Boolean = False
            Dim objInfo As EposDatabase.cSimpleJSONRead = e.m_objReader

            If (objInfo IsNot Nothing) Then
                ' All parameters are read up front whatever the method, and only the ones the
                ' chosen case needs are used.
                Dim szMethod As String = objInfo.GetString("method")
                Dim szCurrency As String = objInfo.GetString("params.currency")
                Dim szTableID As String = objInfo.GetString("params.tableId")
                Dim iTimeOut As Integer = objInfo.GetInteger("params.timeout")
                Dim lWaiterID As Long = objInfo.GetLong("params.waiterId")
                Dim lID As Long = objInfo.GetLong("id")
                Dim szReply As String = String.Empty
                Dim szTID As String = objInfo.GetString("params.tid")
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket Msg: " & e.m_szData & " Error: " & e.m_bFromError & " Tid: " & szTID & " Method: " & szMethod & " tableid: " & szTableID)

                ' Method names are compared in lower case, so the service's camel-case names such
                ' as tableLockRequest match these cases; unknown methods produce no reply.
                If (szMethod.Length > 0) Then
                    Select Case szMethod.ToLower
                        ' Turns a terminal report into a report view and saves it to the print
                        ' spooler as an EFT report; no reply is sent. An empty or missing line
                        ' array leaves nothing spooled.
                        Case "reportresponse"
                            Dim objEftReport As New cPaymentSenseRequests.cDoReportResult
                            objEftReport.DecodeJSON("params.", e.m_objReader)

                            If (objEftReport.m_arrReportLines IsNot Nothing) Then
                                If (objEftReport.m_arrReportLines.Length > 0) Then
                                    Dim objView As New CustomControl.ReportView
                                    Dim szNoHardwareFont As String = EposDatabase.cGlobalOptions.GetOption.m_ReportFontName
                                    Dim szTitle As String = "Payment Sense Report"

                                    objView.ClearReport()
                                    Dim sHdr(0) As String
                                    Dim objBoldColInfo As CustomControl.ReportViewCol
                                    Dim sLine() As String
                                    Dim bUnderline() As Boolean
                                    ' The width of this sample string, measured in the regular
                                    ' font, is used as the single column width for every report
                                    ' line.
                                    Dim fCharWidth As Single = objView.GetCharWidth("XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", -1, FontStyle.Regular)

                                    sHdr(0) = szTitle
                                    objBoldColInfo = New CustomControl.ReportViewCol(0, 400, StringAlignment.Near, 10, szNoHardwareFont)
                                    ' The title column is wider and uses a larger bold font, so
                                    ' column 1 is redefined at the start of each body line type
                                    ' below.
                                    objView.ColInfo(1, objBoldColInfo)
                                    objView.AddLine(sHdr, String.Empty, 10, FontStyle.Bold, Color.Black, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormalLine, False)

                                    For Each objNewLine As cPaymentSenseRequests.cReceiptLine In objEftReport.m_arrReportLines
                                        ' Only TEXT, LINE_SEPARATOR_DOUBLE and TICKET_FEED lines
                                        ' are rendered; any other line type is skipped without a
                                        ' log entry.
                                        Select Case (objNewLine.m_szType)
                                            Case "TEXT"
                                                ReDim sLine(0)
                                                sLine(0) = objNewLine.m_szValue
                                                objView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szNoHardwareFont))
                                                objView.AddLine(sLine, CustomControl.ReportViewLine.enumPrinterLineTypes.ePlainTextLine)
                                            Case "LINE_SEPARATOR_DOUBLE"
                                                ReDim bUnderline(0)
                                                bUnderline(0) = True
                                                objView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szNoHardwareFont))
                                                objView.AddUnderLine(bUnderline, szNoHardwareFont, 8, FontStyle.Bold, True)
                                            Case "TICKET_FEED"
                                                ReDim sLine(0)
                                                sLine(0) = String.Empty
                                                objView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szNoHardwareFont))
                                                objView.AddLine(sLine, CustomControl.ReportViewLine.enumPrinterLineTypes.ePlainTextLine)
                                        End Select
                                    Next

                                    Dim objPrintDoc As New cPrintDocument
                                    cPrinting.CreatePrintDoc(objPrintDoc, objView, Nothing)
                                    ' The spooler entry is tagged with the report type sent by the
                                    ' terminal.
                                    objPrintDoc.SaveToSpooler(m_szAppPath, m_objThisEcr, cPrintDocument.eSpooledReportType.eEFTReport, objEftReport.m_szReportType, Nothing)

                                    objView.Dispose()
                                    objView = Nothing
                                    ' Jumping to the send section with szReply still empty means
                                    ' nothing is sent back for a report.
                                    GoTo EndProcessing
                                End If
                            End If
                        ' Unlock is called with ECR 0, so the lock is cleared whatever till set
                        ' it; no reply is sent for this notification.
                        Case "tableunlocknotification"
                            Dim objTableInfo As cBillManager.cDecodeTableIDResult = DecodePaymentSenseCloudTableID(szTableID)

                            If (objTableInfo.m_eTrackType <> EposDatabase.cTransaction.eTrackType.Nothing) Then
                                UnLockTrack(objTableInfo, 0)
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Did not find track to unlock maybe it was finalised ? ID: " & szTableID)
                            End If
                        ' Lists the descriptions of payable tracks, filtered by the waiter's
                        ' sign-on code when one is given. The reply looks like
                        ' {"jsonrpc":"2.0","result":{"tables":[ "T1", "T2"
                        ' ],"currency":"GBP"},"id":5}; with no tracks the array is empty and the
                        ' currency is always GBP.
                        Case "tablelistrequest"
                            Dim objList As ArrayList = GetPaymentSenseCloudAvailableTracks(lWaiterID, EposDatabase.cTransaction.eTrackType.Nothing)

                            szReply &= "{"
                            szReply &= """jsonrpc"": ""2.0"","
                            szReply &= """result"": {"
                            szReply &= """tables"": [ "
                            If (objList.Count > 0) Then
                                Dim objStringBuilder As New StringBuilder

                                ' Every PaySenseLines entry of every listed item becomes one table
                                ' name, so one track can offer several names; these are the
                                ' strings the terminal later sends back as tableId.
                                For Each objItem As cPaymentSenseCloudBillItem In objList
                                    If (objItem.PaySenseLines.Count > 0) Then
                                        For Each objTable As cPaymentSenseCloudBillItem.PaymentSenseItem In objItem.PaySenseLines
                                            If (objStringBuilder.Length > 0) Then
                                                objStringBuilder.Append(", ")
                                            End If
                                            objStringBuilder.Append("""" & objTable.m_szDesc & """")
                                        Next
                                    End If
                                Next
                                szReply &= objStringBuilder.ToString
                            End If
                            szReply &= " ],"
                            szReply &= """currency"": ""GBP"""
                            szReply &= "},"
                            szReply &= """id"": " & CStr(lID)
                            szReply &= "}"
                        ' Decodes the table id, locks the track for this till's ECR number and
                        ' answers confirmed true with the amount in pence. Any failure, including
                        ' a track that cannot be decoded, answers confirmed false with amount 0 so
                        ' the terminal does not take payment.
                        Case "tablelockrequest"
                            Dim objTableInfo As cBillManager.cDecodeTableIDResult = DecodePaymentSenseCloudTableID(szTableID)

                            If (objTableInfo.m_eTrackType <> EposDatabase.cTransaction.eTrackType.Nothing) Then
                                Dim objRes As cLockTrackResult = LockTrack(objTableInfo, m_objThisEcr.EcrNo)

                                If (objRes.m_bError = False) Then
                                    ' CLng rounds to the nearest whole pence with ties going to
                                    ' even, so 12.50 becomes 1250 and an exact 0.125 becomes 12.
                                    Dim lPence As Long = CLng(objRes.m_dAmount * 100)
                                    szReply &= "{"
                                    szReply &= """jsonrpc"": ""2.0"","
                                    szReply &= """result"": {"
                                    szReply &= """confirmed"": true,"
                                    szReply &= """amount"": " & CStr(lPence) & ","
                                    szReply &= """currency"": ""GBP"""
                                    szReply &= "},"
                                    szReply &= """id"": " & CStr(lID)
                                    szReply &= "}"
                                Else
                                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "failed to lock track ID: " & szTableID & " Error: " & objRes.m_szError)
                                    szReply &= "{"
                                    szReply &= """jsonrpc"": ""2.0"","
                                    szReply &= """result"": {"
                                    szReply &= """confirmed"": false,"
                                    szReply &= """amount"": 0,"
                                    szReply &= """currency"": ""GBP"""
                                    szReply &= "},"
                                    szReply &= """id"": " & CStr(lID)
                                    szReply &= "}"
                                End If
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Did not find track to lock for ID: " & szTableID)
                                szReply &= "{"
                                szReply &= """jsonrpc"": ""2.0"","
                                szReply &= """result"": {"
                                szReply &= """confirmed"": false,"
                                szReply &= """amount"": 0,"
                                szReply &= """currency"": ""GBP"""
                                szReply &= "},"
                                szReply &= """id"": " & CStr(lID)
                                szReply &= "}"
                            End If
                        ' The final receipt and the interim receipt request both get the same
                        ' bill-text reply.
                        Case "finalposreceiptrequest"
                            PerformReceiptJob(szReply, szTableID, lID)
                        Case "posreceiptrequest"
                            PerformReceiptJob(szReply, szTableID, lID)
                        ' Applies a completed terminal transaction to the track and then releases
                        ' its lock; no reply is sent, and the result object is not used here.
                        Case "transactionresponse"
                            Dim objTableInfo As cBillManager.cDecodeTableIDResult = DecodePaymentSenseCloudTableID(szTableID)
                            Dim objRes As New cPaySenseCloudEFTResult

                            objRes.DecodeJSON(e.m_objReader)

                            ProcessPaySenseCloudBillResult(objRes, objTableInfo)
                    End Select
                Else
                    ' No method means the frame is treated as a JSON-RPC error. Code 0 is ignored
                    ' without a log entry, codes -32076, -32074 and -32073 ask the socket to
                    ' reconnect, and any other code is only logged.
                    Dim szErrorMessage As String = objInfo.GetString("error.message")
                    Dim lErrorCode As Long = objInfo.GetLong("error.code")
                    Select Case lErrorCode
                        Case 0

                        Case -32076
                            bReconnect = True
                        Case -32074
                            bReconnect = True
                        Case -32073
                            bReconnect = True
                        Case Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "** Error Message CODE: " & lErrorCode.ToString & " Not Handled **")

                    End Select
                End If
' Reached by normal flow and by the report branch's GoTo; a reply is sent only when one was built,
' and the reconnect request comes after the send.
EndProcessing:
                If (szReply.Length > 0) Then
                    If (m_objWebSocket IsNot Nothing) Then
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket Send : " & szReply)
                        Dim objSendRes As cWebSocket.cSocketRequest = m_objWebSocket.SendMessage(szReply)
                        If (objSendRes.m_bError = True) Then
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket Send Error : " & objSendRes.ResponseMsg)
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket Send OK")
                        End If
                    Else
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket No Socket To Send on")
                    End If
                End If
                If (bReconnect = True) Then
                    If (m_objWebSocket IsNot Nothing) Then m_objWebSocket.SetForceReconnect(True, "m_objWebSocket.onMsg")
                End If
            Else
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket No Reader For Message " & e.m_szData)
            End If
        Catch ex As Exception
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket onMsg Exception ex: " & ex.Message)
        End Try
    End Sub

    Private Sub m_objWebSocket_onOpen(sender As Object, e As cWebSocket.WebSocketErrorArgs) Handles m_objWebSocket.onOpen
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "WebSocket Opened")
    End Sub
    ''' <summary>
    ''' Builds the list of tracks the terminal may offer, as cPaymentSenseCloudBillItem objects in
    ''' offset order. Each track must deserialize, pass ValidEFTTrack, and match the waiter if one
    ''' is given; its type must be switched on by the show flags. Clerk descriptions already listed
    ''' are dropped. An unknown waiter code makes every track fail the clerk check, so the list
    ''' comes back empty.
    ''' </summary>
    Private Function GetPaymentSenseCloudAvailableTracks(ByVal lWaiterId As Long, ByVal eFilterType As EposDatabase.cTransaction.eTrackType) As ArrayList
        Dim objTrackMaster As New EposDatabase.cTrackingMaster
        Dim objAvailableTracks As New ArrayList
        Dim objTrans As EposDatabase.cTransaction

        Dim bAddTrack As Boolean = False
        Dim objBillItem As cPaymentSenseCloudBillItem

        Dim lClerkID As Long = 0
        Dim objClerkRec As EposDatabase.cClerkRec
        Dim hTableList As New Hashtable

        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In GetPaymentSenseCloudAvailableTracks OnlyShowTracksWithBillPrinted: " & m_bOnlyShowTracksWithBillPrinted & " ShowClerks: " & m_bShowClerks & " ShowTables: " & m_bShowTables & " ShowTabs: " & m_bShowTabs & " WaiterID: " & lWaiterId)
        ' A waiter id is a sign-on code, not a clerk id, so it is looked up to get the ClerkID
        ' that tracks are compared against.
        If (lWaiterId > 0) Then
            objClerkRec = New EposDatabase.cClerk().FindClerkBySignOnCode(lWaiterId)
            If (objClerkRec IsNot Nothing) Then
                lClerkID = objClerkRec.ClerkID
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Filter Using Clerk ID: " & CStr(lClerkID))
            Else
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Filter Error Failed to find Clerk For PIN: " & CStr(lWaiterId))
            End If
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "No Waiter ID Entered")
        End If
        Dim szSQL As String = "Select * From " & objTrackMaster.TableName
        ' With a type filter the query does not exclude tracks open on an ECR or EFT-locked, so
        ' name lookups still find locked tracks; the unfiltered list for the terminal leaves both
        ' out.
        If (eFilterType <> EposDatabase.cTransaction.eTrackType.Nothing) Then
            szSQL &= " WHERE TrackType=" & CStr(eFilterType) & SQLPARAM
        Else
            szSQL &= " WHERE OnEcr=0 AND EFTLockedByEcr=0 AND IsBackup=0 And Training=0 AND Engineer=0 AND SaleSuspend=0"
        End If

        If (objTrackMaster.Open(szSQL & " Order By Offset", False) = True) Then
            While (objTrackMaster.EOF = False)
                Dim objTrackMasterRec As New EposDatabase.cTrackMasterRec

                objTrackMasterRec.InitFromDatabase(objTrackMaster)
                objBillItem = New cPaymentSenseCloudBillItem
                objBillItem.AddTrack(objTrackMaster)

                Dim bIgnoreTrack As Boolean = False
                ' The flag bIgnoreTrack set to True is what lets a track through to the checks
                ' below; when the bill-printed filter is on, only tracks with a printed time after
                ' year 1900 get that far.
                If (m_bOnlyShowTracksWithBillPrinted = True) Then
                    If (objBillItem.TimeBillPrinted.Year > 1900) Then
                        bIgnoreTrack = True
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Ignore Track " & objTrackMasterRec.TrackDescription & " As Bill Printed Time is: " & EposDatabase.cUtilities.MakeDateTimeString(objBillItem.TimeBillPrinted))
                    End If
                Else
                    bIgnoreTrack = True
                End If
                If (bIgnoreTrack = True) Then
                    Dim szTrackPath As String = objBillItem.TrackRec.GetTrackPath(m_szAppPath)

                    objTrans = EposDatabase.cTransaction.Deserialize(szTrackPath, False, Nothing)
                    If (objTrans IsNot Nothing) Then
                        If (objTrans.ValidEFTTrack(True) = True) Then
                            Dim bOK As Boolean = True
                            ' Clerk tracks match when their offset equals the clerk id. Other
                            ' tracks match on LastStoredClerk, and a track with no stored clerk is
                            ' excluded whenever a waiter is given.
                            If (lWaiterId > 0) Then
                                If (lClerkID > 0) Then
                                    If (objTrans.TrackType = EposDatabase.cTransaction.eTrackType.Clerk) Then
                                        If (objTrans.Offset <> lClerkID) Then
                                            bOK = False
                                        End If
                                    Else
                                        If (objTrans.LastStoredClerk > 0) Then
                                            If (lClerkID <> objTrans.LastStoredClerk) Then
                                                bOK = False
                                            End If
                                        Else
                                            bOK = False
                                        End If
                                    End If
                                Else
                                    bOK = False
                                End If
                            End If
                            If (bOK = True) Then
                                objBillItem.AddTrans(objTrans, 0)
                                bAddTrack = False
                                ' Clerk tracks need ShowClerks and must not be engineer tracks,
                                ' table bills need ShowTables and tabs need ShowTabs; a track
                                ' whose type has no flag on is dropped.
                                If ((m_bShowClerks = True) AndAlso (objBillItem.TrackRec.m_Type = EposDatabase.cTransaction.eTrackType.Clerk) AndAlso (objBillItem.TrackRec.IsEngineerTrack = False)) Then bAddTrack = True
                                If ((m_bShowTables = True) AndAlso (objBillItem.TrackRec.m_Type = EposDatabase.cTransaction.eTrackType.Bill)) Then bAddTrack = True
                                If ((m_bShowTabs = True) AndAlso (objBillItem.TrackRec.m_Type = EposDatabase.cTransaction.eTrackType.Tab)) Then bAddTrack = True
                                If (bAddTrack = True) Then
                                    ' Zero or negative balances are dropped only for the
                                    ' unfiltered terminal list, so name lookups through
                                    ' DecodePaymentSenseCloudTableID still find clerk tracks with
                                    ' nothing to pay.
                                    If (eFilterType = EposDatabase.cTransaction.eTrackType.Nothing) Then
                                        If (objTrans.TotalToPay() <= 0) Then
                                            bAddTrack = False
                                        End If
                                    End If
                                End If

                                ' Clerk-track descriptions are checked for duplicates so each name
                                ' sent to the terminal decodes to one track. When any name of an
                                ' item is already taken the whole item is dropped, although its
                                ' earlier names stay recorded.
                                If ((bAddTrack = True) AndAlso (objTrans.TrackType = EposDatabase.cTransaction.eTrackType.Clerk)) Then
                                    For Each objPaySense As cPaymentSenseCloudBillItem.PaymentSenseItem In objBillItem.PaySenseLines
                                        If (hTableList.ContainsKey(objPaySense.m_szDesc) = False) Then
                                            hTableList.Add(objPaySense.m_szDesc, objPaySense.m_szDesc)
                                        Else
                                            bAddTrack = False
                                        End If
                                    Next
                                End If

                                If (bAddTrack = True) Then
                                    objAvailableTracks.Add(objBillItem)
                                End If
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Ignore Track " & objTrackMasterRec.TrackDescription & " Clerk Not OK LastStoredClerk: " & objTrans.LastStoredClerk & " Track: " & objTrans.TrackDescription & " Bill: " & objTrans.BillNo)
                            End If
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Ignore Track " & objTrackMasterRec.TrackDescription)
                        End If
                    Else
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " DoGetBillList Failed to deserialize in " & "GETBILLLIST " & objBillItem.TrackRec.GetTrackPath(m_szAppPath))
                    End If
                End If
                objTrackMaster.MoveNext()
            End While
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " Failed to Open Tracking Table: " & objTrackMaster.GetLastError.Description)
        End If
        objTrackMaster.Close()
        Return objAvailableTracks
    End Function
    ''' <summary>
    ''' Applies a finished terminal result to the track under the shared lock. Each payment is
    ''' mapped to cash or card media and subtotalled if needed; cashback and gratuity are added,
    ''' media may be swapped by card scheme, and the payment is added and finalised through the
    ''' engine. A bill still owing is stored back to its track file, and in every case except a
    ''' missing track or failed load the EFT lock is cleared afterwards.
    ''' </summary>
    Private Function ProcessPaySenseCloudBillResult(ByVal objPaySenseRes As cPaySenseCloudEFTResult, ByVal objTrackInfo As cBillManager.cDecodeTableIDResult) As cProcessPaymentSenseCloudBillResult
        Dim objProcessRes As New cProcessPaymentSenseCloudBillResult
        Dim e As New PosLinkKeyEventArgs

        objProcessRes.m_szReceiptText = String.Empty
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ProcessPaySenseBillResult TID: " & objPaySenseRes.TerminalId & " Val: " & objPaySenseRes.TotalVal)
        ' A result with no payments array skips all track work and goes straight to unlocking.
        If (objPaySenseRes.m_arrPayments IsNot Nothing) Then
            SyncLock m_TrackUpdateLock
                Dim objTrackMaster As New EposDatabase.cTrackingMaster
                Dim objTrackMasterRec As EposDatabase.cTrackMasterRec = Nothing
                Dim objTrans As EposDatabase.cTransaction
                Dim objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrency)
                Dim iSessionNo As Integer = m_objEngine.GetCurrentSession
                If (objTrackMaster.Open("Select * From " & objTrackMaster.TableName & " Where Offset=" & CStr(objTrackInfo.m_lOffset) & " AND TrackType=" & CStr(objTrackInfo.m_eTrackType) & SQLPARAM & " Order By Offset", False) = True) Then
                    If (objTrackMaster.EOF = False) Then
                        objTrackMasterRec = New EposDatabase.cTrackMasterRec
                        objTrackMasterRec.InitFromDatabase(objTrackMaster)
                        Dim szErrorMsg As String = String.Empty
                        objTrans = EposDatabase.cTransaction.Deserialize(objTrackMasterRec.GetTrackPath(m_szAppPath), False, szErrorMsg)
                        If (objTrans IsNot Nothing) Then
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ProcessPaySenseBillResult BILLRESULT On Ecr: " & objTrackMasterRec.m_iOnEcr & " On EFTLockedByECR: " & objTrackMasterRec.m_iEFTLockedByECR & " BillNo: " & objTrackMasterRec.m_lBillNo & " Desc: " & objTrans.TrackDescription)
                            ' Processing continues even when the track is not EFT-locked; the
                            ' payment has already been taken, so it is still applied and the
                            ' condition is only logged.
                            If (objTrackMasterRec.m_iEFTLockedByECR <= 0) Then
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ProcessPaySenseBillResult *** WARNING TRACK NOT LOCKED THEY COULD HAVE EFT UNLOCKED !! ***")
                            End If
                            '*** We need to do this to grab the ECR to distinguish tills on same EFT ***
                            Dim lEcrLocation As Long = objTrans.GetLastEcrLocationUsed(m_objThisEcr)
                            If (objTrans.RefundFlags.IsRefund = True) Then
                                objProcessRes.m_objResultRec.TransactionType = cOciusBRecord.eTransactionType.eRefund
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " ProcessPaySenseBillResult BILLRESULT Set TransType To REFUND")
                            End If

                            '*** Set the trans position ***
                            objTrans.TransactionPos = objTrackInfo.m_iTransPos

                            ' The receipt decision is made once per result and reused for every
                            ' payment's ProcessMediaFinal call.
                            Dim objReceiptStatus As cBillManager.BillManagerReceiptOption = cBillManager.GetReceiptStatus(m_szAppPath, objTrans, m_bReceiptAlwaysOn, m_bRecieptOn, m_iBillManagerPrinterNo)
                            If (objPaySenseRes.m_arrPayments IsNot Nothing) Then
                                Dim objOwnerClerk As EposDatabase.cClerkRec = GetClerkForTrans(objTrans, objTrackMasterRec, m_eLogId)
                                Dim objMedia As New EposDatabase.cMedia
                                If (objPaySenseRes.m_arrPayments.Length > 0) Then
                                    ' A pickup marker is added once before the payments, and a
                                    ' store marker is added at the end if the bill is not
                                    ' completed, so the transaction file gets a matched pair. An
                                    ' empty payments array adds neither and stores nothing.
                                    objTrans.AddTrackPickupMarker(Nothing, objCurrencySettings.CurrencySymbol, objOwnerClerk, m_objThisEcr, Nothing, Nothing, "")
                                    For Each objPayment As cPaySenseCloudEFTResult.cPaymentItem In objPaySenseRes.m_arrPayments
                                        If (objPayment IsNot Nothing) Then
                                            ' objTrans becomes Nothing once an earlier payment
                                            ' finalised the bill; any later payments in the same
                                            ' result are then only logged and not applied.
                                            If (objTrans IsNot Nothing) Then
                                                Dim objMediaRec As EposDatabase.cMediaRec = Nothing
                                                Dim objCardMedia As EposDatabase.cMediaRec = Nothing
                                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " ProcessPaySenseBillResult PaymentType: " & objPayment.PaymentType & " Amt: " & objPayment.m_dAmount & " Cashbk: " & objPayment.m_dCashBack & " Grat: " & objPayment.m_dGratuityAmount)
                                                Select Case (objPayment.PaymentType)
                                                    ' The terminal reports a cash payment with type
                                                    ' UNKNOWN; every other type is treated as a card
                                                    ' payment.
                                                    Case "UNKNOWN"
                                                        '*** This should be the CASH Payment ***
                                                        objMediaRec = objMedia.FindCache(m_iCashMediaNo)
                                                        ' When the configured media number is not cached,
                                                        ' the first cached media of the right type is used;
                                                        ' Hashtable enumeration order is not defined, so
                                                        ' with several cash media which one is chosen is not
                                                        ' fixed.
                                                        If (objMediaRec Is Nothing) Then
                                                            Dim hTable As Hashtable = objMedia.GetCache
                                                            If (hTable IsNot Nothing) Then
                                                                For Each xItem As DictionaryEntry In hTable
                                                                    objCardMedia = CType(xItem.Value, EposDatabase.cMediaRec)
                                                                    If (objCardMedia.MediaType = EposDatabase.cMediaRec.eNumMediaTypes.eCash) Then
                                                                        objMediaRec = objCardMedia
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                        End If

                                                    Case Else
                                                        '*** This is the default EFT Payment Type ***
                                                        objMediaRec = objMedia.FindCache(m_iEFTMediaNo)
                                                        If (objMediaRec Is Nothing) Then
                                                            Dim hTable As Hashtable = objMedia.GetCache
                                                            If (hTable IsNot Nothing) Then
                                                                For Each xItem As DictionaryEntry In hTable
                                                                    objCardMedia = CType(xItem.Value, EposDatabase.cMediaRec)
                                                                    If (objCardMedia.MediaType = EposDatabase.cMediaRec.eNumMediaTypes.eEFT) Then
                                                                        objMediaRec = objCardMedia
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                End Select

                                                ' A payment for which no media could be found adds
                                                ' nothing to the bill and writes no log entry.
                                                If (objMediaRec IsNot Nothing) Then
                                                    ' The subtotal is prepared at most once per bill,
                                                    ' because DoneSubTotal reports it done after the
                                                    ' first call.
                                                    If (objTrans.DoneSubTotal() = False) Then
                                                        EposDatabase.cLog.Log(gblOptions.szAppPath, m_eLogId, "PrepareSubTotal In ProcessPaySenseCloudBillResult")
                                                        PrepSubTotal(objTrans, objTrackMasterRec, False)
                                                    End If
                                                    If (objPayment.m_dCashBack <> 0) Then
                                                        objTrans.AddEFTCashBack(Nothing, objCurrencySettings.CurrencySymbol, objPayment.m_dCashBack, objOwnerClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, EposDatabase.cGlobalOptions.GetOption.CashBackMediaNo, 0, String.Empty, objMediaRec, 0, 0, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.HidePaymentNewJECRFlag), 0, String.Empty, lEcrLocation, EposDatabase.cTransItem.eAddSource.eEFT, False, objCurrencySettings.BaseCurrency)
                                                    End If
                                                    If (objPayment.m_dGratuityAmount <> 0) Then
                                                        objTrans.AddEFTGratuity(Nothing, objCurrencySettings.CurrencySymbol, objPayment.m_dGratuityAmount, objOwnerClerk, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, EposDatabase.cTransItem.eAddSource.eEFT, objPayment.Reference)
                                                    End If
                                                    Dim lSwapMedia As Long = 0
                                                    Dim szGuestName As String = String.Empty
                                                    ' A card-scheme mapping can redirect the payment to
                                                    ' a different media; the guest name it returns is
                                                    ' passed only on the non-swapped AddMedia call.
                                                    Dim objMappingsResult As EposDatabase.cEFTCardMappings.CheckSwapMediaResult = New EposDatabase.cEFTCardMappings().CheckSwapMedia(m_szAppPath, objPayment.CardScheme, m_eLogId)
                                                    lSwapMedia = objMappingsResult.m_lSwapMedia
                                                    szGuestName = objMappingsResult.m_szGuestName
                                                    Dim objSwapMediaRec As EposDatabase.cMediaRec = Nothing
                                                    If (lSwapMedia > 0) Then
                                                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Swap Media is: " & lSwapMedia)
                                                        objSwapMediaRec = objMedia.FindCache(lSwapMedia)
                                                        If (objSwapMediaRec Is Nothing) Then
                                                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Swap Media Not Found")
                                                        End If
                                                    End If

                                                    Dim objTransItem As EposDatabase.cTransItem = Nothing
                                                    Dim cCur As Double
                                                    Dim iResType As Integer
                                                    Dim iRoomNoType As Integer
                                                    Dim iTabOwnerType As Integer
                                                    ' The media line carries the full card amount
                                                    ' including cashback and gratuity, rounded to two
                                                    ' places: a 20.00 sale with 5.00 cashback and 2.50
                                                    ' tip gives 27.50, balanced by the separate cashback
                                                    ' and gratuity lines added above.
                                                    cCur = objPayment.m_dAmount + objPayment.m_dCashBack + objPayment.m_dGratuityAmount
                                                    cCur = Math.Round(cCur, 2)
                                                    If (objSwapMediaRec Is Nothing) Then
                                                        ' Top-up handling runs before the media line is
                                                        ' added, using the same media that AddMedia
                                                        ' receives.
                                                        m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iResType, iRoomNoType, iTabOwnerType, True, objMediaRec, objOwnerClerk, e, Nothing, True, Nothing, Nothing, Nothing)
                                                        objTransItem = objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objMediaRec, cCur, objOwnerClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, DateTime.MinValue, szGuestName, 0,
                                                                                     String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, objPayment.Reference, 1, False, lEcrLocation, 0, EposDatabase.cTransItem.eAddSource.eEFT, String.Empty, String.Empty, 0, String.Empty, 0, 0,
                                                                                     EposDatabase.cKeyboardWedge.ReaderTypes.eNone, objPayment.AuthCode, objCurrencySettings.BaseCurrency, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, String.Empty, String.Empty, String.Empty, DateTime.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                                                    Else
                                                        m_objEngine.HandleTopUpServices(m_objThisEcr, Nothing, objTrans, False, iResType, iRoomNoType, iTabOwnerType, True, objSwapMediaRec, objOwnerClerk, e, Nothing, True, Nothing, Nothing, Nothing)
                                                        objTransItem = objTrans.AddMedia(Nothing, objCurrencySettings.CurrencySymbol, objSwapMediaRec, cCur, objOwnerClerk, m_objThisEcr, Nothing, Nothing, Nothing, -1, String.Empty, 0, Nothing, DateTime.MinValue, String.Empty, 0,
                                                                                     String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, objPayment.Reference, 1, False, lEcrLocation, 0, EposDatabase.cTransItem.eAddSource.eEFT, String.Empty, String.Empty, 0, String.Empty, 0, 0,
                                                                                     EposDatabase.cKeyboardWedge.ReaderTypes.eNone, objPayment.AuthCode, objCurrencySettings.BaseCurrency, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eNone, String.Empty, String.Empty, String.Empty, DateTime.MinValue, String.Empty, String.Empty, String.Empty, 0, String.Empty)
                                                    End If
                                                    m_objEngine.CheckTopupStage2(m_objThisEcr, Nothing, objTrans, objTransItem, objMediaRec, objOwnerClerk, e, CDec(cCur), Nothing, True, Nothing, Nothing, Nothing, Nothing)
                                                    Dim szLine As String = String.Empty
                                                    If (objTrans IsNot Nothing) Then
                                                        szLine &= " " & objTrans.TrackDescription
                                                    End If
                                                    If (objTransItem IsNot Nothing) Then
                                                        szLine &= " Media: " & objTransItem.Offset & " - " & objTransItem.Description & " Val: " & objTransItem.TotalValue
                                                    End If
                                                    Dim objFinalRes As cProcessMediaFinalResult
                                                    If (objSwapMediaRec IsNot Nothing) Then
                                                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ProcessPaySenseBillResult Using Swap Media: " & objSwapMediaRec.m_lMediaNo & " " & objSwapMediaRec.Description)
                                                        Dim objTabNotifications As cTabNotifications = m_objEngine.TabNotifications
                                                        objFinalRes = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objSwapMediaRec, False, -1, objTransItem, True, objOwnerClerk, 0, objReceiptStatus.ReceiptNo, Nothing, False, False, e, Nothing, True, False, Nothing, lEcrLocation, EposDatabase.cTransItem.eAddSource.eEFT, Nothing, Nothing, Nothing, False, False, objReceiptStatus.ReceiptOn, objTabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, EposDatabase.cPrinters.eNumPrinterModels.eNone, cPepperRequests.ePrintOption.eNone)
                                                    Else
                                                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "ProcessPaySenseBillResult Using Card Media: " & objMediaRec.m_lMediaNo & " " & objMediaRec.Description)
                                                        Dim objTabNotifications As cTabNotifications = m_objEngine.TabNotifications
                                                        objFinalRes = m_objEngine.ProcessMediaFinal(m_objThisEcr, m_szAppPath, Nothing, objTrans, objMediaRec, False, -1, objTransItem, True, objOwnerClerk, 0, objReceiptStatus.ReceiptNo, Nothing, False, False, e, Nothing, True, False, Nothing, lEcrLocation, EposDatabase.cTransItem.eAddSource.eEFT, Nothing, Nothing, Nothing, False, False, objReceiptStatus.ReceiptOn, objTabNotifications, True, cStockNetConnection.enumOrderType.eUnknown, EposDatabase.cPrinters.eNumPrinterModels.eNone, cPepperRequests.ePrintOption.eNone)
                                                    End If

                                                    ' Each payment overwrites the receipt text, so the
                                                    ' result keeps only the last payment's text.
                                                    objProcessRes.m_szReceiptText = objFinalRes.m_szReceiptText
                                                    If (objFinalRes.m_iRetCode <> EngineEnums.eNumRetCode.ResultOK) Then
                                                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " **** WARNING  ProcessMediaFinal Returned: " & CStr(objFinalRes.m_iRetCode) & " " & objFinalRes.m_szText & " ****")
                                                    Else
                                                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " ProcessPaySenseBillResult ProcessMediaFinal Returned OK")
                                                    End If
                                                    ' The loop treats objTrans turning Nothing after
                                                    ' ProcessMediaFinal as the bill being finalised, and
                                                    ' only then marks the result complete.
                                                    If (objTrans IsNot Nothing) Then
                                                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " **** TRANS NOT YET FINAL ****" & szLine)
                                                    Else
                                                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " **** TRANS FINAL ****" & szLine)
                                                        objProcessRes.m_bComplete = True
                                                    End If
                                                End If
                                            Else
                                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Warning Trans is NULL Could be overpaid check this !! Complete: " & objProcessRes.m_bComplete)
                                            End If
                                        End If
                                    Next
                                    '*** Is The Trans Complete ??? ***
                                    If (objTrans IsNot Nothing) Then
                                        '*** Bill Not Final, So Remove last Pickup ***
                                        If (objProcessRes.m_bComplete = False) Then
                                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Not Complete So Storing")

                                            ' A part-paid bill has its subtotal lines removed and
                                            ' a store marker added so it is stored like a normally
                                            ' stored bill, then its pending sales are written and
                                            ' the track file is rewritten and re-read to verify
                                            ' it.
                                            objTrans.RemoveSubTotalLines(m_szAppPath, m_eLogId, Nothing, objCurrencySettings.CurrencySymbol, Nothing, objOwnerClerk, m_objThisEcr, Nothing, False, Nothing, Nothing, Nothing)
                                            objTrans.AddTrackStoreMarker(Nothing, objCurrencySettings.CurrencySymbol, objOwnerClerk, m_objThisEcr, Nothing, Nothing, Nothing)
                                            '*** Write Bill Back To The Tracking File ***
                                            m_objEngine.WritePendingSales(objTrans, m_szAppPath, m_objThisEcr, m_objThisEcr.BusinessDate, False, m_objThisEcr.SendSalesToTerminal, 0, objOwnerClerk, False, True, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ForceSendPendingSales))
                                            SerializeWithVerify("BILLRESULT", objTrans, objTrackMasterRec.GetTrackPath(m_szAppPath))
                                        End If
                                    End If
                                End If
                            End If
                            ' Reached only after the track loaded, so a missing row, a failed
                            ' query or a failed deserialize leaves the lock in place.
                            objProcessRes.m_bUnlock = True
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " ProcessPaySenseBillResult De-Serialize Failed For BILLRESULT Err: " & szErrorMsg)
                        End If
                    Else
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " ProcessPaySenseBillResult ProcessBill Result Failed To Find TrackMaster Record")
                    End If
                Else
                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, " ProcessPaySenseBillResult Query Failed: Select * From " & objTrackMaster.TableName)
                End If
                objTrackMaster.Close()
            End SyncLock
        Else
            objProcessRes.m_bUnlock = True
        End If

        ' The unlock runs after the shared lock is released and passes 0, clearing the EFT lock
        ' whatever ECR number set it.
        If (objProcessRes.m_bUnlock = True) Then
            UnLockTrack(objTrackInfo, 0)
        End If
        Return objProcessRes
    End Function
    ''' <summary>
    ''' Picks the clerk for subtotal and payment lines. Mode eLastClerk uses the transaction's last
    ''' active clerk; eTrackOwner uses the cached clerk who first sold on the track. Any miss,
    ''' including an owner id of 0 or an uncached clerk, falls back to the last active clerk, and
    ''' the result can still be Nothing.
    ''' </summary>
    Private Function GetClerkForTrans(ByVal objTrans As EposDatabase.cTransaction, ByVal objTrackRec As EposDatabase.cTrackMasterRec, ByVal eLogID As EposDatabase.cLog.eLogType) As EposDatabase.cClerkRec
        Dim objOwnerClerk As EposDatabase.cClerkRec = Nothing
        Dim objClerk As New EposDatabase.cClerk

        Select Case (m_eBillManagerClerkType)
            Case EposDatabase.cECRRec.eBillMgrClerkType.eLastClerk
                EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Clerk")
                objOwnerClerk = objTrans.LastActiveClerk
            Case EposDatabase.cECRRec.eBillMgrClerkType.eTrackOwner
                If (objTrackRec IsNot Nothing) Then
                    EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using TrackOwner Clerk: " & objTrackRec.m_lFirstClerkSoldItem)
                    If (objTrackRec.m_lFirstClerkSoldItem > 0) Then
                        objOwnerClerk = objClerk.FindCache(objTrackRec.m_lFirstClerkSoldItem)
                        If (objOwnerClerk Is Nothing) Then
                            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk Not Found For TrackOwner: " & objTrackRec.m_lFirstClerkSoldItem)
                        End If
                    End If
                End If
        End Select
        If (objOwnerClerk Is Nothing) Then
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Using Last Active Clerk (defualt)")
            objOwnerClerk = objTrans.LastActiveClerk
        End If
        If (objOwnerClerk IsNot Nothing) Then
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "GetClerkForTrans = " & objOwnerClerk.ClerkNumberAndName)
        Else
            EposDatabase.cLog.Log(m_szAppPath, eLogID, "Clerk NULL In GetClerkForTrans")
        End If
        Return objOwnerClerk
    End Function
    ''' <summary>
    ''' Writes the transaction to its track file and reads it back, making up to five attempts with
    ''' no pause between them. An attempt counts only when Serialize returns 1 or more and the file
    ''' deserializes again. It returns False when objTrans is Nothing or all five attempts fail.
    ''' </summary>
    Private Function SerializeWithVerify(ByVal szModule As String, ByVal objTrans As EposDatabase.cTransaction, ByVal szFileNameForTrack As String) As Boolean
        Dim szErr As String = String.Empty
        Dim bOK As Boolean = False
        If (objTrans IsNot Nothing) Then
            Dim iTry As Integer = 1

            Do
                szErr = String.Empty
                If (objTrans.Serialize(szFileNameForTrack, szErr) >= 1) Then
                    Dim szFN As String = szFileNameForTrack
                    Dim objVerify As EposDatabase.cTransaction = EposDatabase.cTransaction.Deserialize(szFN, False, Nothing)
                    If (objVerify IsNot Nothing) Then
                        bOK = True
                        Exit Do
                    End If
                End If
                iTry += 1
            Loop While (iTry <= 5)
        End If
        Return bOK
    End Function
    ''' <summary>
    ''' Sets EFTLockedByEcr to iEftNo on every matching row whose value differs, so with 0 a row
    ''' locked by ECR 3 is cleared and an already-clear row is left alone. Matching rows' ids are
    ''' collected first, the table is closed, and each row is reopened by id to update. Callers
    ''' always pass 0.
    ''' </summary>
    Private Function UnLockTrack(ByVal objTrackInfo As cBillManager.cDecodeTableIDResult, ByVal iEftNo As Integer) As cLockTrackResult
        Dim objRes As New cLockTrackResult
        Dim objTrackMaster As New EposDatabase.cTrackingMaster
        Dim objList As New ArrayList
        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack EFTNO: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & objTrackInfo.m_eTrackType)
        If (objTrackMaster.Open("Select * From " & objTrackMaster.TableName & " Where Offset=" & CStr(objTrackInfo.m_lOffset) & " AND TrackType=" & CStr(objTrackInfo.m_eTrackType) & SQLPARAM &
                " Order By Offset", False) = True) Then
            If (objTrackMaster.EOF = False) Then
                While (objTrackMaster.EOF = False)
                    ' Rows already holding iEftNo are skipped, so unlocking a track that is not
                    ' locked only logs "Nothing To Unlock" and is not an error.
                    If (objTrackMaster.LongValue("EFTLockedByEcr") <> iEftNo) Then
                        objList.Add(objTrackMaster.LongValue("ID"))
                    End If
                    objTrackMaster.MoveNext()
                End While
            Else
                objRes.m_bError = True
                objRes.m_szError = "Track Not Found"
            End If
        Else
            objRes.m_bError = True
            objRes.m_szError = "Failed To Open Tracking Table"
        End If
        objTrackMaster.Close()
        ' A track that is not found or a table that fails to open returns an error before any
        ' update is tried.
        If (objRes.m_bError = False) Then
            If (objList.Count > 0) Then
                For Each lRecNo As Long In objList
                    If (objTrackMaster.Open("Select * From " & objTrackMaster.TableName & " Where ID=" & CStr(lRecNo), False) = True) Then
                        If (objTrackMaster.EOF = False) Then
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack RecordID: " & objTrackMaster.LongValue("ID"))

                            objRes.m_objTrackRec = New EposDatabase.cTrackMasterRec
                            objRes.m_objTrackRec.InitFromDatabase(objTrackMaster)
                            ' After one update fails, m_bError stays True, so every remaining row
                            ' in the list is logged and left unchanged.
                            If (objRes.m_bError = False) Then
                                objTrackMaster.Edit()
                                objTrackMaster.SetFields("EFTLockedByEcr", iEftNo)
                                If (objTrackMaster.Update() = False) Then
                                    objRes.m_bError = True
                                    objRes.m_szError = "Failed To Update TrackMaster"
                                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "UnLockTrack Failed To Update TrackMaster: " & objTrackMaster.GetLastError.Description)
                                Else
                                    EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "UnLockTrack OK ID: " & lRecNo)
                                End If
                            Else
                                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack There Is An Error")
                            End If
                        Else
                            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack Failed To Find RecordID: " & lRecNo)
                        End If
                    Else
                        EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack Failed To Open Table: " & objTrackMaster.GetLastError.Description)
                    End If
                    objTrackMaster.Close()
                Next
            Else
                EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "In UnLockTrack Nothing To Unlock")
            End If
        End If
        ' The closing log line mirrors LockTrack's so a lock and its release can be matched by EFT
        ' number, offset and track type.
        If (objRes.m_bError = True) Then
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out UnLockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & objTrackInfo.m_eTrackType & " ** ERROR: " & objRes.m_szError & " **")
        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogId, "Out UnLockTrack For EFT No: " & iEftNo & " Offset: " & objTrackInfo.m_lOffset & " TrackType: " & objTrackInfo.m_eTrackType & " OK")
        End If
        Return objRes
    End Function

End Class
