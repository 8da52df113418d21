' Builds the terminal's working folder tree under the application path at start-up and prunes old
' or leftover files from it. It then gives thread-marshalling wrappers that run keyboard, function
' bar, layout, focus, report and status bar work on the thread that owns the target control. Each
' wrapper checks its control for Nothing, marshals through Control.Invoke when InvokeRequired is
' set, and otherwise does the work directly. The last group of methods writes terminal, business
' date, receipt, location and tracking master details to the bottom status bar. InitMasterTerminal
' sets the shared cTracking master record and this terminal's IsMaster flag before it refreshes
' the status bar.
Imports System.IO

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Properties"


#End Region

    ''' <summary>
    ''' Every path is built by plain concatenation, so szAppPath must already end with a backslash.
    ''' For example, "C:\Pos\" gives "C:\Pos\Images\", while "C:\Pos" would give "C:\PosImages\".
    ''' Creation runs first and pruning second, so the folders exist before any file in them is
    ''' deleted.
    ''' </summary>
    Public Shared Sub CreateFolders(ByVal szAppPath As String)
        ' Only Nothing is rejected here. Any other string goes straight into the path
        ' concatenations below.
        If (szAppPath Is Nothing) Then Exit Sub  'SAFETY CHECK

        'SET IMAGE FOLDERS
        gblOptions.szImageFolders = szAppPath & "Images\"

        'CREATE THE APPLICATION FOLDERS
        EposDatabase.cUtilities.CreateFolder(szAppPath)
        ' Each parent folder (Journal, StockNetUpdates, Spooler, Themes, Images, LiveStore, Como,
        ' Fiscal and the others) is created on an earlier line than its subfolders. This ordering
        ' works whether or not CreateFolder makes missing intermediate directories. Keep it when
        ' adding nested folders.
        EposDatabase.cUtilities.CreateFolder(szAppPath & "TrackMasterBackup")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "KioskOrders")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "InStoreOrders")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "JournalTracks")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Journal")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Journal\Backup")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Journal\Reset")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "StockNetUpdates")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "StockNetUpdates\Backup")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "SpooledFiles")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "SalesHistory")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "PhotoCache")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Receipts")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Receipts\Current")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "SendReceiptToMaster")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "TodaysTransactions")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ProgramBackup")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "FailedWebVouchers")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "FailedTransactionXML")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "AtreemoToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "PlaytechNeonToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Tracks")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "LogFiles")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Temp")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ResTransactions")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "DataDump")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ClerkMessages")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ClerkMessagesToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "DrinksExchange")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "DrinksExchange\ToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "PosCommands")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Spooler")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Themes")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Themes\ToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Themes\ToDelete")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Themes\ToApply")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Spooler\Failed")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "TracksToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "BackupToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "SqlScripts")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\TablePlan")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\PrinterLogo")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\Keyboard")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\PluNotes")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\Kiosk")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\ReceiptImages")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\KioskScreenSaver")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\ScreenSaver")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Images\RearDisplay")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "SalesDataToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ReportDataToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "JournalDataToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "LoyaltyDataToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "CashLessDataToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "WebOrderStatusToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "HandHeldSalesToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "FailedImages")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ProgSql")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ReceiptHistory")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ReportTotals")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "BioTemplatesToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "FailedTrackComms")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "PlayLinkUpdates")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "TransactionsToSend")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "NoneRoomsSales")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "NoneRoomsSales\Failed")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "ProcessMarkers")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "LiveStore")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "FailedKV") 'WE NEED TO STORE FAILED KV RETURN URLS
        EposDatabase.cUtilities.CreateFolder(szAppPath & "FailedYOYO") 'WE NEED TO STORE FAILED YOYO RETURN XML
        EposDatabase.cUtilities.CreateFolder(szAppPath & "LiveStore\Failed")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "LiveStore\XMLLog")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Como")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Como\Submit")


        EposDatabase.cUtilities.CreateFolder(szAppPath & "Fiscal")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Fiscal\Failed")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "Fiscal\Sent")

        EposDatabase.cUtilities.CreateFolder(szAppPath & "5Loyalty")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "5Loyalty\Submit")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "PLUStock")
        EposDatabase.cUtilities.CreateFolder(szAppPath & "PLUStock\Failed")


        ' Starts from 60 and is lowered to 7 when the terminal runs in
        ' small-device mode.
        Dim iCheckBusDateDays As Integer = 60
        ' The same variable is passed to the Journal "*.txt" prune below, so small devices use 7
        ' where other terminals use 60.
        If (gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice) Then
            iCheckBusDateDays = 7
        End If

        ' Several folders are pruned more than once with different patterns and numbers. DataDump,
        ' LiveStore, WebOrderStatusToSend and PosCommands each get a 0 pass for one pattern and a
        ' non-zero pass for "*.*". Check both calls when changing either.
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "Fiscal\Sent", "*.*", 3)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "FailedYOYO", "*.*", 1)

        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "Images\Keyboard\Temp", "*.*", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "5Loyalty\Submit", "*.*", 20)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "Como\Submit", "*.*", 20)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "StockNetUpdates\Backup", "*.*", 20)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "DataDump", "*.*", 2)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "FailedTrackComms", "*.*", 2)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "FailedWebVouchers", "*.*", 10)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "Journal", "*.txt", iCheckBusDateDays)
        ' Calls that pass szAppPath alone work on the application root itself. Only files matching
        ' the given pattern there are affected, not the folder tree.
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath, "StockNetSendProg_*.txt", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "DataDump", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "ResTransactions", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "ClerkMessagesToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "ClerkMessages", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "PosCommands", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "ProgSql", "*.SQL", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath, "*.SQL", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "Spooler\Failed", "*.PRN", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "SalesDataToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "ReportDataToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "JournalDataToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "TransactionsToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "LoyaltyDataToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "CashLessDataToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "HandHeldSalesToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "WebOrderStatusToSend", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "LiveStore", "*.{d}", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath, "*.Log", 7)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath, "PluStock*.txt", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath, "Receipt-*.txt", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "ReportTotals", "*.{d}", 0)
        ' This "*.*" pass with 30 follows the "*.{d}" pass with 0 on the same folder, so LiveStore
        ' files are treated by both rules in this order.
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "LiveStore", "*.*", 30)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "LiveStore\Failed", "*.*", 30)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "LiveStore\XMLLog", "*.*", 10)

        'UPDATED FOLDERS
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "NoneRoomsSales", "*.*", 10)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "Images\Keyboard\", "*.tmp", 0)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "WebOrderStatusToSend", "*.*", 3)


        '30 days worth of sent receipts on the counter pc
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "SendReceiptToMaster", "*.*", 30)
        EposDatabase.cUtilities.DeleteFilesFromFolder(szAppPath & "PosCommands", "*.*", 30)

        'TIDY UP SAGE GUARDIAN LOG FILES AS THEY ARE MANY
        EposDatabase.cUtilities.DeleteFilesFromFolder("C:\SagePay\Guardian\logfiles", "*.*", 40)
        ' These two paths are fixed absolute paths, not built from szAppPath, so they are pruned
        ' whatever application path is passed in.
        EposDatabase.cUtilities.DeleteFilesFromFolder("C:\SagePay\Guardian\logfiles\old", "*.*", 40)

        'KV DELETE ANY FAILED KV PAY AY RETURN URL
        cKVPassControl.DeleteAllFailedKVDocs()

        ' Log clean-up is handed to the logging class with the same application path, after all
        ' the folder-level pruning above.
        EposDatabase.cLog.ClearOldLogFiles(szAppPath)

        'lets just tidy up the other date folder directories...
        Dim szDirs() As String = Nothing

        ' A failure to list the StockNetUpdates subfolders is reported through DoAssert and leaves
        ' szDirs as Nothing. The loop below is then skipped, and start-up carries on without
        ' raising.
        Try
            szDirs = EposDatabase.cUtilities.GetDirectories(szAppPath & "StockNetUpdates", "")
        Catch ex As Exception
            DoAssert(ex)
            szDirs = Nothing
        End Try

        If (Not szDirs Is Nothing AndAlso szDirs.Length > 0) Then
            Dim s As String
            For Each s In szDirs
                ' The Backup subfolder is matched case-insensitively by its last path segment and
                ' is left alone. Its files are already pruned with 20 above.
                If (Path.GetFileNameWithoutExtension(s).ToLower <> "backup") Then

                    ' A dated subfolder with no files is removed outright. One that still has
                    ' files only has them pruned with 30, so the folder itself is removed on a
                    ' later run once it is empty.
                    If (EposDatabase.cUtilities.GetFiles(s, "*.*", EposDatabase.clsCompareFileInfo.eSortOrder.eAscending).Count = 0) Then
                        EposDatabase.cUtilities.DeleteFolder(s, False)
                    Else
                        EposDatabase.cUtilities.DeleteFilesFromFolder(s, "*.*", 30)
                    End If

                End If
            Next
        End If

    End Sub


