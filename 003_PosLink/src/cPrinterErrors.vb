' Queues printer print failures, kitchen-video (KV) send failures, plain error messages and
' per-printer paper status in shared collections, all guarded by one lock. Producers on any thread
' call the shared Add methods, which drop their input unless StartWatcher has set the shared
' running flag. StartWatcher then runs a background loop that takes at most one item from each
' queue per pass and polls for undispatched paper statuses. Each item goes to a Safe method, which
' re-enters itself on the base form's UI thread through Invoke and shows a blocking dialog. The
' loop handles one error at a time.
Imports EposDatabase

Public Class cPrinterErrors
    ''' <summary>
    ''' Carries a paper status to OnStatusChange handlers. A handler sets CancelMessage to True to
    ''' suppress the built-in dialog, because SafeShowStatus reads the flag back after raising the
    ''' event.
    ''' </summary>
    Public Class PrinterErrorEventArgs
        Inherits EventArgs

        Private m_objStatus As cPaperStatus
        Private m_bCancelMessage As Boolean

        Public ReadOnly Property Status() As cPaperStatus
            Get
                Return m_objStatus
            End Get
        End Property
        Public Property CancelMessage() As Boolean
            Get
                Return m_bCancelMessage
            End Get
            Set(ByVal value As Boolean)
                m_bCancelMessage = value
            End Set
        End Property

        Public Sub New(ByVal objStatus As cPaperStatus, ByVal bCancelMessage As Boolean)

            MyBase.New()

            m_objStatus = objStatus
            m_bCancelMessage = bCancelMessage

        End Sub
    End Class
    ''' <summary>
    ''' Plain record built by AddErrorMessage. SafeShowErrorMsg passes m_iAutoCloseTimeOut straight
    ''' to the message box.
    ''' </summary>
    Public Class cErrorMsg
        Public m_lPrinterNo As Long
        Public m_szTitle As String
        Public m_szError As String
        Public m_iAutoCloseTimeOut As Integer
    End Class
    ''' <summary>
    ''' One entry per printer, kept in m_arrPrinterStatus. When m_bDispatched is False, the current
    ''' status has not yet been handed to the watcher loop.
    ''' </summary>
    Public Class cPaperStatus
        Public m_iPrinterNo As Integer
        Public m_eStatus As cPrintDocument.eNumPrinterPaperStatus
        Public m_bDispatched As Boolean
        Public m_szPrinterDesc As String
    End Class
    ''' <summary>
    ''' Signatures used with Control.Invoke so each Safe method can call itself again on the UI
    ''' thread with the same argument.
    ''' </summary>
    Private Delegate Sub DelegateShowError(ByVal objDocument As cPrintDocument)
    Private Delegate Sub DelegateShowErrorMsg(ByVal objError As cErrorMsg)
    Private Delegate Sub DelegateShowStatus(ByVal objStatus As cPaperStatus)
    Private Delegate Sub DelegateShowKVError(ByVal objDocument As cKVDocument)

    ''' <summary>
    ''' A single lock serialises every change to all four collections, so producers and the watcher
    ''' never modify a collection at the same time.
    ''' </summary>
    Private Shared m_objPumpLock As New Object
    Private Shared m_arrPrinterErrors As New ArrayList
    ''' <summary>
    ''' Keyed by printer number, so each printer has at most one status entry and later reports
    ''' update it in place.
    ''' </summary>
    Private Shared m_arrPrinterStatus As New Hashtable
    Private Shared m_arrKVErrors As New ArrayList
    Private Shared m_arrErrorMessages As New ArrayList
    ''' <summary>
    ''' Shared across all instances. It gates every Add and Get call and is the exit condition for
    ''' the watcher loop, so StopWatcher on any instance stops queueing everywhere.
    ''' </summary>
    Private Shared m_bRunning As Boolean = False

    Private m_objWatcherThread As Threading.Thread = Nothing
    Private m_objBaseForm As frmBase
    Private m_szAppPath As String = String.Empty
    Private m_rstPrinters As New cPrinters
    Private m_rstKVs As New cKitchenVideo
    ''' <summary>
    ''' While True, the watcher only sleeps in 2 second steps. Nothing is dequeued or shown, but Add
    ''' calls keep filling the queues.
    ''' </summary>
    Private m_bErrorsSuspended As Boolean = False
    ''' <summary>
    ''' Bound to this instance's Safe methods, so an Invoke runs on the same object with its base
    ''' form, printer caches and events.
    ''' </summary>
    Private InvokeShowError As New DelegateShowError(AddressOf SafeShowError)
    Private InvokeShowKVError As New DelegateShowKVError(AddressOf SafeShowKVError)
    Private InvokeSafeShowStatus As New DelegateShowStatus(AddressOf SafeShowStatus)
    Private InvokeSafeShowErrorMsg As New DelegateShowErrorMsg(AddressOf SafeShowErrorMsg)

    ''' <summary>
    ''' FIFO removal: returns the oldest queued print document and removes it. Returns Nothing when
    ''' the queue is empty or the watcher is not running.
    ''' </summary>
    Public Shared Function GetNextPrinterQueItem() As cPrintDocument
        If m_bRunning = False Then Return Nothing
        Dim objDoc As cPrintDocument = Nothing

        SyncLock m_objPumpLock
            Try
                If m_arrPrinterErrors.Count > 0 Then
                    objDoc = m_arrPrinterErrors(0)
                    m_arrPrinterErrors.RemoveAt(0)
                End If
            Catch ex As Exception
            End Try
        End SyncLock

        Return objDoc

    End Function
    ''' <summary>
    ''' Collects every status whose m_bDispatched flag is False and marks each one dispatched, so
    ''' the next call returns it again only after AddPrinterStatus clears the flag. Returns Nothing,
    ''' not an empty list, when nothing is pending. The SortedList orders the results by printer
    ''' number.
    ''' </summary>
    Public Shared Function GetPaperStatus() As SortedList
        If m_bRunning = False Then Return Nothing
        Dim objStatus As cPaperStatus
        Dim arrStatus As SortedList = Nothing
        SyncLock m_objPumpLock
            Try
                If m_arrPrinterStatus.Count > 0 Then
                    With m_arrPrinterStatus.GetEnumerator
                        While .MoveNext
                            With CType(.Current, DictionaryEntry)
                                objStatus = .Value
                                If Not objStatus.m_bDispatched Then
                                    If arrStatus Is Nothing Then
                                        arrStatus = New SortedList
                                    End If
                                    ' Guards the SortedList against a duplicate key, since Add
                                    ' would throw and the catch would abandon the rest of the
                                    ' scan.
                                    If arrStatus.ContainsKey(objStatus.m_iPrinterNo) = False Then
                                        arrStatus.Add(objStatus.m_iPrinterNo, objStatus)
                                        objStatus.m_bDispatched = True
                                    End If
                                End If
                            End With
                        End While
                    End With
                End If
            Catch ex As Exception
            End Try
        End SyncLock

        Return arrStatus

    End Function
    ''' <summary>
    ''' Same FIFO removal as GetNextPrinterQueItem, applied to the KV failure queue.
    ''' </summary>
    Public Shared Function GetNextKVQueItem() As cKVDocument
        If m_bRunning = False Then Return Nothing
        Dim objDoc As cKVDocument = Nothing

        SyncLock m_objPumpLock
            Try
                If m_arrKVErrors.Count > 0 Then
                    objDoc = m_arrKVErrors(0)
                    m_arrKVErrors.RemoveAt(0)
                End If
            Catch ex As Exception
            End Try
        End SyncLock

        Return objDoc
    End Function
    ''' <summary>
    ''' Same FIFO removal, applied to the plain error message queue.
    ''' </summary>
    Public Shared Function GetNextErrorMsgItem() As cErrorMsg
        If m_bRunning = False Then Return Nothing
        Dim objErrorMsg As cErrorMsg = Nothing

        SyncLock m_objPumpLock
            Try
                If m_arrErrorMessages.Count > 0 Then
                    objErrorMsg = m_arrErrorMessages(0)
                    m_arrErrorMessages.RemoveAt(0)
                End If
            Catch ex As Exception
            End Try
        End SyncLock

        Return objErrorMsg
    End Function
    ''' <summary>
    ''' Counts only the three item queues. Paper statuses are not included, so the watcher polls
    ''' GetPaperStatus separately on every pass.
    ''' </summary>
    Public Shared ReadOnly Property PumpQueLength() As Integer
        Get
            If m_bRunning = False Then Return 0
            Return m_arrPrinterErrors.Count + m_arrKVErrors.Count + m_arrErrorMessages.Count
        End Get
    End Property
    Public Shared Sub AddErrorDocument(ByVal objDoc As cPrintDocument)
        If m_bRunning = False Then Exit Sub
        SyncLock m_objPumpLock
            Try
                m_arrPrinterErrors.Add(objDoc)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Packs the arguments into a cErrorMsg and appends it. SafeShowErrorMsg later shows it with
    ''' the given auto-close timeout.
    ''' </summary>
    Public Shared Sub AddErrorMessage(ByVal lPrinterNo As Long, ByVal szTitle As String, ByVal szError As String, ByVal iAutoCloseTimeOut As Integer)
        If m_bRunning = False Then Exit Sub
        SyncLock m_objPumpLock
            Try
                Dim objError As New cErrorMsg
                objError.m_lPrinterNo = lPrinterNo
                objError.m_szTitle = szTitle
                objError.m_szError = szError
                objError.m_iAutoCloseTimeOut = iAutoCloseTimeOut
                m_arrErrorMessages.Add(objError)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Example for printer 3: the first report of ePaperLow creates an entry with m_bDispatched
    ''' False, so a dialog appears on the next pass. Repeated ePaperLow reports change nothing, so
    ''' no repeat dialog. A later eOK updates the status but leaves the flag alone, so recovery is
    ''' silent. A later ePaperOut differs, so the flag is cleared and a dialog appears again. A
    ''' first report of eOK is stored as already dispatched and never shown.
    ''' </summary>
    Public Shared Sub AddPrinterStatus(ByVal eStatus As cPrintDocument.eNumPrinterPaperStatus, ByVal objPrinter As cPrintersRec)

        If m_bRunning = False Then Exit Sub
        If objPrinter Is Nothing Then Exit Sub

        SyncLock m_objPumpLock
            Try
                Dim obj As cPaperStatus
                If m_arrPrinterStatus.ContainsKey(objPrinter.m_lPrinterNo) Then
                    obj = m_arrPrinterStatus(objPrinter.m_lPrinterNo)
                    If obj.m_eStatus <> eStatus Then
                        obj.m_eStatus = eStatus
                        If eStatus <> cPrintDocument.eNumPrinterPaperStatus.eOK Then
                            obj.m_bDispatched = False
                        End If
                    End If
                Else
                    obj = New cPaperStatus
                    obj.m_szPrinterDesc = objPrinter.Description
                    obj.m_iPrinterNo = objPrinter.m_lPrinterNo
                    obj.m_eStatus = eStatus
                    If eStatus <> cPrintDocument.eNumPrinterPaperStatus.eOK Then
                        obj.m_bDispatched = False
                    Else
                        obj.m_bDispatched = True
                    End If
                    m_arrPrinterStatus.Add(objPrinter.m_lPrinterNo, obj)
                End If
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' KV overload. It queues to the separate KV list, which GetNextKVQueItem drains.
    ''' </summary>
    Public Shared Sub AddErrorDocument(ByVal objDoc As cKVDocument)
        If m_bRunning = False Then Exit Sub
        SyncLock m_objPumpLock
            Try
                m_arrKVErrors.Add(objDoc)
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' Clears the shared running flag before ending the thread, so Add and Get calls stop at once.
    ''' Does nothing if this instance never created a thread.
    ''' </summary>
    Public Sub StopWatcher()
        If m_objWatcherThread IsNot Nothing Then
            m_bRunning = False
            cUtilities.AbortThread(m_objWatcherThread)
        End If
    End Sub
    ''' <summary>
    ''' Stops any earlier thread first, so a second call replaces the watcher instead of adding
    ''' another. The flag is set before Start, because the loop exits at once when it is False. If
    ''' Start throws, the flag is cleared again.
    ''' </summary>
    Public Sub StartWatcher(ByVal objBaseForm As frmBase, ByVal objThreadPriority As System.Threading.ThreadPriority, ByVal szAppPath As String)
        m_objBaseForm = objBaseForm
        m_szAppPath = szAppPath
        StopWatcher()
        m_objWatcherThread = New Threading.Thread(AddressOf GetPrinterErrors)
        m_objWatcherThread.Name = "GetPrinterErrors Thread"
        m_objWatcherThread.Priority = objThreadPriority
        m_bRunning = True
        Try
            m_objWatcherThread.Start()
        Catch ex As Exception
            m_bRunning = False
        End Try
    End Sub
    Public Property ErrorsSuspended() As Boolean
        Get
            Return m_bErrorsSuspended
        End Get
        Set(ByVal Value As Boolean)
            m_bErrorsSuspended = Value
        End Set
    End Property
    ''' <summary>
    ''' On each pass: if no items are queued, sleep 3 seconds; otherwise take one printer document,
    ''' one KV document and one message, in that order. Then show any pending paper statuses. Each
    ''' Safe call blocks until its dialog closes, so a backlog is worked through one dialog at a
    ''' time.
    ''' </summary>
    Private Sub GetPrinterErrors()

        Dim objDocument As cPrintDocument
        Dim objKV As cKVDocument
        Dim arrStatus As SortedList
        Dim objError As cErrorMsg

        While m_bRunning
            If Not Me.ErrorsSuspended Then
                If PumpQueLength < 1 Then
                    Threading.Thread.Sleep(3000)
                Else
                    objDocument = GetNextPrinterQueItem()
                    ' The dequeue returns Nothing once stopped, so this check leaves the thread
                    ' instead of showing more dialogs after StopWatcher.
                    If Not m_bRunning Then Exit Sub
                    If objDocument IsNot Nothing Then
                        SafeShowError(objDocument)
                    End If
                    objKV = GetNextKVQueItem()
                    If objKV IsNot Nothing Then
                        SafeShowKVError(objKV)
                    End If
                    objError = GetNextErrorMsgItem()
                    If objError IsNot Nothing Then
                        SafeShowErrorMsg(objError)
                    End If
                End If
                arrStatus = GetPaperStatus()
                Dim objStatus As cPaperStatus
                If arrStatus IsNot Nothing Then
                    ' Enumerating the SortedList yields DictionaryEntry pairs in ascending printer
                    ' number, so status dialogs appear in that order.
                    With arrStatus.GetEnumerator
                        While .MoveNext
                            With CType(.Current, DictionaryEntry)
                                objStatus = .Value
                            End With
                            SafeShowStatus(objStatus)
                        End While
                    End With
                End If
            Else
                System.Threading.Thread.Sleep(2000)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Off the UI thread it re-invokes itself through the base form. With no base form it runs on
    ''' the calling thread. The backup printer comes from the failing printer's backup method. It is
    ''' dropped when it is the document's own printer or is not in the cache.
    ''' </summary>
    Private Sub SafeShowError(ByVal objDocument As cPrintDocument)
        Dim bDoInvoke As Boolean = False

        If Not m_bRunning Then Exit Sub
        If m_objBaseForm IsNot Nothing Then
            bDoInvoke = m_objBaseForm.InvokeRequired
        End If

        If bDoInvoke Then
            Try
                m_objBaseForm.Invoke(InvokeShowError, New Object() {objDocument})
            Catch ex As Exception
            End Try
        Else

            Dim objPrinter As cPrintersRec = m_rstPrinters.FindCache(objDocument.PrinterNo)
            Dim szLastError As String
            Dim lBackupPrinterNo As Integer = 0
            Dim objBackupPrinter As cPrintersRec = Nothing

            ' An unknown printer leaves before OnErrorStart, so no events are raised and the
            ' document is discarded.
            If objPrinter Is Nothing Then Exit Sub

            Select Case objPrinter.m_eBackupMethod
                Case cPrinters.eNumBackupMethod.eNoBackupPrinter
                    lBackupPrinterNo = 0
                Case cPrinters.eNumBackupMethod.eBackupToReceiptPrinter
                    lBackupPrinterNo = gblOptions.cThisECR.ReceiptPrinter
                Case cPrinters.eNumBackupMethod.eBackupToSpecificPrinter
                    lBackupPrinterNo = objPrinter.m_iBackupPrinterNo
            End Select

            If lBackupPrinterNo > 0 Then
                If lBackupPrinterNo <> objDocument.PrinterNo Then
                    objBackupPrinter = m_rstPrinters.FindCache(lBackupPrinterNo)
                Else
                    objBackupPrinter = Nothing
                End If
            Else
                objBackupPrinter = Nothing
            End If

            szLastError = objDocument.LastError
            Dim bErrorSemaphoreSetByMe As Boolean = False

            ' OnErrorStart and OnErrorComplete bracket the whole dialog loop, so handlers see one
            ' start and one end for each failed document.
            RaiseEvent OnErrorStart(Me, New EventArgs)

            ' The dialog repeats until an action resolves the document: Cancel, a redirect with a
            ' chosen printer, Retry, or a confirmed backup print. View, a declined redirect and a
            ' declined backup print all return to the same dialog.
            Do While Not bErrorSemaphoreSetByMe
                Dim objMsgBox As New frmMsgBox("Error With Printer " & objPrinter.Description, szLastError)
                Dim eBtn As frmPopupBase.eButtonSelected
                cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Error With Printer " & objPrinter.m_lPrinterNo & " - " & objPrinter.Description & ", " & szLastError)
                objMsgBox.SizeToFit = True

                ' Outside food-service mode the dialog offers Cancel, Redirect, Retry and View,
                ' plus a backup button when a backup printer resolved. Food-service mode shows
                ' only OK in slot 1, which is handled like Cancel and ends the loop without
                ' reprinting.
                If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.ePosFoodService Then
                    objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objMsgBox.ButtonText(1, "Cancel")
                    objMsgBox.ButtonText(2, "Redirect")
                    objMsgBox.ButtonText(3, "Retry")
                    objMsgBox.ButtonText(4, "View")
                    If objBackupPrinter IsNot Nothing Then
                        objMsgBox.ButtonText(5, "Print To Backup")
                    End If
                Else
                    objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objMsgBox.ButtonText(1, "OK")
                End If

                objMsgBox.ShowDialog(m_objBaseForm)

                ' A dialog that ends with DialogResult.Cancel is handled as button 3 (Retry), so
                ' the document is reprinted rather than dropped.
                If objMsgBox.DialogResult = DialogResult.Cancel Then
                    eBtn = frmPopupBase.eButtonSelected.eButton3
                Else
                    eBtn = objMsgBox.ButtonSelected
                End If

                objMsgBox.Dispose()
                objMsgBox = Nothing

                Select Case eBtn
                    Case frmPopupBase.eButtonSelected.eButton1
                        cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Button1 Selected Cancel")
                        bErrorSemaphoreSetByMe = True

                    Case frmPopupBase.eButtonSelected.eButton2
                        cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Button2 Selected Redirect")
                        Dim lChosenPrinter As Long = -1
                        Dim frmRedirect As New frmPrinterRedirect
                        cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Showing Redirect")
                        frmRedirect.TopMost = True
                        frmRedirect.BringToFront()
                        frmRedirect.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                        frmRedirect.ShowDialog(m_objBaseForm)
                        Dim eButton As DialogResult = frmRedirect.DialogResult
                        lChosenPrinter = frmRedirect.m_iSelectedPrinterNo
                        frmRedirect.Dispose()
                        ' -1 means no printer was picked. Only a confirmed pick rewrites the
                        ' document's printer number before reprinting. Otherwise the loop shows
                        ' the error again.
                        If eButton = DialogResult.OK AndAlso lChosenPrinter <> -1 Then
                            cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Redirect To Printer " & lChosenPrinter & " Selected")
                            objDocument.PrinterNo = lChosenPrinter
                            objDocument.PrintOnThread(gblOptions.szAppPath, gblOptions.cThisECR)
                            bErrorSemaphoreSetByMe = True
                        End If

                    Case frmPopupBase.eButtonSelected.eButton3
                        cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Button3 Selected Retry")
                        objDocument.PrintOnThread(gblOptions.szAppPath, gblOptions.cThisECR)
                        bErrorSemaphoreSetByMe = True

                    Case frmPopupBase.eButtonSelected.eButton4
                        cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Button4 Selected View")
                        ' Documents with no lines have nothing to view, so the loop simply shows
                        ' the error dialog again.
                        If objDocument.Lines > 0 Then
                            Dim frmView As New frmViewReceipt(objDocument, False, False)
                            frmView.TopMost = True
                            frmView.BringToFront()
                            frmView.ShowDialog(m_objBaseForm)
                            frmView.Dispose()
                        End If

                    Case frmPopupBase.eButtonSelected.eButton5
                        cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Button5 Selected Print To Backup")
                        If objBackupPrinter IsNot Nothing Then
                            Dim objMsg As New frmMsgBox("Redirect", "Redirect Document To Backup Printer" & vbCrLf & objBackupPrinter.Description)
                            cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Redirect,Redirect Document To Backup Printer" & vbCrLf & objBackupPrinter.Description)
                            objMsg.initOKCancel()
                            objMsg.ShowDialog(m_objBaseForm)
                            ' Button 1 of the OK/Cancel box is the confirmation. Only then is the
                            ' document retargeted to the backup printer and printed.
                            If objMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                                objDocument.PrinterNo = objBackupPrinter.m_lPrinterNo
                                objDocument.PrintOnThread(gblOptions.szAppPath, gblOptions.cThisECR)
                                bErrorSemaphoreSetByMe = True
                            End If
                            objMsg.Dispose()
                        End If

                End Select
            Loop

            RaiseEvent OnErrorComplete(Me, New EventArgs)

        End If
    End Sub
    ''' <summary>
    ''' Same UI-thread marshalling as SafeShowError. Shows one OK box with the queued title, text
    ''' and timeout, and logs it.
    ''' </summary>
    Private Sub SafeShowErrorMsg(ByVal objError As cErrorMsg)
        Dim bDoInvoke As Boolean = False

        If Not m_bRunning Then Exit Sub
        If m_objBaseForm IsNot Nothing Then
            bDoInvoke = m_objBaseForm.InvokeRequired
        End If

        If bDoInvoke Then
            Try
                m_objBaseForm.Invoke(InvokeSafeShowErrorMsg, New Object() {objError})
            Catch ex As Exception
            End Try
        Else
            Dim objMsgBox As New frmMsgBox(objError.m_szTitle, objError.m_szError)
            cLog.Log(m_szAppPath, cLog.eLogType.eMessages, objError.m_szTitle & "," & objError.m_szError)
            objMsgBox.SizeToFit = True
            objMsgBox.AutoCloseTimeOut = objError.m_iAutoCloseTimeOut
            objMsgBox.initOK()
            objMsgBox.ShowDialog(m_objBaseForm)
            objMsgBox.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' These events are raised on whichever thread runs the Safe method body. That is the UI thread
    ''' when a base form is set and Invoke was required.
    ''' </summary>
    Public Event OnStatusChange(ByVal sender As Object, ByVal e As PrinterErrorEventArgs)
    Public Event OnErrorStart(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnErrorComplete(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Handlers of OnStatusChange run first and may cancel the message. Only cover open, paper low
    ''' and paper out produce a dialog; every other status, including eOK, is silent.
    ''' </summary>
    Private Sub SafeShowStatus(ByVal objStatus As cPaperStatus)
        Dim bDoInvoke As Boolean = False

        If Not m_bRunning Then Exit Sub
        If m_objBaseForm IsNot Nothing Then
            bDoInvoke = m_objBaseForm.InvokeRequired
        End If

        If bDoInvoke Then
            Try
                m_objBaseForm.Invoke(InvokeSafeShowStatus, New Object() {objStatus})
            Catch ex As Exception
            End Try
        Else

            Dim bCancelMessage As Boolean = False

            ' The flag starts False, so the built-in dialog shows unless a handler sets
            ' CancelMessage.
            Dim objArgs As New PrinterErrorEventArgs(objStatus, bCancelMessage)
            RaiseEvent OnStatusChange(Me, objArgs)
            bCancelMessage = objArgs.CancelMessage

            If Not bCancelMessage Then

                Dim msg As String = String.Empty
                Select Case objStatus.m_eStatus
                    Case cPrintDocument.eNumPrinterPaperStatus.eCoverOpen
                        msg = "Cover Open"
                    Case cPrintDocument.eNumPrinterPaperStatus.ePaperLow
                        msg = "Paper Low"
                    Case cPrintDocument.eNumPrinterPaperStatus.ePaperOut
                        msg = "Paper Out"
                    Case Else
                        msg = String.Empty
                End Select

                If msg.Length > 0 Then
                    msg = objStatus.m_szPrinterDesc & vbCrLf & msg
                    ' The title is built by cUsrTxt.Txt from a template and the printer number.
                    ' The body is the printer description followed by the status text.
                    Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Printer Status For Printer #1", objStatus.m_iPrinterNo), msg)
                    cLog.Log(m_szAppPath, cLog.eLogType.eMessages, cUsrTxt.Txt("Printer Status For Printer #1", objStatus.m_iPrinterNo) & "," & msg)
                    objMsgBox.SizeToFit = True
                    objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objMsgBox.initOK()
                    objMsgBox.ShowDialog(m_objBaseForm)
                    objMsgBox.Dispose()
                    objMsgBox = Nothing
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Resolves a fallback from the KV's backup method. eKVBackup reads a backup KV number from
    ''' m_lBackupPrinterNo, ePrinterBackup reads a printer number from it, and any other method uses
    ''' this ECR's receipt printer.
    ''' </summary>
    Private Sub SafeShowKVError(ByVal objDocument As cKVDocument)
        Dim bDoInvoke As Boolean = False

        If Not m_bRunning Then Exit Sub
        If m_objBaseForm IsNot Nothing Then
            bDoInvoke = m_objBaseForm.InvokeRequired
        End If

        If bDoInvoke Then
            Try
                m_objBaseForm.Invoke(InvokeShowKVError, New Object() {objDocument})
            Catch ex As Exception
            End Try
        Else
            Dim objCSys As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings)
            Dim objKV As cKitchenVideoRec = m_rstKVs.FindCache(objDocument.KVNo)
            Dim szLastError As String
            Dim lBackupPrinterNo As Integer = 0
            Dim lBackupKVNo As Integer = 0
            Dim objPrinter As cPrintersRec = Nothing
            Dim objBackupKV As cKitchenVideoRec = Nothing

            If objKV IsNot Nothing Then
                Select Case objKV.m_eBackupMethod
                    Case cKitchenVideoRec.eKVBackupMethod.eKVBackup
                        lBackupKVNo = objKV.m_lBackupPrinterNo
                    Case cKitchenVideoRec.eKVBackupMethod.ePrinterBackup
                        lBackupPrinterNo = objKV.m_lBackupPrinterNo
                    Case Else
                        lBackupPrinterNo = gblOptions.cThisECR.ReceiptPrinter
                End Select
            Else
                ' For a KV not found in the cache, the document goes to a local receipt with
                ' printer number 0 and no dialog is shown.
                objDocument.SendToKVsLocalReceipt(0, objCSys.CurrencySymbol)
                Exit Sub
            End If

            If lBackupKVNo > 0 Then
                If lBackupKVNo <> objDocument.KVNo Then
                    objBackupKV = m_rstKVs.FindCache(lBackupKVNo)
                Else
                    objBackupKV = Nothing
                End If
            Else
                objBackupKV = Nothing
            End If

            ' A backup printer linked to an ECR is kept only if that ECR is found in the cIRCFile
            ' cache. Otherwise no printer button is offered.
            If lBackupPrinterNo > 0 Then
                objPrinter = m_rstPrinters.FindCache(lBackupPrinterNo)
                If objPrinter IsNot Nothing Then
                    If objPrinter.PrinterLinksToECR Then
                        If New cIRCFile().FindCache(objPrinter.m_iAttachedToECR) Is Nothing Then
                            objPrinter = Nothing
                        End If
                    End If
                End If
            Else
                objPrinter = Nothing
            End If

            szLastError = objDocument.LastError

            Dim bFinished As Boolean = False
            ' Buttons 1 and 2 are fixed as Cancel and Retry. Backup targets take the next free
            ' slots. Example: with both a backup KV and a backup printer, the KV gets button 3 and
            ' the printer button 4. With only a printer, it gets button 3. The -1 values mark an
            ' absent option.
            Dim iButton_SendToBackupKV As Integer = -1
            Dim iButton_SendToBackupPrinter As Integer = -1
            Dim iDynamicButtonNo As Integer = 3

            While Not bFinished

                Dim objMsgBox As New frmMsgBox("Error With KV " & objKV.Description, szLastError)
                Dim eBtn As frmPopupBase.eButtonSelected
                Dim bRedirect As Boolean = False

                cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "Error With KV " & objKV.Description & "," & szLastError)
                objMsgBox.SizeToFit = True
                objMsgBox.ButtonText(1, "Cancel")
                objMsgBox.ButtonText(2, "Retry")

                If objBackupKV IsNot Nothing Then
                    objMsgBox.ButtonText(iDynamicButtonNo, "Send To " & objBackupKV.Description)
                    iButton_SendToBackupKV = iDynamicButtonNo
                    iDynamicButtonNo += 1
                End If

                If objPrinter IsNot Nothing Then
                    objMsgBox.ButtonText(iDynamicButtonNo, "Send To " & objPrinter.Description)
                    iButton_SendToBackupPrinter = iDynamicButtonNo
                    iDynamicButtonNo += 1
                End If

                ' When a backup printer exists and the KV has AutoBackupRedirect set, the dialog
                ' is skipped and the printer path is taken directly. The info box below then
                ' reports the redirect.
                If iButton_SendToBackupPrinter <> -1 Then
                    If objKV.AutoBackupRedirect Then
                        bRedirect = True
                    End If
                End If

                If bRedirect = False Then
                    objMsgBox.SizeToFit = True
                    objMsgBox.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    objMsgBox.ShowDialog(m_objBaseForm)
                    ' A Cancel dialog result is handled as button 2 (Retry), so the document is
                    ' resent to the same KV.
                    If objMsgBox.DialogResult = DialogResult.Cancel Then
                        eBtn = frmPopupBase.eButtonSelected.eButton2
                    Else
                        eBtn = objMsgBox.ButtonSelected
                    End If
                Else
                    ' The recorded button number is used as the selection, so the Case Else checks
                    ' below match it against iButton_SendToBackupPrinter.
                    eBtn = iButton_SendToBackupPrinter
                End If

                objMsgBox.Dispose()
                objMsgBox = Nothing

                Select Case eBtn
                    Case frmPopupBase.eButtonSelected.eButton1
                        bFinished = True

                    Case frmPopupBase.eButtonSelected.eButton2
                        objDocument.SendToKV(True)
                        bFinished = True

                    Case Else
                        Dim szRedirectMessage As String = String.Empty

                        If eBtn = iButton_SendToBackupKV Then
                            ' The document's KV number is rewritten to the backup KV before
                            ' sending, so the resend goes to the backup display.
                            objDocument.KVNo = objBackupKV.m_lKVNo
                            objDocument.SendToKV(gblOptions.szAppPath, gblOptions.cThisECR, True, True, False)
                            If bRedirect Then
                                szRedirectMessage = "KV " & objKV.m_lKVNo & " Redirected To " & objBackupKV.FormattedDescriptionWithNumber
                            End If
                            bFinished = True
                        End If

                        If eBtn = iButton_SendToBackupPrinter Then
                            ' Sends the order to a receipt on the backup printer. A redirect
                            ' message is built only when the dialog was skipped.
                            objDocument.SendToKVsLocalReceipt(lBackupPrinterNo, objCSys.CurrencySymbol)
                            If objPrinter IsNot Nothing Then
                                If bRedirect Then
                                    szRedirectMessage = "KV " & objKV.m_lKVNo & " Redirected To " & objPrinter.FormattedDescriptionWithNumber
                                End If
                            End If
                            bFinished = True
                        End If

                        If szRedirectMessage.Length > 0 Then
                            Dim objRedirect As New frmMsgBox("KV " & objKV.m_lKVNo & " Redirect Info", szRedirectMessage)
                            cLog.Log(m_szAppPath, cLog.eLogType.eMessages, "KV Redirect Info," & szRedirectMessage)
                            ' The info box closes itself after a timeout of 10, selecting button
                            ' 1, so an unattended terminal does not stay blocked.
                            objRedirect.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
                            objRedirect.initOK()
                            objRedirect.BringToFront()
                            objRedirect.TopMost = True
                            objRedirect.ShowDialog(m_objBaseForm)
                            objRedirect.Dispose()
                        End If

                End Select
            End While
        End If
    End Sub

End Class
