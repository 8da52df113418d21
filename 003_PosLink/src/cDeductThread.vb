' Deducts, sets or reports PLU countdown stock for one record per instance, then tells listeners
' through OnComplete. A caller builds the object with the record's type, offset and quantity, then
' calls StartProcess for sales or StartWastage for wastage. Each fills m_objEventArgs and may
' adjust a shared, short-lived cache of stock records so it can say at once whether the item
' should be disabled. The remaining work then runs inline or on a lowest-priority thread.
' StartProcess always runs DoNonThreadPart on the caller's thread before DoWorkNew, because
' DoWorkNew reads the stock record that step stores, and _SendLock serialises sends across all
' instances.
Imports System.Threading
Imports EposDatabase
Imports EposComms
Imports EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData
Imports EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData.ePLUItemType

Public Class cDeductThread
    ''' <summary>
    ''' Immediate answer from the Start methods, given before the work finishes. Both fields are set
    ''' only when bIRCSend is true and the cache yields a record; otherwise they keep False and 0.
    ''' </summary>
    Public Class StartResult
        Public m_bDisableItem As Boolean
        Public m_dStockQty As Double
    End Class
    ''' <summary>
    ''' Arguments passed to OnComplete handlers. The Start methods copy their parameters here, and
    ''' the work methods then write results into m_StockRec, m_bCallAPI, m_eKeyboardChange and
    ''' m_bIgnoreKeyboardUpdate.
    ''' </summary>
    Public Class DeductEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Stays Nothing on the wastage path and on the advanced deduction path, because only
        ''' SetQty and DeductQtyIfExists assign it.
        ''' </summary>
        Public m_StockRec As cPluStockRec
        Public m_dQty As Double
        Public m_bCallAPI As Boolean
        Public m_szCallingModule As String
        Public m_objThisEcr As cECRRec
        Public m_bDontBroadcastUDP As Boolean
        Public m_bCountDownUseTCPIP As Boolean
        Public m_bCountDownInLocationOnly As Boolean
        Public m_bIRCSend As Boolean = False
        Public m_bAdvancedSystem As Boolean
        Public m_dPrevBalanceQty As Double
        Public m_bValueIsSETValueNotDeduction As Boolean
        Public m_eKeyboardChange As CustomControl.KeyboardControl.eItemChange
        Public m_bIgnoreKeyboardUpdate As Boolean
        Public m_bErrorCorrect As Boolean
        Public m_eSetAPIState As cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState
    End Class
    ''' <summary>
    ''' Each path raises it once per job, sometimes with Nothing instead of arguments (no stock
    ''' record, or a set-value wastage call), so handlers must accept Nothing. In thread mode it
    ''' usually fires on the worker thread, but the advanced deduction path raises it from
    ''' DoNonThreadPart on the caller's thread.
    ''' </summary>
    Public Event OnComplete(ByVal sender As Object, ByVal e As DeductEventArgs)
    ''' <summary>
    ''' Fixed at construction: the countdown record to act on (type and offset), the quantity, the
    ''' timestamp used for non-advanced deduction and the UDP message, and the PLU used by the
    ''' sends.
    ''' </summary>
    Private ReadOnly m_eType As cPluStockRec.eNumCountDownType
    Private ReadOnly m_dQtyToDeduct As Double
    Private ReadOnly m_lCountDownOffset As Long
    Private ReadOnly m_dtDateTime As Date
    Private ReadOnly m_szAppPath As String
    ''' <summary>
    ''' Sent as the item code by the wastage and DoNonThreadPart sends, whereas the advanced send in
    ''' DoWorkNew uses m_lCountDownOffset.
    ''' </summary>
    Private ReadOnly m_lOriginalPLU As Long
    ''' <summary>
    ''' Set only by StartWastage and sent with the wastage item; the sale-side sends pass 0.
    ''' </summary>
    Private m_lReasonCode As Long
    Private Shared _objLock As New Object
    ''' <summary>
    ''' Shared by all instances and keyed by type and offset, it holds a running countdown quantity
    ''' between store reads; _Lock guards it.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New Hashtable
    Private Shared ReadOnly _Lock As New Object
    ''' <summary>
    ''' Held around each build-and-send, so only one instance at a time builds a tracking request
    ''' and sends it.
    ''' </summary>
    Private Shared ReadOnly _SendLock As New Object
    ''' <summary>
    ''' Every Start call replaces it, and the worker reads it later, so an instance should carry one
    ''' job at a time.
    ''' </summary>
    Private m_objEventArgs As DeductEventArgs
    ''' <summary>
    ''' Wastage never changes local stock here. When bIRCSend is on and the stock record exists, it
    ''' only forwards the quantity and reason code to tracking, keyed by price lookup code. A
    ''' set-value request just raises OnComplete with Nothing.
    ''' </summary>
    Private Sub DoWorkWastage()
        If m_objEventArgs.m_bValueIsSETValueNotDeduction = False Then
            If m_objEventArgs.m_bIRCSend Then
                'do not change stock here, just send IRC
                Dim StockRec As cPluStockRec = (New cPluStock).GetStockRec(m_eType, m_lCountDownOffset)
                If StockRec IsNot Nothing Then
                    SyncLock _SendLock
                        ' A new cTracking is made for each send and disconnected before the lock
                        ' is released.
                        Dim objTrack As New cTracking
                        'TCP IP style
                        Dim objPLUStock As New EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData
                        objPLUStock.AddItem(ePLUItemType.PriceLookupCode, Now, m_lOriginalPLU, m_dQtyToDeduct, m_lReasonCode, cPluStockBuffer.BufferForPlu(m_lOriginalPLU), m_objEventArgs.m_eKeyboardChange)
                        objTrack.DeductStockQtyAdvanced(objPLUStock, Nothing, gblOptions.cThisECR, False, gblOptions.szAppPath)
                        objTrack.Disconnect()
                    End SyncLock
                End If
            End If
            RaiseEvent OnComplete(Me, m_objEventArgs)
        Else
            RaiseEvent OnComplete(Me, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Only records the job's target; nothing runs until StartProcess or StartWastage is called.
    ''' </summary>
    Public Sub New(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lCountDownOffset As Long, ByVal dQtyToDeduct As Double, ByVal dtDateTime As Date, ByVal szAppPath As String, ByVal lOriginalPLU As Long)
        m_eType = eType
        m_dQtyToDeduct = dQtyToDeduct
        m_lCountDownOffset = lCountDownOffset
        m_dtDateTime = dtDateTime
        m_szAppPath = szAppPath
        m_lOriginalPLU = lOriginalPLU
    End Sub

    ''' <summary>
    ''' Advanced set-value writes the quantity locally and keeps the record for DoWorkNew. Advanced
    ''' deduction leaves local stock alone, hands the send to a cTracking.DeductStock started here,
    ''' and raises OnComplete at once. Non-advanced deduction changes the local record, stamped with
    ''' the parts of m_dtDateTime.
    ''' </summary>
    Private Sub DoNonThreadPart()
        Dim objPluStock As New cPluStock
        If m_objEventArgs.m_bAdvancedSystem Then
            If m_objEventArgs.m_bValueIsSETValueNotDeduction Then
                m_objEventArgs.m_StockRec = objPluStock.SetQty(m_eType, m_lCountDownOffset, m_dQtyToDeduct)
                cLog.Log(m_szAppPath, cLog.eLogType.PLUCountDown, "DeductThread Got Value From Master PLU: " & m_lCountDownOffset & " Qty: " & m_dQtyToDeduct)
            Else
                If m_objEventArgs.m_bIRCSend Then
                    'do not change stock here, just send IRC
                    Dim StockRec As cPluStockRec = objPluStock.GetStockRec(m_eType, m_lCountDownOffset)
                    If StockRec IsNot Nothing Then
                        SyncLock _SendLock
                            cLog.Log(m_szAppPath, cLog.eLogType.PLUCountDown, "DeductThread Sending To Master PLU: " & m_lOriginalPLU & " Qty: " & m_dQtyToDeduct)
                            Dim objPLUStockData As New EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData
                            objPLUStockData.AddItem(ePLUItemType.PLUAlternativePSI, Now, m_lOriginalPLU, m_dQtyToDeduct, 0, cPluStockBuffer.BufferForPlu(m_lOriginalPLU), m_objEventArgs.m_eKeyboardChange)
                            Dim objDS As New cTracking.DeductStock(objPLUStockData, gblOptions.cThisECR, gblOptions.szAppPath)
                            objDS.Start()
                        End SyncLock
                    End If
                End If
                ' This sits outside the IRC test, so advanced deductions complete even when
                ' bIRCSend is off or no record exists.
                RaiseEvent OnComplete(Me, m_objEventArgs)
            End If
        Else
            'NOT Advanced
            m_objEventArgs.m_StockRec = objPluStock.DeductQtyIfExists(m_eType, m_lCountDownOffset, m_dQtyToDeduct, m_dtDateTime.Day, m_dtDateTime.Month, m_dtDateTime.Year, m_dtDateTime.Hour, m_dtDateTime.Minute, m_dtDateTime.Second)
        End If
    End Sub
    ''' <summary>
    ''' Second half of StartProcess, run inline or on a worker. With a record and the advanced flag,
    ''' it pushes the quantity to tracking and adopts the balance that comes back. Without the
    ''' advanced flag, it decides the keyboard change, raises OnComplete, and only then broadcasts
    ''' the new quantity to other terminals.
    ''' </summary>
    Private Sub DoWorkNew()
        If m_objEventArgs.m_StockRec IsNot Nothing Then
            If m_objEventArgs.m_bAdvancedSystem Then
                If m_objEventArgs.m_bIRCSend Then
                    Dim objBR As cPluStockQtyBalance.cEngine.cBalanceRec = Nothing
                    SyncLock _SendLock
                        Dim objTrack As New cTracking
                        'TCP IP style
                        Dim objPLUStock As New EposComms.cTCPClient2.cSetAdvancedPLUStockQtyData
                        objPLUStock.AddItem(ePLUItemType.PLUAlternativePSI, Now, m_lCountDownOffset, m_dQtyToDeduct, 0, cPluStockBuffer.BufferForPlu(m_lCountDownOffset), m_objEventArgs.m_eKeyboardChange)
                        Dim lst As ArrayList = objTrack.DeductStockQtyAdvanced(objPLUStock, Nothing, gblOptions.cThisECR, False, gblOptions.szAppPath)
                        ' Only the first balance record is used; an empty or missing list leaves
                        ' objBR Nothing and the local quantity unchanged.
                        If lst IsNot Nothing AndAlso lst.Count >= 1 Then
                            objBR = DirectCast(lst.Item(0), cPluStockQtyBalance.cEngine.cBalanceRec)
                        End If
                        objTrack.Disconnect()
                    End SyncLock
                    If objBR IsNot Nothing AndAlso objBR.m_bError = False Then
                        ' Example: a local 5 and a returned balance of 3 sets and persists 3; an
                        ' equal balance writes nothing and flags the handler to skip the keyboard
                        ' update.
                        If m_objEventArgs.m_StockRec.PluCountDownQty <> objBR.m_dBalance Then
                            m_objEventArgs.m_StockRec.PluCountDownQty = objBR.m_dBalance
                            Dim objPS As New cPluStock
                            objPS.UpdateCountDownQty(m_objEventArgs.m_StockRec.m_lOffset, m_objEventArgs.m_StockRec.PluCountDownQty, m_objEventArgs.m_StockRec.m_eType)
                        Else
                            m_objEventArgs.m_bIgnoreKeyboardUpdate = True
                        End If
                    End If
                Else
                    m_objEventArgs.m_bCallAPI = True
                End If
                RaiseEvent OnComplete(Me, m_objEventArgs)
            Else
                ' Applies only when no keyboard change was requested. A quantity below 1 with sale
                ' below zero prohibited disables the key. An error correction that leaves a
                ' positive quantity re-enables it and sets m_bCallAPI. A quantity such as 0.5
                ' meets both tests, so with bErrorCorrect the later Enable wins.
                If m_objEventArgs.m_eKeyboardChange = CustomControl.KeyboardControl.eItemChange.NoChange Then
                    If m_objEventArgs.m_StockRec.PluCountDownQty < 1 AndAlso m_objEventArgs.m_StockRec.m_bPhohibitSaleBelowZero Then
                        m_objEventArgs.m_eKeyboardChange = CustomControl.KeyboardControl.eItemChange.Disable
                    End If
                    If m_objEventArgs.m_bErrorCorrect AndAlso m_objEventArgs.m_StockRec.PluCountDownQty > 0 AndAlso m_objEventArgs.m_StockRec.m_bPhohibitSaleBelowZero Then
                        m_objEventArgs.m_eKeyboardChange = CustomControl.KeyboardControl.eItemChange.Enable
                        m_objEventArgs.m_bCallAPI = True
                    End If
                End If

                ' Handlers are told before the broadcast, so they do not wait for the network
                ' sends that follow.
                RaiseEvent OnComplete(Me, m_objEventArgs)
                If m_objEventArgs.m_bIRCSend Then
                    'now do the IRC
                    Dim szMsg As String = cUDPSender.FormatSetPLUStockData( _
                                    4, _
                                    m_lCountDownOffset, _
                                    m_dQtyToDeduct, _
                                    True, _
                                    m_objEventArgs.m_StockRec.m_bPhohibitSaleBelowZero, _
                                    m_objEventArgs.m_StockRec.PluCountDownQty, _
                                    m_eType, _
                                    m_dtDateTime.Day, _
                                    m_dtDateTime.Month, _
                                    m_dtDateTime.Year, _
                                    m_dtDateTime.Hour, _
                                    m_dtDateTime.Minute, _
                                    m_dtDateTime.Second, False, m_objEventArgs.m_bAdvancedSystem, False, False, 0, cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState.Successful, m_objEventArgs.m_eKeyboardChange)
                    Dim ths As New cUDPSender(m_szAppPath, _
                                               cUDPSender.eIRCJobTypes.PluStockUpdate, _
                                               szMsg, _
                                               m_objEventArgs.m_objThisEcr, _
                                               m_objEventArgs.m_bDontBroadcastUDP, _
                                               11000, _
                                               12000)
                    ' m_bCountDownUseTCPIP picks RunJobTCP; otherwise RunJobForTerminals is used.
                    ' Either way the socket is closed afterwards.
                    If m_objEventArgs.m_bCountDownUseTCPIP Then
                        ths.RunJobTCP(False, cLog.eLogType.PLUCountDown, m_objEventArgs.m_bCountDownInLocationOnly, False)
                    Else
                        ths.RunJobForTerminals(False, cLog.eLogType.PLUCountDown, m_objEventArgs.m_bCountDownInLocationOnly)
                    End If
                    ths.CloseSocket()
                End If
            End If
        Else
            ' A missing record is logged only when no send was requested.
            If m_objEventArgs.m_bIRCSend = False Then
                cLog.Log(m_szAppPath, cLog.eLogType.PLUCountDown, "No StockRec For Type: " & CInt(m_eType) & " Offset: " & m_lCountDownOffset)
            End If
            ' The advanced deduction path has already raised OnComplete in DoNonThreadPart.
            If m_objEventArgs.m_bAdvancedSystem = False OrElse m_objEventArgs.m_bValueIsSETValueNotDeduction Then
                RaiseEvent OnComplete(Me, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Wastage entry point. It has the same setup as StartProcess, but takes a reason code and has
    ''' no previous balance or keyboard change, so m_eKeyboardChange keeps its default. There is no
    ''' DoNonThreadPart step, so DoWorkWastage is the whole job.
    ''' </summary>
    Public Function StartWastage(ByVal objThisEcr As cECRRec, _
                   ByVal bDontBroadcastUDP As Boolean, _
                   ByVal bCountDownUseTCPIP As Boolean, _
                   ByVal bCallAPI As Boolean, _
                   ByVal dQtyToDeduct As Double, _
                   ByVal szCallingModule As String, _
                   ByVal bCountDownInLocationOnly As Boolean, _
                   ByVal bIRCSend As Boolean, _
                   ByVal bAdvancedSystem As Boolean, _
                   ByVal bValueIsSETValueNotDeduction As Boolean, _
                   ByVal bOnThread As Boolean, _
                   ByVal lReasonCode As Long, _
                   ByVal eSetAPIState As cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState, _
                    ByVal bErrorCorrect As Boolean) As StartResult
        Dim objRet As New StartResult
        m_objEventArgs = New DeductEventArgs
        With m_objEventArgs
            .m_bCallAPI = bCallAPI
            .m_dQty = dQtyToDeduct
            .m_szCallingModule = szCallingModule
            .m_objThisEcr = objThisEcr
            .m_bDontBroadcastUDP = bDontBroadcastUDP
            .m_bCountDownUseTCPIP = bCountDownUseTCPIP
            .m_bCountDownInLocationOnly = bCountDownInLocationOnly
            .m_bIRCSend = bIRCSend
            .m_bAdvancedSystem = bAdvancedSystem
            .m_bValueIsSETValueNotDeduction = bValueIsSETValueNotDeduction
            .m_eSetAPIState = eSetAPIState
            .m_bErrorCorrect = bErrorCorrect
        End With
        m_lReasonCode = lReasonCode

        ' With bIRCSend on, the cached quantity is reduced here, so IsDisabled and later calls see
        ' the deduction before any send. Disabling needs countdown on, a quantity of 0 or less,
        ' and sale below zero prohibited.
        If bIRCSend Then
            Dim sr As cPluStockRec = GetCacheRec(m_eType, m_lCountDownOffset, dQtyToDeduct, True)
            If sr IsNot Nothing Then
                objRet.m_dStockQty = sr.PluCountDownQty
                If sr.m_bEnablePluCountdown AndAlso sr.PluCountDownQty <= 0 AndAlso sr.m_bPhohibitSaleBelowZero Then
                    objRet.m_bDisableItem = True
                End If
            End If
        End If
        If bOnThread Then
            Dim objTrd As New Thread(New ThreadStart(AddressOf DoWorkWastage))
            ' Lowest priority lets the work yield to the rest of the process, and the caller gets
            ' objRet without waiting.
            objTrd.Priority = ThreadPriority.Lowest
            Try
                objTrd.Start()
            Catch ex As Exception

            End Try
        Else
            DoWorkWastage()
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Keeps a running countdown quantity per record for two seconds between store reads. A new key
    ''' gets a placeholder that expired a day ago, so the first call always reads the store.
    ''' Example: the store holds 10, so deducting 1 gives 9; another deduction of 1 within two
    ''' seconds of the last call gives 8 without a read. Once the entry expires, the store value
    ''' replaces the cached one. If the store returns Nothing or a record without countdown, that
    ''' result is returned but the cache keeps its old entry.
    ''' </summary>
    Private Shared Function GetCacheRec(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffset As Long, ByVal dDeductVal As Double, ByVal bCreate As Boolean) As cPluStockRec
        Dim objRet As cPluStockRec = Nothing
        SyncLock _Lock
            ' The key is the numeric type and offset, for example "2:1501".
            Dim sz As String = CInt(eType) & ":" & lOffset
            If m_objCache.ContainsKey(sz) = False Then
                If bCreate Then
                    objRet = New cPluStockRec
                    With objRet
                        .m_lOffset = lOffset
                        .m_eType = eType
                        .m_dtExpire = Now.AddDays(-1)
                    End With
                    m_objCache.Add(sz, objRet)
                End If
            Else
                objRet = DirectCast(m_objCache.Item(sz), cPluStockRec)
            End If
            If objRet IsNot Nothing Then
                If Date.Compare(Date.Now, objRet.m_dtExpire) > 0 Then
                    objRet = (New cPluStock).GetStockRec(eType, lOffset)
                End If
                If objRet IsNot Nothing AndAlso objRet.m_bEnablePluCountdown Then
                    'must be, the cache is only for pluStockRecs using countdown
                    objRet.m_dtExpire = Date.Now.AddSeconds(2)
                    ' Also runs with dDeductVal 0, as IsDisabled passes, which still pushes the
                    ' expiry two seconds on.
                    objRet.PluCountDownQty -= dDeductVal
                    m_objCache.Item(sz) = objRet
                End If
            End If
        End SyncLock
        Return objRet
    End Function
    ''' <summary>
    ''' Looks without creating, so an unknown key gives False. It uses the same three-part test as
    ''' the Start methods, and passing 0 leaves the cached quantity unchanged.
    ''' </summary>
    Public Shared Function IsDisabled(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffsert As Long) As Boolean
        Dim objRet As Boolean
        Dim sr As cPluStockRec = GetCacheRec(eType, lOffsert, 0, False)
        If sr IsNot Nothing AndAlso sr.m_bEnablePluCountdown AndAlso sr.PluCountDownQty <= 0 AndAlso sr.m_bPhohibitSaleBelowZero Then
            objRet = True
        Else
            objRet = False
        End If
        Return objRet
    End Function
    ''' <summary>
    ''' Sale-side entry point. It fills the event arguments and, when bIRCSend is on, updates the
    ''' cache and StartResult. It then runs DoNonThreadPart on this thread and DoWorkNew inline or
    ''' on a worker. With bOnThread true, it returns before that work ends.
    ''' </summary>
    Public Function StartProcess(ByVal objThisEcr As cECRRec, _
                             ByVal bDontBroadcastUDP As Boolean, _
                             ByVal bCountDownUseTCPIP As Boolean, _
                             ByVal bCallAPI As Boolean, _
                             ByVal dQtyToDeduct As Double, _
                             ByVal szCallingModule As String, _
                             ByVal bCountDownInLocationOnly As Boolean, _
                             ByVal bIRCSend As Boolean, _
                             ByVal bAdvancedSystem As Boolean, _
                                 ByVal bValueIsSETValueNotDeduction As Boolean, _
                                 ByVal bOnThread As Boolean, _
                                 ByVal dPrevBalanceQty As Double, _
                                 ByVal eSetAPIState As cPluStockQtyBalance.cEngine.cBalanceRec.eNotifyApiState, ByVal bErrorCorrect As Boolean, _
                                 ByVal eKeyboardChange As CustomControl.KeyboardControl.eItemChange) As StartResult

        Dim objRet As New StartResult
        m_objEventArgs = New DeductEventArgs
        With m_objEventArgs
            .m_bCallAPI = bCallAPI
            .m_dQty = dQtyToDeduct
            .m_szCallingModule = szCallingModule
            .m_objThisEcr = objThisEcr
            .m_bDontBroadcastUDP = bDontBroadcastUDP
            .m_bCountDownUseTCPIP = bCountDownUseTCPIP
            .m_bCountDownInLocationOnly = bCountDownInLocationOnly
            .m_bIRCSend = bIRCSend
            .m_bAdvancedSystem = bAdvancedSystem
            .m_dPrevBalanceQty = dPrevBalanceQty
            .m_bValueIsSETValueNotDeduction = bValueIsSETValueNotDeduction
            .m_eSetAPIState = eSetAPIState
            .m_bErrorCorrect = bErrorCorrect
            .m_eKeyboardChange = eKeyboardChange
        End With

        If bIRCSend Then
            Dim sr As cPluStockRec = GetCacheRec(m_eType, m_lCountDownOffset, dQtyToDeduct, True)
            If sr IsNot Nothing Then
                objRet.m_dStockQty = sr.PluCountDownQty
                If sr.m_bEnablePluCountdown AndAlso sr.PluCountDownQty <= 0 AndAlso sr.m_bPhohibitSaleBelowZero Then
                    objRet.m_bDisableItem = True
                    ' Setting Disable here means DoWorkNew's own check, which runs only on
                    ' NoChange, leaves the value alone.
                    m_objEventArgs.m_eKeyboardChange = CustomControl.KeyboardControl.eItemChange.Disable
                End If
                ' Re-enable is decided from the cached quantity, and only when no change has been
                ' set yet; the rule matches the non-advanced check in DoWorkNew.
                If m_objEventArgs.m_eKeyboardChange = CustomControl.KeyboardControl.eItemChange.NoChange AndAlso m_objEventArgs.m_bErrorCorrect AndAlso _
                    sr.PluCountDownQty > 0 AndAlso sr.m_bPhohibitSaleBelowZero Then
                    m_objEventArgs.m_eKeyboardChange = CustomControl.KeyboardControl.eItemChange.Enable
                    m_objEventArgs.m_bCallAPI = True
                End If
            End If
        End If
        ' Runs on the caller's thread, because DoWorkNew depends on the m_StockRec it stores, and
        ' the advanced deduction path completes here.
        DoNonThreadPart()

        If bOnThread Then
            Dim objTrd As New Thread(New ThreadStart(AddressOf DoWorkNew))
            objTrd.Priority = ThreadPriority.Lowest
            Try
                objTrd.Start()
            Catch ex As Exception

            End Try
        Else
            DoWorkNew()
        End If
        Return objRet
    End Function

End Class