#Region " Delegate Invoking "

    ''' <summary>
    ''' When called off the keyboard's thread, this runs InvokeInitKeyboardGroupsKeyboard with all
    ''' five arguments. Control.Invoke is synchronous, so the caller waits until the UI thread has
    ''' finished. Exceptions raised across Invoke are rethrown to this thread and sent to DoAssert.
    ''' On the UI thread, only lKeyboardGroup, bForceRefresh and objTrans reach InitGroupsKeyboard,
    ''' and any exception there goes up to the caller.
    ''' </summary>
    Public Sub SafeInitKeyboardGroupsKeyboard(ByVal lKeyboardGroup As Long, ByVal bForceRefresh As Boolean, ByVal bAddToHistoryList As Boolean, ByVal bSpeak As Boolean, ByRef objTrans As EposDatabase.cTransaction)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            Try
                Me.m_objMainKeyboard.Invoke(Me.InvokeInitKeyboardGroupsKeyboard, New Object() {lKeyboardGroup, bForceRefresh, bAddToHistoryList, bSpeak, objTrans})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            Dim objKeyboardGroupsRec As EposDatabase.cKeyboardGroupsRec = Nothing
            ' Only group numbers above zero are looked up, through the cached FindCache. A value
            ' of 0 or less leaves the record as Nothing, and InitGroupsKeyboard receives that.
            If (lKeyboardGroup > 0) Then
                Dim objKeyboardGroups As New EposDatabase.cKeyboardGroups
                objKeyboardGroupsRec = objKeyboardGroups.FindCache(lKeyboardGroup)
            End If

            InitGroupsKeyboard(objKeyboardGroupsRec, bForceRefresh, objTrans)
        End If

    End Sub

    ''' <summary>
    ''' The optional arguments let callers give only the level. For example, SafeInitMainKeyboard(5)
    ''' shows level 5, page 1, with no forced refresh and no transaction. All six values are
    ''' forwarded unchanged in either branch.
    ''' </summary>
    Public Sub SafeInitMainKeyboard(ByVal lLevel As Long, Optional ByVal bForceRefresh As Boolean = False, Optional ByVal bAddToHistoryList As Boolean = False, Optional ByVal bSpeak As Boolean = False, Optional ByRef objTrans As EposDatabase.cTransaction = Nothing, Optional ByVal iPageNo As Integer = 1)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            Try
                Me.m_objMainKeyboard.Invoke(Me.InvokeInitKeyboard, New Object() {lLevel, bForceRefresh, bAddToHistoryList, bSpeak, objTrans, iPageNo})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitKeyboard(lLevel, bForceRefresh, bAddToHistoryList, bSpeak, objTrans, iPageNo)
        End If
    End Sub

    ''' <summary>
    ''' If objReportViewer is Nothing, the InvokeRequired check is short-circuited and
    ''' RunEODBatchReport is called directly on the current thread with a Nothing viewer.
    ''' </summary>
    Public Sub SafeRunEODBatchReport(ByRef objReportViewer As CustomControl.ReportView, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByVal objThisECR As EposDatabase.cECRRec)
        If (Not objReportViewer Is Nothing) AndAlso (objReportViewer.InvokeRequired) Then
            ' The delegate points back at this same method. When it re-enters on the viewer's
            ' thread, InvokeRequired is False, so it takes the direct branch and does not loop.
            Dim objDelegate As DelegateRunEODBatchReport = New DelegateRunEODBatchReport(AddressOf SafeRunEODBatchReport)
            Try
                objReportViewer.Invoke(objDelegate, New Object() {objReportViewer, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            RunEODBatchReport(objReportViewer, objKeyEventArgs, objCurrentClerk, objRearDisplay, objThisECR)
        End If

    End Sub

    Public Sub SafeInitQuickServiceKeyboard()
        If (m_ObjQuickServiceKeyboard Is Nothing) Then Exit Sub
        If (m_ObjQuickServiceKeyboard.InvokeRequired) Then
            ' This is the same self-re-entry pattern with no arguments. The second pass runs
            ' InitQuickServiceKeyboard on the quick service keyboard's own thread.
            Dim objDelegte As DelegateInitQuickServiceKeyboard = New DelegateInitQuickServiceKeyboard(AddressOf SafeInitQuickServiceKeyboard)
            Try
                m_ObjQuickServiceKeyboard.Invoke(objDelegte)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitQuickServiceKeyboard()
        End If
    End Sub

    Public Sub SafeSetFocus()
        If (m_ObjBaseForm Is Nothing) Then Exit Sub

        ' The thread test uses this class's own InvokeRequired member, not the form's, while the
        ' call itself is marshalled onto m_ObjBaseForm.
        If (InvokeRequired) Then
            Dim objDelegate As DelegateSetFocus = New DelegateSetFocus(AddressOf SafeSetFocus)
            Try
                m_ObjBaseForm.Invoke(objDelegate)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            ' Unlike most wrappers here, the direct branch is also guarded, so a Focus failure on
            ' the UI thread goes to DoAssert instead of the caller.
            Try
                m_ObjBaseForm.Focus()
            Catch ex As Exception
                DoAssert(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lays the base form out for the current mode, on the form's thread. eLastMode is the mode
    ''' being left.
    ''' </summary>
    Public Sub SafeDoLayout(ByVal eLastMode As EngineEnums.eMode, ByRef objTrans As EposDatabase.cTransaction)
        If (m_ObjBaseForm Is Nothing) Then Exit Sub

        ' The marshalled branch runs the InvokeDoLayout delegate with the mode being left and the
        ' transaction. The direct branch calls DoTheLayout with the same two values.
        If (InvokeRequired) Then
            Try
                m_ObjBaseForm.Invoke(InvokeDoLayout, New Object() {eLastMode, objTrans})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            DoTheLayout(eLastMode, objTrans)
        End If
    End Sub

    ''' <summary>
    ''' Sizes the base form's controls for the device mode, on the form's thread.
    ''' </summary>
    Public Sub SafeSizeControls()
        If (m_ObjBaseForm Is Nothing) Then Exit Sub

        ' The test is the same as in SafeSetFocus, using this class's InvokeRequired with the base
        ' form as the Invoke target.
        If (InvokeRequired) Then
            Try
                m_ObjBaseForm.Invoke(InvokeSizeControls)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            DoSizeControls()
        End If
    End Sub

    ''' <summary>
    ''' Redraws a control on its own thread.
    ''' </summary>
    Public Sub SafeRefreshControl(ByVal objControl As Windows.Forms.Control)
        ' The control passed in decides the thread, so this works for any control, not only the
        ' engine's own fields.
        If (objControl Is Nothing) Then Exit Sub

        If (objControl.InvokeRequired) Then
            Try
                ' A new delegate back to this method is built on each marshalled call. It carries
                ' the control, so the second pass calls Refresh on the owning thread.
                objControl.Invoke(New DelegateSafeRefreshContol(AddressOf SafeRefreshControl), New Object() {objControl})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            objControl.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The four private keyboard wrappers that follow all marshal through m_objMainKeyboard and
    ''' re-enter themselves through a delegate built from AddressOf. They differ only in which Init
    ''' routine the direct branch calls.
    ''' </summary>
    Private Sub SafeInitReportsKeyboard(ByVal bForceRefresh As Boolean)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            Dim objDelegate As DelegateInitReportsKeyboard = New DelegateInitReportsKeyboard(AddressOf SafeInitReportsKeyboard)
            Try
                Me.m_objMainKeyboard.Invoke(objDelegate, New Object() {bForceRefresh})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitReportsKeyboard(bForceRefresh)
        End If
    End Sub

    Private Sub SafeInitMainMenuKeyboard(ByVal bForceRefresh As Boolean)
        ' The configured main menu keyboard number is checked before anything else. With 0 or less
        ' the method does nothing, even when the keyboard control exists.
        If (gblOptions.cThisECR.MainMenuKeyboard > 0) Then
            If (m_objMainKeyboard Is Nothing) Then Exit Sub

            If (m_objMainKeyboard.InvokeRequired) Then
                Dim objDelegate As DelegateInitMainMenuKeyboard = New DelegateInitMainMenuKeyboard(AddressOf SafeInitMainMenuKeyboard)
                Try
                    Me.m_objMainKeyboard.Invoke(objDelegate, New Object() {bForceRefresh})
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            Else
                ' The keyboard number is read again from gblOptions on the UI thread, not passed
                ' through the delegate. Only bForceRefresh crosses threads.
                InitMainMenuKeyboard(gblOptions.cThisECR.MainMenuKeyboard, bForceRefresh)
            End If

        End If
    End Sub

    Private Sub SafeInitProgramKeyboard(ByVal bForceRefresh As Boolean)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            Dim objDelegate As DelegateInitProgramKeyboard = New DelegateInitProgramKeyboard(AddressOf SafeInitProgramKeyboard)
            Try
                Me.m_objMainKeyboard.Invoke(objDelegate, New Object() {bForceRefresh})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitProgramKeyboard(bForceRefresh)
        End If
    End Sub

    ''' <summary>
    ''' The journal control and transaction are passed as objects in the Invoke array, and the same
    ''' values reach InitPaymentKeyboard on the keyboard's thread.
    ''' </summary>
    Private Sub SafeInitPaymentKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            Dim objDelegate As DelegateInitPaymentKeyboard = New DelegateInitPaymentKeyboard(AddressOf SafeInitPaymentKeyboard)
            Try
                Me.m_objMainKeyboard.Invoke(objDelegate, New Object() {objJournal, bForceRefresh, bUseConfigPage, objTrans})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitPaymentKeyboard(objJournal, bForceRefresh, bUseConfigPage, objTrans)
        End If
    End Sub


    Private Sub SafeInitShowAdjustmentsKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            ' The delegate type named for employee rewards is used here. Its signature matches
            ' this method, which has the same four parameters as SafeInitEmployeeRewardsKeyboard,
            ' so re-entry lands back in this method.
            Dim objDelegate As DelegateInitEmployeeRewardsKeyboard = New DelegateInitEmployeeRewardsKeyboard(AddressOf SafeInitShowAdjustmentsKeyboard)
            Try
                Me.m_objMainKeyboard.Invoke(objDelegate, New Object() {objJournal, bForceRefresh, bUseConfigPage, objTrans})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitShowAdjustmentsKeyboard(objJournal, bForceRefresh, bUseConfigPage, objTrans)
        End If
    End Sub

    Private Sub SafeInitEmployeeRewardsKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            Dim objDelegate As DelegateInitEmployeeRewardsKeyboard = New DelegateInitEmployeeRewardsKeyboard(AddressOf SafeInitEmployeeRewardsKeyboard)
            Try
                Me.m_objMainKeyboard.Invoke(objDelegate, New Object() {objJournal, bForceRefresh, bUseConfigPage, objTrans})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitEmployeeRewardsKeyboard(objJournal, bForceRefresh, bUseConfigPage, objTrans)
        End If
    End Sub


    Private Sub SafeInitAdjustmentRewardsKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction)
        If (m_objMainKeyboard Is Nothing) Then Exit Sub

        If (m_objMainKeyboard.InvokeRequired) Then
            Dim objDelegate As DelegateInitAdjustmentRewardsKeyboard = New DelegateInitAdjustmentRewardsKeyboard(AddressOf SafeInitAdjustmentRewardsKeyboard)
            Try
                Me.m_objMainKeyboard.Invoke(objDelegate, New Object() {objJournal, bForceRefresh, bUseConfigPage, objTrans})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitAdjustmentRewardsKeyboard(objJournal, bForceRefresh, bUseConfigPage, objTrans)
        End If
    End Sub

    ''' <summary>
    ''' The marshalled call re-enters this method rather than the push-key variant, so both threads
    ''' end up in the direct branch below.
    ''' </summary>
    Private Sub SafeInitFunctionBar(ByVal eBarType As EposDatabase.cFunctionBarDet.eFunctionBarTypes, ByVal bForceRefresh As Boolean, ByRef objTrans As EposDatabase.cTransaction, ByVal bNeedExitMode As Boolean)
        If (m_objFunctionBar Is Nothing) Then Exit Sub

        If (m_objFunctionBar.InvokeRequired) Then
            Dim objDelegate As DelegateInitFunctionBar = New DelegateInitFunctionBar(AddressOf SafeInitFunctionBar)
            Try
                Me.m_objFunctionBar.Invoke(objDelegate, New Object() {eBarType, bForceRefresh, objTrans, bNeedExitMode})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            ' Without a push key, eNone and an offset of -1 are passed, so InitFunctionBar gets
            ' the same six-argument call as the push-key wrapper.
            InitFunctionBar(eBarType, bForceRefresh, CustomControl.KeyboardControl.cButton.enumKeyTypes.eNone, -1, objTrans, bNeedExitMode)
        End If
    End Sub

    ''' <summary>
    ''' Like SafeInitFunctionBar, this marshals through m_objFunctionBar, but it forwards the
    ''' caller's push key type and offset unchanged.
    ''' </summary>
    Private Sub SafeInitFunctionBarWithPushKey(ByVal eBarType As EposDatabase.cFunctionBarDet.eFunctionBarTypes, ByVal bForceRefresh As Boolean, ByVal ePushKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes, ByVal lPushKeyOffset As Long, ByRef objTrans As EposDatabase.cTransaction, ByVal bNeedExitMode As Boolean)
        If (m_objFunctionBar Is Nothing) Then Exit Sub

        If (m_objFunctionBar.InvokeRequired) Then
            Dim objDelegate As DelegateInitFunctionBarWithPushKey = New DelegateInitFunctionBarWithPushKey(AddressOf SafeInitFunctionBarWithPushKey)
            Try
                Me.m_objFunctionBar.Invoke(objDelegate, New Object() {eBarType, bForceRefresh, ePushKeyType, lPushKeyOffset, objTrans, bNeedExitMode})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            InitFunctionBar(eBarType, bForceRefresh, ePushKeyType, lPushKeyOffset, objTrans, bNeedExitMode)
        End If
    End Sub

    Public Sub StatusBarTopText(ByVal iPane As CustomControl.StatusBarControl.eStatusTypes, ByVal szMsg As String)
        If (m_objStatusBarTop Is Nothing) Then Exit Sub

        If m_objStatusBarTop.InvokeRequired Then
            Try
                ' The marshalled branch passes szMsg as it stands, including Nothing. The
                ' Nothing-to-empty step below only runs in the direct branch.
                m_objStatusBarTop.Invoke(InvokeStatusBarTopText, New Object() {iPane, szMsg})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            ' The message is turned to an empty string before use, so the ToUpper comparison below
            ' cannot fail on Nothing.
            If (szMsg Is Nothing) Then
                szMsg = String.Empty
            End If

            m_objStatusBarTop.SetPaneText(iPane, szMsg)

            ' The comparison is case-insensitive against the user-text form of "NOT SIGNED ON".
            ' When it matches, that pane's alternate text is also cleared, so nothing is left over
            ' from the previous clerk.
            If (szMsg.ToUpper() = EposDatabase.cUsrTxt.Txt("NOT SIGNED ON").ToUpper()) Then
                m_objStatusBarTop.SetAltPaneText(iPane, String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This works the same way as StatusBarTopText on the bottom bar, without the signed-off check,
    ''' so the alternate text is left untouched.
    ''' </summary>
    Public Sub StatusBarBottomText(ByVal iPane As CustomControl.StatusBarControl.eStatusTypes, ByVal szMsg As String)
        If (m_objStatusBarBottom Is Nothing) Then Exit Sub

        If m_objStatusBarBottom.InvokeRequired Then
            Try
                m_objStatusBarBottom.Invoke(InvokeStatusBarBottomText, New Object() {iPane, szMsg})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            If (szMsg Is Nothing) Then
                szMsg = String.Empty
            End If

            m_objStatusBarBottom.SetPaneText(iPane, szMsg)
        End If
    End Sub

    ''' <summary>
    ''' Sets the alternate text of a pane of the bottom status bar.
    ''' </summary>
    Public Sub StatusBarAltBottomText(ByVal iPane As CustomControl.StatusBarControl.eStatusTypes, ByVal szMsg As String)
        ' Only the alternate text of the pane is changed, through InvokeStatusBarAltBottomText
        ' when off-thread. The main pane text set by StatusBarBottomText stays as it was.
        If (m_objStatusBarBottom Is Nothing) Then Exit Sub

        If m_objStatusBarBottom.InvokeRequired Then
            Try
                m_objStatusBarBottom.Invoke(InvokeStatusBarAltBottomText, New Object() {iPane, szMsg})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            If (szMsg Is Nothing) Then
                szMsg = String.Empty
            End If

            m_objStatusBarBottom.SetAltPaneText(iPane, szMsg)
        End If
    End Sub

    ''' <summary>
    ''' Shows the terminal's business date on the bottom status bar.
    ''' </summary>
    Private Sub UpdateBusinessDate()
        If gblOptions.cThisECR Is Nothing Then Exit Sub
        ' ToShortDateString formats the business date in the current culture, so the same date can
        ' appear in different forms on terminals with different regional settings.
        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eLeftCustomable, gblOptions.cThisECR.BusinessDate.ToShortDateString)
    End Sub

    ''' <summary>
    ''' Shows this terminal's number and description on the bottom status bar.
    ''' </summary>
    Private Sub UpdateThisTerminal()
        If gblOptions.cThisECR Is Nothing Then Exit Sub
        ' The parts are joined with single spaces. Terminal 3 with description "Bar" shows the
        ' user text for "Terminal" followed by "3 Bar".
        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eConnectionStatus, cUsrTxt.Txt("Terminal") & " " & gblOptions.cThisECR.EcrNo & " " & gblOptions.cThisECR.Description)
    End Sub

    ''' <summary>
    ''' Shows the tracking master on the bottom status bar, or local mode when there is none.
    ''' </summary>
    Private Sub UpdateMasterTerminal()
        ' Any master number below 1 is shown as local mode. Master 4 shows the "Master" text
        ' followed by "4" in the same NormalText pane.
        If cTracking.MasterTerminal.EcrNo < 1 Then
            StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.NormalText, cUsrTxt.Txt("Local Mode"))
        Else
            StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.NormalText, cUsrTxt.Txt("Master") & " " & cTracking.MasterTerminal.EcrNo)
        End If
    End Sub

    ''' <summary>
    ''' Shows whether receipts print on the bottom status bar.
    ''' </summary>
    Private Sub UpdateReceiptStatus()
        If RecieptOn Then
            StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eRightCustomable, cUsrTxt.Txt("Receipt On"))
        Else
            StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eRightCustomable, cUsrTxt.Txt("Receipt Off"))
        End If
    End Sub

    ''' <summary>
    ''' Shows the company and location this terminal reports under on the bottom status bar.
    ''' </summary>
    Private Sub UpdateIRCLocation()
        ' Trim removes the joining space when one side is empty. An empty company with location
        ' "Main" gives "Main", and both empty gives an empty pane.
        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.eConnectionInfo, (CompanyDescription & " " & LocationDescription).Trim)
    End Sub

    ''' <summary>
    ''' Finds this location's tracking master in the terminal file. With none, the till works in
    ''' local mode, and bWantNoMasterMessage tells the clerk so.
    ''' </summary>
    Private Sub InitMasterTerminal(ByVal bWantNoMasterMessage As Boolean)
        ' With no terminal record loaded, nothing is looked up and the status bar is not
        ' refreshed.
        If gblOptions.cThisECR Is Nothing Then Exit Sub

        ' The master is looked up by this terminal's location, so each location resolves to its
        ' own tracking master.
        Dim objMaster As cECRRec = New cIRCFile().FindMasterTerminal(gblOptions.cThisECR.EcrLocation)
        If objMaster Is Nothing Then
            ' With no master, the shared master record is replaced by a new cECRRec, and this
            ' terminal is marked as not the master. The optional message then tells the clerk.
            cTracking.m_objMasterTerminal = New cECRRec
            gblOptions.cThisECR.IsMaster = False
            If bWantNoMasterMessage Then
                SafeShowMsgBox(cUsrTxt.Txt("Tracking Master"), cUsrTxt.Txt("No Tracking Master Found"), 10, cUsrTxt.Txt("OK"))
            End If
        Else
            ' When a master is found, its values are copied into the existing shared record
            ' instead of replacing it. This terminal is master only when the numbers match; for
            ' example, master 2 on terminal 2 gives True and on terminal 5 gives False.
            cTracking.MasterTerminal.InitFromEcrRec(objMaster)
            gblOptions.cThisECR.IsMaster = (objMaster.EcrNo = gblOptions.cThisECR.EcrNo)
        End If

        ' This must come after the shared master record is set above, because UpdateMasterTerminal
        ' reads cTracking.MasterTerminal to choose between local mode and the master number.
        UpdateMasterTerminal()
    End Sub

#End Region

End Class
