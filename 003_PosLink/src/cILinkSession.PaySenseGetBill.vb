' Builds a bill for a payment-terminal request and holds the per-connection settings of a link
' session. The constructor copies the client connection, terminal record, engine and option values
' into fields that the session's other methods read. PaySenseGetBill maps a bill reference to a
' tracking-master row and loads the stored transaction for it. It rejects bills that are in use,
' locked, already paid, empty, or that carry loyalty, deposit or gift-card credits. Otherwise it
' can lock the row for this terminal and returns the amount due with the printed bill text, all
' while holding m_TrackUpdateLock.
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports EposDatabase
Imports EposComms
Imports Microsoft.Win32
Imports Microsoft.Win32.SafeHandles
Imports System.Security
Imports System.Runtime.InteropServices
Imports EposWebComms
Imports CustomControl
Imports Newtonsoft

Partial Public Class cILinkSession

    ''' <summary>
    ''' Per-session settings; these initial values are replaced by the constructor arguments when a
    ''' session is built.
    ''' </summary>
    Private m_szAppPath As String = String.Empty
    Private m_iMasterRetrys As Integer = 0
    Private m_lThreadID As Integer = 0
    Private m_szClientIP As String = String.Empty
    Private m_szLocation As String = String.Empty
    Private m_iEFTMediaNo As Integer = 0
    Private m_iCashMediaNo As Integer = 0
    Private m_bReceiptOn As Boolean = False
    Private m_iTimeOut As Integer = 0
    Private m_bEndSessions As Boolean = False

    ''' <summary>
    ''' Starts as eSocket and is then overwritten by the constructor's eCommsMode argument.
    ''' </summary>
    Public m_eCommsMode As eCommsMode = eCommsMode.eSocket
    Public Enum eCommsMode
        eSocket
        eTEXT
    End Enum

    ''' <summary>
    ''' Returns a cGetBillResult whose m_bError and DataString carry any failure text; on success it
    ''' carries the amount, currency code, customer position and bill text, and the tracking row may
    ''' be left locked to this terminal when bLock is True.
    ''' </summary>
    Private Function PaySenseGetBill(szPTID As String, szBillRef As String, bLock As Boolean, iReceiptPrinterNo As Integer, szCurrentEmployee As String) As cGetBillResult
        Dim iBillPos As Integer
        Dim objCp As New PosLinkKeyEventArgs
        Dim BillResult As New cGetBillResult
        ' DataString doubles as the error text: each later stage runs only while it is still
        ' empty, so every failure sets DataString and m_bError together.
        BillResult.m_bError = False
        BillResult.DataString = String.Empty
        BillResult.BillText = String.Empty
        BillResult.BILLRef = String.Empty
        BillResult.m_dValue = 0
        BillResult.Currency = String.Empty
        SyncLock m_TrackUpdateLock
            Dim objTm As New cTrackingMaster
            Dim objTmRec As cTrackMasterRec = Nothing
            Dim iTrackType As Integer = cTrackingMaster.eTrackType.eTrackTable
            Dim lOffset As Long = 0
            ' Turns the bill reference into the tracking offset, track type and customer position
            ' used by the query and the position checks below; iTrackType starts as eTrackTable.
            Call GetPaySenseTrackingInfo(szBillRef, lOffset, iTrackType, iBillPos)
            ' Only live rows qualify, because the query excludes backup rows and rows flagged as
            ' on a terminal.
            If objTm.Open("Select * From " & objTm.TableName & " Where Offset=" & lOffset & " AND TrackType=" & iTrackType & " AND IsBackup=0 And OnEcr=0 Order By Offset", False) = True Then
                If objTm.EOF = False Then
                    objTmRec = New cTrackMasterRec
                    objTmRec.InitFromDatabase(objTm)
                    BillResult.DataString = String.Empty
                    BillResult.m_lTrackMasterID = objTm.LongValue("ID")
                    BillResult.m_iBillPos = iBillPos
                    BillResult.m_bError = False
                    BillResult.m_bNotFound = False
                    cLog.Log(m_szAppPath, cLog.eLogType.eServices, ClientIP & " Got Track From TableNo Offset:" & lOffset)
                Else
                    BillResult.DataString = "TABLE " & lOffset & " NOT FOUND"
                    BillResult.m_bError = True
                    ' m_bNotFound lets callers tell a missing row apart from the other failures,
                    ' which leave it unset.
                    BillResult.m_bNotFound = True
                    objTm.Close()
                End If
            Else
                BillResult.DataString = "CANNOT OPEN TRACKMASTER"
                BillResult.m_bError = True
                objTm.Close()
            End If
            ' An empty DataString at this point means a row was found and objTmRec was built from
            ' it.
            If BillResult.DataString.Length = 0 Then
                If objTmRec IsNot Nothing Then
                    ' Both checks can fire; the lock message then replaces the in-use message, and
                    ' m_bError stays True either way.
                    If objTmRec.m_iOnEcr > 0 Then
                        BillResult.DataString = "BILL INUSE ON ECR " & objTmRec.m_iOnEcr
                        BillResult.m_bError = True
                    End If
                    If objTmRec.m_iEFTLockedByECR > 0 Then
                        BillResult.DataString = "BILL LOCKED"
                        BillResult.m_bError = True
                    End If
                    ' The transaction file is only read once neither the in-use check nor the lock
                    ' check has failed.
                    If BillResult.DataString.Length = 0 Then
                        Dim objTrans As EposDatabase.cTransaction = EposDatabase.cTransaction.Deserialize(objTmRec.GetTrackPath(m_szAppPath), False, Nothing)
                        If objTrans IsNot Nothing Then
                            Dim bOK As Boolean = True
                            ' A position of 0 leaves the transaction at its deserialized position.
                            ' A positive position is one-based, so position 2 selects
                            ' TransactionPos 1 and is later returned as BILLRef "2".
                            If BillResult.m_iBillPos > 0 Then
                                If objTrans.TransactionPosExists(BillResult.m_iBillPos - 1) Then
                                    objTrans.TransactionPos = BillResult.m_iBillPos - 1
                                    If objTrans.SaleCashedOff = True Then
                                        bOK = False
                                        BillResult.DataString = "SALE ALREADY CASHED OFF"
                                        BillResult.m_bError = True
                                    ElseIf objTrans.TotalToPay = 0 Then
                                        bOK = False
                                        BillResult.DataString = "NOTHING TO PAY"
                                        BillResult.m_bError = True
                                    End If
                                Else
                                    ' The requested customer position does not exist in the
                                    ' transaction.
                                    bOK = False ' No Items
                                    BillResult.DataString = "INVALID TRANSACTION AT CUSTOMER " & BillResult.m_iBillPos
                                    BillResult.m_bError = True
                                End If
                            End If
                            If bOK Then
                                ' Stops at the first line whose credit type is loyalty, deposit or
                                ' gift card; Nothing entries are skipped.
                                For Each objTi As cTransItem In objTrans.TransItems.Items
                                    If objTi IsNot Nothing Then
                                        Select Case objTi.CreditType
                                            Case cTransItem.eCreditType.eLoyalty
                                                bOK = False
                                                BillResult.DataString = "NOT ALLOWED WITH LEDGER"
                                                BillResult.m_bError = True
                                            Case cTransItem.eCreditType.eDeposit
                                                bOK = False
                                                BillResult.DataString = "NOT ALLOWED WITH DEPOSIT"
                                                BillResult.m_bError = True
                                            Case cTransItem.eCreditType.eGiftCards
                                                bOK = False
                                                BillResult.DataString = "NOT ALLOWED WITH GIFT CARD"
                                                BillResult.m_bError = True
                                        End Select
                                    End If
                                    If bOK = False Then Exit For
                                Next
                            End If
                            If bOK Then
                                ' A transaction without a resolvable clerk is refused as NO ACTIVE
                                ' CLERK before any lock is written.
                                Dim objCl As cClerkRec = GetClerkForTrans(objTrans, objTmRec, cLog.eLogType.eServices)
                                If objCl IsNot Nothing Then
                                    Dim bOK2 As Boolean = True
                                    ' When locking, the row is stamped with this terminal's number
                                    ' in EFTLockedByEcr. If Update returns False, nothing is
                                    ' priced or printed and the result is FAILED TO LOCK RECORD.
                                    If bLock = True Then
                                        cLog.Log(m_szAppPath, cLog.eLogType.eServices, ClientIP & " Locking Transaction ID: " & objTm.LongValue("ID"))
                                        objTm.Edit()
                                        objTm.SetFields("EFTLockedByEcr", ThisEcrNo)
                                        bOK2 = objTm.Update()
                                    End If
                                    If bOK2 = True Then
                                        ' For a bill that has not been subtotalled, old adjustment
                                        ' lines are stripped and the subtotal is prepared. The
                                        ' transaction is then written back to the same track file,
                                        ' so the stored bill matches the amount returned.
                                        If objTrans.DoneSubTotal = False Then
                                            Dim objCur As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrency)
                                            objTrans.RemoveSubTotalAdjustmentLines(mainModule.gblOptions.szAppPath, EposDatabase.cLog.eLogType.eNone, Nothing, objCur.CurrencySymbolFormatted, objCl, m_objThisEcr, Nothing, Nothing, Nothing, Nothing, False, 0)
                                            m_objEngine.PrepareSubTotal(Nothing, mainModule.gblOptions.szAppPath, False, objTrans, objCl, Nothing, Nothing, Nothing, Nothing, m_objThisEcr, objCp, True, False, True, True, cLog.eLogType.eServices)
                                            Call SerializeWithVerify("GetBIll", objTrans, objTmRec.GetTrackPath(m_szAppPath))
                                        End If
                                        ' TotalToPay is read only after any subtotal preparation,
                                        ' so the returned value includes the adjustments that
                                        ' preparation applied.
                                        BillResult.m_dValue = objTrans.TotalToPay
                                        BillResult.Currency = "826"
                                        ' The reference sent back is the customer position, not
                                        ' the original szBillRef; it is "0" when no position was
                                        ' given.
                                        BillResult.BILLRef = CStr(BillResult.m_iBillPos)
                                        ' The bill is rendered through the chosen receipt printer
                                        ' number. Its text is then taken from the print document
                                        ' with CR line endings, and BillText stays empty if no
                                        ' document comes back.
                                        Dim objReceipt As cPrinting.cPrintResult = cPrinting.PrintBill(Nothing, objTrans, 1, False, objTrans.LastActiveClerk, True, cPrinting.eStubPrintOptions.eOutOfOrder, True, iReceiptPrinterNo, 0, Nothing, True, False, m_objThisEcr, cPrinting.eNumSendType.ePrinter, True, Nothing, Nothing, Nothing, True, True)
                                        If objReceipt IsNot Nothing AndAlso objReceipt.PrintDocument IsNot Nothing Then
                                            BillResult.BillText = objReceipt.PrintDocument.PrintText(Nothing, EposDatabase.cPrinters.eNumPrinterModels.eDefault, False, cPrintDocument.eFormatLineEndMarker.eCr)
                                        End If
                                    Else
                                        BillResult.DataString = "FAILED TO LOCK RECORD"
                                        BillResult.m_bError = True
                                    End If
                                Else
                                    BillResult.DataString = "NO ACTIVE CLERK"
                                    BillResult.m_bError = True
                                End If
                            Else
                                ' Position, credit-type and payment refusals are logged here with
                                ' the client IP; DataString already holds the reason.
                                cLog.Log(m_szAppPath, cLog.eLogType.eServices, ClientIP & " " & BillResult.DataString)
                            End If
                        Else
                            cLog.Log(m_szAppPath, cLog.eLogType.eServices, ClientIP & " Failed to deserialize in GetBIll")
                            ' A track row whose transaction file cannot be deserialized is
                            ' reported as TRACK CORRUPT.
                            BillResult.DataString = "TRACK CORRUPT"
                            BillResult.m_bError = True
                        End If
                    End If
                Else
                    BillResult.DataString = "BILL NOT FOUND"
                    BillResult.m_bError = True

                End If
            End If
            ' Runs on every path inside the lock, including the failure paths that already called
            ' Close above.
            objTm.Close()
        End SyncLock
        ' The result is returned after the lock is released, so callers read it without holding
        ' m_TrackUpdateLock.
        Return BillResult
    End Function


    ''' <summary>
    ''' Only stores its arguments into the session's fields; it opens nothing and starts no thread,
    ''' so the passed TcpClient must already be connected by the caller.
    ''' </summary>
    Public Sub New(ByVal szAppPath As String,
                   ByVal objclient As TcpClient,
                   ByVal bEnableOnPacketEvent As Boolean,
                   bWantStatusEvents As Boolean,
                   ByVal objThisEcr As EposDatabase.cECRRec,
                   ByVal bShowClerks As Boolean,
                   ByVal bShowTables As Boolean,
                   ByVal bShowTabs As Boolean,
                   ByVal iEFTMediaNo As Integer,
                   ByVal bOnlyShowTracksWithBillPrinted As Boolean,
                   ByVal bReceiptOn As Boolean,
                   ByVal iReceiptNo As Integer,
                   ByVal iCashMediaNo As Integer,
                   ByVal bReceiptAlwaysOn As Boolean,
                   ByVal dtBusDate As Date,
                   ByVal iSendSalesToTerminal As Integer,
                   ByVal iTimeOut As Integer,
                   ByVal eCommsMode As eCommsMode,
                   eBillManagerClerkType As EposDatabase.cECRRec.eBillMgrClerkType, ByVal szLocation As String, ByVal bInternetOK As Boolean, ByVal objEngine As cEposEngine, ByVal iMasterRetrys As Integer)
        m_Client = objclient
        ' The eCommsMode argument replaces the eSocket default set at declaration.
        m_eCommsMode = eCommsMode
        m_szAppPath = szAppPath
        m_dtBusDate = dtBusDate
        m_objThisEcr = objThisEcr
        m_objEngine = objEngine
        m_bInternetOK = bInternetOK
        m_iMasterRetrys = iMasterRetrys
        m_szLocation = szLocation
        m_bShowClerks = bShowClerks
        m_bShowTables = bShowTables
        m_bShowTabs = bShowTabs
        m_iEFTMediaNo = iEFTMediaNo
        m_iCashMediaNo = iCashMediaNo
        m_eBillManagerClerkType = eBillManagerClerkType
        m_bReceiptOn = bReceiptOn
        m_iTimeOut = iTimeOut
        m_bOnlyShowTracksWithBillPrinted = bOnlyShowTracksWithBillPrinted
        ' iReceiptNo is kept as the bill-manager printer number.
        m_iBillManagerPrinterNo = iReceiptNo
        m_bReceiptAlwaysOn = bReceiptAlwaysOn
        m_iSendSalesToTerminal = iSendSalesToTerminal
    End Sub

    ''' <summary>
    ''' Handlers of this shape receive only the sender, so no result data travels with the
    ''' notification.
    ''' </summary>
    Public Delegate Sub OnThreadCompleteEventHandler(sender As Object)

End Class
