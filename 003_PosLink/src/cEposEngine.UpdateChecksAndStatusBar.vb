' Runs the terminal's background update loop and several screen event handlers. A worker loop
' wakes every couple of seconds, but it acts only when its next heartbeat time falls due. It then
' retests the loyalty service if it was down, sends a heartbeat to the file import service and
' uses the counts in the reply to pull stock updates, commands, images and clerk messages. It sets
' the next due time from that reply. The other routines update status bar panes on the UI thread,
' handle long clicks and table plan picks, and bracket logon and table opening by turning keyboard
' input and the inactivity timer off and then back on.
Imports EposDatabase
Imports PosLink.mainModule
Imports EposDatabase.cOption
Imports EposDatabase.cLanguage
Imports EposDatabase.CJSONRequests
Imports EposDatabase.CListBase
Imports EposDatabase.cUtilities
Imports EposDatabase.cLog
Imports EposDatabase.CJSONRequests.cJSONRequestBase
Imports System.Threading
Imports System.IO
Imports Loyalty
Imports System.Net
Imports EposDatabase.cClerk
Imports System.Data.SQLite
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports EposDatabase.CListBase.clsCompareFileInfo
Imports EposDatabase.MemoryManagement
Imports EposDatabase.cScreen
Imports CustomControl.TableInfoBase
Imports CustomControl.StockItemInfoBase
Imports CustomControl.DiscountBase
Imports EposDatabase.cTransaction
Imports EposDatabase.cTransaction.cTransactionLine
Imports EposDatabase.cTransaction.TransLineBase
Imports EposDatabase.cControl
Imports EposDatabase.CommsFailReasons
Imports EposDatabase.cScreen.cScreenTemplate
Imports CustomControl.StatusBarControl
Imports EposDatabase.cWebServiceControl
Imports EposDatabase.cAudit
Imports EposDatabase.cPosTill
Imports CustomControl
Imports EposDatabase.cBrandRec
Imports EposDatabase.cLoyaltyBaseClass
Imports EposDatabase.clsStockSearchParameters
Imports EposDatabase.cWalletRec
Imports EposDatabase.CJSONRequests.POS_GetPromotions
Imports EposDatabase.cEnterprise
Imports EposDatabase.clsEposPrint.eDayEndZReport
Imports EposDatabase.cCustomerBasketOrder
Imports EposDatabase.cMenuFilesRec
Imports EposDatabase.clsEposPrint.eOrderScreenPrintout
Imports EposDatabase.cMLS
Imports EposDatabase.cWalletRec.cGiftLinkTotals
Imports EposDatabase.cStockSearchBonusTable.cSBTCategories
Imports EposDatabase.cStockSearchBonusTable.cSBTPoints
Imports CustomControl.TablePlan
Imports CustomControl.POSItemBase
Imports CustomControl.TransactionDisplayBase
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cCashUpRec
Imports EposDatabase.cGlobalFlags
Imports CustomControl.CustomJournal
Imports EposDatabase.clsEposPrint
Imports CurrencyFormatter
Imports CustomControl.BagTemplate
Imports EposWebComms

Imports EposDatabase.cDatabaseSync
Imports EposDatabase.cCustomerGroupsRec
Imports CustomControl.CustomerGroup
Imports EposDatabase.CDiscount

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region " Option Parts "
#Region " Declarations "


    ''' <summary>
    ''' Worker loop that runs while m_bRunning is set. Each pass stamps a thread heartbeat time and,
    ''' when the next heartbeat is due, carries out one round of checks. It then sleeps for about
    ''' two seconds. The counts and the countdown are kept between passes, so a round that skips the
    ''' heartbeat reuses the last values it had.
    ''' </summary>
    Private Sub CheckUpdatesThreadProc()
        ' The normal gap between heartbeats. It is passed with m_dtNextHeartbeatDue to
        ' TimerMinutesNowDue and is later added as minutes.
        Dim iDefaultCountDown As Integer = 10

        Dim lUpdateCount As Long = 0
        Dim iImageUpdateCount As Integer = 0
        Dim lCommandCount As Long = 0
        Dim lMessageCount As Long = 0

        Dim iheartbeatcountdown As Integer = iDefaultCountDown

        ' The first heartbeat is due ten seconds after the thread starts, not a full interval
        ' later.
        m_dtNextHeartbeatDue = System.DateTime.Now.AddSeconds(10)

        While m_bRunning
            ' Heartbeat for screens thread functioning
            m_dtLastHeartBeatDate_Thread = System.DateTime.Now

            ' No server work is done while the program is being restored or before this terminal's
            ' record is loaded.
            If Not RestoringProgram Then
                If Not gblOptions.cThisECR Is Nothing Then
                    If TimerMinutesNowDue(m_dtNextHeartbeatDue, iheartbeatcountdown) Then

                        ' m_bRunning is tested again before each step, so a shutdown during a slow
                        ' network call skips the remaining steps of the round.
                        If m_bRunning Then
                            'Send a Loyalty web service dummy request to see if the server-side is back up
                            If Not gblOptions.objLoyaltyCommsStatus Is Nothing Then
                                ' The loyalty test request is sent only while its comms status
                                ' says the link is down. The request object is built for the one
                                ' call and disposed straight after.
                                If Not gblOptions.objLoyaltyCommsStatus.CommsOK Then
                                    Dim objLoyaltyRequests As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, _
                                                                                            gblOptions.szAppPath, _
                                                                                            cGlobalOptions.GetOption.CompanyCode, _
                                                                                            cGlobalOptions.GetOption.LocationCode, _
                                                                                            cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                            cGlobalOptions.GetOption.WebServicePassword, _
                                                                                            gblOptions.objLicenceInfo, _
                                                                                            gblOptions.szVersionString, _
                                                                                            gblOptions.objProxyDetails)
                                    objLoyaltyRequests.TestWebService(cGlobalOptions.GetOption.LoyaltyWebServiceURL)
                                    objLoyaltyRequests.Dispose()
                                End If
                            End If
                        End If


                        'Check SalesDataToSend every minute in case we missed it;
                        If m_bRunning Then
                            CheckSalesDataToSendAccess()
                        End If

                        If m_bRunning Then
                            GetWastageReasons()
                        End If


                        If m_bRunning Then
                            ' The reply carries the counts of waiting updates, commands, images
                            ' and messages that drive the steps below, and it also sets the next
                            ' interval.
                            Dim objHeartBeatResult As cEPOSFileImportRequests.HeartbeatResult = SendHeartBeat()
                            If Not objHeartBeatResult Is Nothing Then
                                ' A suspension flag leaves a file holding the current time in the
                                ' app folder. No other step in this loop acts on the suspension.
                                If objHeartBeatResult.SuspendTerminal Then
                                    cUtilities.WriteToFile(gblOptions.szAppPath & "Suspended.txt", CStr(System.DateTime.Now), False)
                                End If
                                m_szCompanyDescription = objHeartBeatResult.CompanyName
                                m_szLocationDescription = objHeartBeatResult.LocationDesc
                                ' The end-of-day stagger minutes are kept in a file only while
                                ' they are nonzero. For example, if the value goes from 0 to 15,
                                ' the file is written with 15. When it falls back to 0, the change
                                ' writes 0 first, and the next heartbeat that still sees 0 deletes
                                ' the file.
                                If objHeartBeatResult.StaggerDayMin <> m_iStaggerDayMin Then
                                    m_iStaggerDayMin = objHeartBeatResult.StaggerDayMin
                                    cUtilities.WriteToFile(gblOptions.szAppPath & "EODDelayMin.txt", CStr(m_iStaggerDayMin), False)
                                Else
                                    If objHeartBeatResult.StaggerDayMin = 0 AndAlso cUtilities.FileExists(gblOptions.szAppPath & "EODDelayMin.txt") Then
                                        cUtilities.DeleteFile(gblOptions.szAppPath & "EODDelayMin.txt")
                                    End If
                                End If


                                lUpdateCount = objHeartBeatResult.PosUpdatesAvailable
                                lCommandCount = objHeartBeatResult.PosCommandsAvailable
                                iImageUpdateCount = CInt(objHeartBeatResult.ImageUpdatesAvailable)
                                lMessageCount = objHeartBeatResult.ClerkMessagesAvailable
                                ' Chooses the minutes until the next heartbeat. It is 4 when the
                                ' server reports the download limit is reached, 1 when the new
                                ' import service marker file exists, and 10 otherwise.
                                If objHeartBeatResult.MaxDownloadsReached Then
                                    iheartbeatcountdown = 4
                                Else
                                    If cUtilities.FileExists(gblOptions.szAppPath & "UseNewFileImportService.txt") Then
                                        iheartbeatcountdown = 1
                                    Else
                                        iheartbeatcountdown = iDefaultCountDown
                                    End If
                                End If
                            Else
                                ' With no reply, all counts are cleared so nothing is downloaded
                                ' on stale numbers, and the retry comes sooner, after 2 minutes.
                                iheartbeatcountdown = 2
                                lUpdateCount = 0
                                lCommandCount = 0
                                iImageUpdateCount = 0
                                lMessageCount = 0
                            End If
                        End If

                        If m_bRunning AndAlso lUpdateCount > 0 Then
                            ' In program mode no download runs. The interval is cut to 2 minutes
                            ' so the pending work is retried soon after the mode changes.
                            If CurrentMode <> EngineEnums.eMode.eProgramMode Then
                                Try
                                    ' The field doubles as a busy marker. If a form is already
                                    ' held, no second update check starts.
                                    If m_objGetStockLinkUpdates Is Nothing Then
                                        m_objGetStockLinkUpdates = New frmGetStockLinkUpdates()
                                        m_objGetStockLinkUpdates.CheckForUpdates(False, Nothing)
                                        m_objGetStockLinkUpdates.Dispose()
                                        m_objGetStockLinkUpdates = Nothing
                                    End If
                                Catch ex As Exception
                                    DoAssert(ex)
                                    ' The field is cleared before Dispose is tried, so a throwing
                                    ' Dispose cannot leave the busy marker set.
                                    If m_objGetStockLinkUpdates IsNot Nothing Then
                                        Dim objForm As frmGetStockLinkUpdates = m_objGetStockLinkUpdates
                                        m_objGetStockLinkUpdates = Nothing
                                        Try
                                            objForm.Dispose()
                                        Catch exDispose As Exception
                                            DoAssert(exDispose)
                                        End Try
                                    End If
                                End Try
                            Else
                                iheartbeatcountdown = 2
                            End If

                        End If

                        If m_bRunning Then
                            If lCommandCount > 0 Then
                                If CurrentMode <> EngineEnums.eMode.eProgramMode Then
                                    Try
                                        ' A blank key event is passed because this request comes
                                        ' from the timer and not from a key press.
                                        Dim objKea As New PosLinkKeyEventArgs
                                        GetPosCommands(objKea)
                                    Catch ex As Exception
                                        DoAssert(ex)
                                    End Try
                                Else
                                    iheartbeatcountdown = 2
                                End If

                            End If

                            If iImageUpdateCount > 0 Then
                                If CurrentMode <> EngineEnums.eMode.eProgramMode Then
                                    Try
                                        CheckForStockNetImageUpdates(Nothing)
                                    Catch ex As Exception
                                        ' Image failures are logged at high severity instead of
                                        ' going through DoAssert.
                                        cLog.Log(gblOptions.szAppPath, eLogType.eLogMessage, "CheckForStockNetImageUpdates Exception " & ex.Message, cLog.SeverityLevel.High)
                                    End Try
                                Else
                                    iheartbeatcountdown = 2
                                End If
                            End If
                        End If

                        If m_bRunning AndAlso lMessageCount > 0 Then
                            If CurrentMode <> EngineEnums.eMode.eProgramMode Then
                                Try
                                    GetClerkMessages()
                                Catch ex As Exception
                                    DoAssert(ex)
                                End Try
                            Else
                                iheartbeatcountdown = 2
                            End If
                        End If

                        ' Worked case: the reply reports 3 updates while the terminal is in
                        ' program mode. The countdown becomes 2, so the next round is due 2
                        ' minutes from now instead of 10.
                        m_dtNextHeartbeatDue = Now.AddMinutes(iheartbeatcountdown)
                    End If
                End If
            End If

            ' Sleeps in one-second steps so that clearing m_bRunning ends the loop within about a
            ' second.
            For i As Integer = 1 To 2
                If Not m_bRunning Then
                    Exit For
                End If
                Thread.Sleep(1000)
            Next

        End While
    End Sub

    ''' <summary>
    ''' Fetches the list of changed images from the file import service and applies deletions first,
    ''' then downloads. Each finished file is reported back to the service. When a backdrop or
    ''' printer logo was touched, the screen background reload or the printer logo send follows. A
    ''' caller may pass its own service, and only one created here is disposed here. The return code
    ''' is set to an error only when a download gives no result at all.
    ''' </summary>
    Private Function CheckForStockNetImageUpdates(objService As cEPOSFileImportRequests) As KEYRETURN_STRUCT
        Dim objReturn As New KEYRETURN_STRUCT

        Dim objImageResult As cEPOSFileImportRequests.ImageResult
        Dim alUpdates As New ArrayList
        Dim alDeletes As New ArrayList
        Dim objRec As cEPOSFileImportRequests.ImageUpdateFileRec

        Dim bSelfCreated As Boolean = False

        Dim bBackdropChanged As Boolean = False
        Dim bPrinterLogoChanged As Boolean = False

        If objService Is Nothing Then
            objService = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, _
                                                     cGlobalOptions.GetOption.LocationCode, _
                                                     cGlobalOptions.GetOption.WebServiceUserName, _
                                                     cGlobalOptions.GetOption.WebServicePassword, _
                                                     gblOptions.cThisECR, _
                                                     gblOptions.szAppPath, _
                                                     gblOptions.szVersionString, _
                                                     gblOptions.objProxyDetails)

            bSelfCreated = True
        End If

        objImageResult = objService.CheckForImageUpdates()
        ' An error result or an empty file list leaves both lists empty, so nothing below runs
        ' except the final notifications.
        If objImageResult IsNot Nothing Then
            If Not objImageResult.IsError Then
                If objImageResult.Files IsNot Nothing Then
                    For Each objRec In objImageResult.Files
                        Select Case objRec.Updatetype
                            Case cEPOSFileImportRequests.ImageUpdateFileRec.ImageUpdateType.Update
                                alUpdates.Add(objRec)
                            Case cEPOSFileImportRequests.ImageUpdateFileRec.ImageUpdateType.Delete
                                alDeletes.Add(objRec)
                        End Select
                    Next
                End If
            End If
        End If
        Dim objResult As cEPOSFileImportRequests.GetFileResult
        ' Each image type maps to its own folder. Backdrops go in the app folder itself, and an
        ' unknown type gets no path and is left alone. The service is told a delete is complete
        ' only when the local delete succeeds.
        For Each objRec In alDeletes
            If Not objRec Is Nothing Then
                Dim szPath As String = String.Empty
                Select Case objRec.Imagetype
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop
                        ' The flag is raised as soon as the type matches, whether or not the
                        ' delete then succeeds.
                        bBackdropChanged = True  ' Need to notfiy reardisplay about backdrop
                        szPath = gblOptions.szAppPath
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                        bPrinterLogoChanged = True
                        szPath = gblOptions.szAppPath & "Images\PrinterLogo\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.RearDisplay
                        szPath = gblOptions.szAppPath & "Images\RearDisplay\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.ScreenSaver
                        szPath = gblOptions.szAppPath & "Images\ScreenSaver\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.TablePlan
                        szPath = gblOptions.szAppPath & "Images\TablePlan\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Kiosk
                        szPath = gblOptions.szAppPath & "Images\Kiosk\"
                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.KioskScreenSaver
                        szPath = gblOptions.szAppPath & "Images\KioskScreenSaver\"
                End Select
                If szPath.Length > 0 Then
                    Dim szFileName As String = Path.GetFileName(objRec.FileName)
                    If (cUtilities.DeleteFile(szPath & szFileName)) Then
                        objService.GetImageUpdateFileComplete(objRec)
                    End If
                End If
            End If
        Next
        ' Downloads are handled in order, and the first error stops the loop. The failing file and
        ' any after it are not reported complete.
        For Each objRec In alUpdates
            If Not objRec Is Nothing Then
                objResult = objService.GetImageUpdateFile(objRec)
                Dim bError As Boolean = False

                If Not objResult Is Nothing Then
                    If Not objResult.IsError Then
                        If Not objResult.Data Is Nothing Then

                            ' Work out destination path 
                            Dim szPath As String = String.Empty

                            Select Case objRec.Imagetype
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop
                                    szPath = gblOptions.szAppPath
                                    bBackdropChanged = True  ' Need to notfiy reardisplay about backdrop
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                                    bPrinterLogoChanged = True
                                    szPath = gblOptions.szAppPath & "Images\PrinterLogo\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.RearDisplay
                                    szPath = gblOptions.szAppPath & "Images\RearDisplay\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.ScreenSaver
                                    szPath = gblOptions.szAppPath & "Images\ScreenSaver\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.TablePlan
                                    szPath = gblOptions.szAppPath & "Images\TablePlan\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Kiosk
                                    szPath = gblOptions.szAppPath & "Images\Kiosk\"
                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.KioskScreenSaver
                                    szPath = gblOptions.szAppPath & "Images\KioskScreenSaver\"
                            End Select

                            ' A type with no folder writes nothing and is not counted as an error,
                            ' so it still reaches the completion report below.
                            If szPath.Length > 0 Then
                                Dim fs As FileStream = Nothing

                                Dim szFullPathName As String = szPath

                                Dim szFileName As String = Path.GetFileName(objRec.FileName)
                                ' Printer logos are renamed to Logo plus the original extension,
                                ' unless the name starts with bottomlogo. Backdrops always become
                                ' scrnsave plus the extension. For example, a PrinterLogo named
                                ' shop.png becomes Logo.png.
                                Select Case objRec.Imagetype
                                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                                        If Not objRec.FileName.ToLower.StartsWith("bottomlogo") Then
                                            szFileName = "Logo" & Path.GetExtension(objRec.FileName)
                                        End If
                                    Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop
                                        szFileName = "scrnsave" & Path.GetExtension(objRec.FileName)
                                End Select
                                ' The data is first written to a temporary file with the same base
                                ' name and a .{d} extension, then moved onto the real name. A
                                ' reader therefore never sees a half-written image. Example:
                                ' Logo.png is staged as Logo.{d}.
                                szFullPathName &= Path.GetFileNameWithoutExtension(szFileName) & ".{d}"

                                fs = cUtilities.CreateFileStream(szFullPathName)
                                If fs Is Nothing Then
                                    bError = True
                                Else
                                    Try
                                        ' The stream is closed whether or not the write succeeded.
                                        ' A failed write leaves the temporary file in place and
                                        ' does not move it.
                                        fs.Write(objResult.Data, 0, objResult.Data.Length)
                                    Catch ex As Exception
                                        bError = True
                                    End Try
                                    cUtilities.CloseFileStream(fs)
                                    If Not bError Then

                                        If (Not cUtilities.MoveFileEx(szFullPathName, (szPath & "\" & szFileName))) Then
                                            bError = True
                                        End If
                                        If Not bError Then
                                            Dim alFiles As ArrayList
                                            Dim szFile As String

                                            ' Delete any old file names with same basic file name but different filtering
                                            ' although we have a new file of a different type, the other file imagetype name may be the same - so don't delete it
                                            Dim alDeleteFiles As New ArrayList

                                            ' After a rename, older files with the same base name
                                            ' but a different extension are removed. Example: a
                                            ' new Logo.png deletes Logo.bmp. A BottomLogo file
                                            ' does not start with logo, so it leaves the other
                                            ' logos untouched.
                                            Select Case objRec.Imagetype
                                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.PrinterLogo
                                                    If szFileName.ToLower.StartsWith("logo") Then
                                                        alFiles = cUtilities.GetFiles(szPath, "Logo.*", clsCompareFileInfo.eSortOrder.eNone)

                                                        If Not alFiles Is Nothing Then
                                                            For Each szFile In alFiles
                                                                If Not Path.GetFileName(szFile).ToLower = szFileName.ToLower Then
                                                                    alDeleteFiles.Add(szFile)
                                                                End If

                                                            Next
                                                        End If

                                                    End If

                                                Case cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop

                                                    alFiles = cUtilities.GetFiles(szPath, "scrnsave.*", clsCompareFileInfo.eSortOrder.eNone)


                                                    If Not alFiles Is Nothing Then
                                                        For Each szFile In alFiles
                                                            If Not Path.GetFileName(szFile).ToLower = szFileName.ToLower Then
                                                                alDeleteFiles.Add(szFile)
                                                            End If
                                                        Next
                                                    End If

                                            End Select

                                            For Each szFile In alDeleteFiles
                                                cUtilities.DeleteFile(szFile)
                                            Next

                                        End If
                                    End If
                                End If
                            End If
                        Else
                            bError = True
                        End If
                    Else
                        bError = True
                    End If
                Else
                    bError = True
                    ' Only this branch fills the return structure, with the service's last
                    ' exception text. The other errors just stop the loop.
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objReturn.szText = objService.LastException
                End If

                If bError Then
                    Exit For
                End If

                objService.GetImageUpdateFileComplete(objRec)
            End If
        Next

        ' A service passed in by the caller stays open for the caller to use further.
        If bSelfCreated Then
            If Not objService Is Nothing Then
                objService.Dispose()
                objService = Nothing
            End If
        End If

        ' Both notifications come after the service is disposed and run even if a later file
        ' failed, since the flags are set when the type is matched.
        If bBackdropChanged Then
            RaiseEvent ReadBackGroundImages(Me, EventArgs.Empty)
        End If
        If bPrinterLogoChanged Then
            SendPrinterLogos()
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Sets the comms icon on the top status bar. A call from another thread is re-sent to the
    ''' bar's UI thread with the same arguments. The lock stops two UI-thread callers from setting
    ''' the icon at once. Only the comms pane is handled, and other pane values are ignored.
    ''' </summary>
    Public Sub StatusBarNetWorkComms(ByVal iPane As StatusBarControl.eStatusTypes, ByVal eStat As EngineEnums.eNetStatus)
        If m_objStatusBarTop Is Nothing Then Exit Sub
        If m_objStatusBarTop.InvokeRequired Then
            Dim objd As New DelegateStatusBarNetworkComms(AddressOf StatusBarNetWorkComms)
            Try
                m_objStatusBarTop.Invoke(objd, New Object() {iPane, eStat})
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            SyncLock m_objNetCommsLock
                Try
                    Select Case iPane
                        Case StatusBarControl.eStatusTypes.eCommsImage
                            Dim idisplaypane As StatusBarControl.eStatusTypes
                            ' Small devices show the comms state in the full-screen pane instead
                            ' of the normal one.
                            If m_eDeviceMode <> enumDeviceMode.eSmallDevice Then
                                idisplaypane = StatusBarControl.eStatusTypes.eCommsImage
                            Else
                                idisplaypane = StatusBarControl.eStatusTypes.eFullScreenCommsImage
                            End If
                            Select Case eStat
                                Case EngineEnums.eNetStatus.eOnComms
                                    m_objStatusBarTop.SetPaneBitMap(idisplaypane, m_objImgInComms)

                                Case EngineEnums.eNetStatus.eOffComms
                                    m_objStatusBarTop.SetPaneBitMap(idisplaypane, m_objImgNoComms)

                                Case EngineEnums.eNetStatus.eOFFLINE
                                    m_objStatusBarTop.SetPaneBitMap(idisplaypane, m_objImgCommsFail)

                            End Select
                    End Select
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End SyncLock
        End If
    End Sub

    ''' <summary>
    ''' Sets a pane's bitmap and its flashing state on the status bar that is passed in, moving to
    ''' that bar's UI thread when needed. A failure of the marshalled call is dropped without being
    ''' logged. Only the five listed pane types are updated.
    ''' </summary>
    Public Sub UpDatePaneBitmap(ByVal ePane As StatusBarControl.eStatusTypes, ByVal objBitmap As Bitmap, ByVal bFlashImage As Boolean, ByRef objStatusBar As StatusBarControl)
        If objStatusBar Is Nothing Then Exit Sub
        If objStatusBar.InvokeRequired Then
            Dim objd As New DelegateUpDateStatusBitmap(AddressOf UpDatePaneBitmap)
            Try
                objStatusBar.Invoke(objd, New Object() {ePane, objBitmap, bFlashImage, objStatusBar})
            Catch ex As Exception
            End Try
        Else
            Select Case ePane
                Case StatusBarControl.eStatusTypes.ePalmSearch
                    objStatusBar.SetPaneBitMap(ePane, objBitmap)
                    objStatusBar.SetFlashImage(ePane, bFlashImage)
                Case StatusBarControl.eStatusTypes.ePrinter1
                    objStatusBar.SetPaneBitMap(ePane, objBitmap)
                    objStatusBar.SetFlashImage(ePane, bFlashImage)
                Case StatusBarControl.eStatusTypes.ePrinter2
                    objStatusBar.SetPaneBitMap(ePane, objBitmap)
                    objStatusBar.SetFlashImage(ePane, bFlashImage)
                Case StatusBarControl.eStatusTypes.eUSBAlert
                    objStatusBar.SetPaneBitMap(ePane, objBitmap)
                    objStatusBar.SetFlashImage(ePane, bFlashImage)
                Case StatusBarControl.eStatusTypes.ePrinter3
                    objStatusBar.SetPaneBitMap(ePane, objBitmap)
                    objStatusBar.SetFlashImage(ePane, bFlashImage)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reads false when no terminal lock control has been created.
    ''' </summary>
    Private ReadOnly Property TerminalLocked As Boolean
        Get
            Dim bLocked As Boolean
            If m_objTerminalLock IsNot Nothing Then
                bLocked = m_objTerminalLock.TerminalLocked
            Else
                bLocked = False
            End If
            Return bLocked
        End Get
    End Property

    ''' <summary>
    ''' Handles a long press on the top status bar. It first counts as user activity, which resets
    ''' the idle timing.
    ''' </summary>
    Private Sub m_objStatusBarTop_LongPaneClick(ByVal sender As Object, ByVal e As CustomControl.StatusBarControl.StatusBarControlEventArgs) Handles m_objStatusBarTop.LongPaneClick
        If m_ObjBaseForm IsNot Nothing Then
            m_ObjBaseForm.ResetActivity()
        End If

        Select Case e.Item.StatusType
            Case StatusBarControl.eStatusTypes.eLogo
                Dim bShowCode As Boolean = False
                ' The code is shown unless the hide option is set. When it is hidden, the keypad
                ' must hold one fixed entry, and the keypad is then cleared so the entry is not
                ' used as a quantity.
                bShowCode = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eHideEngineerCode)
                If Not bShowCode Then
                    Dim szKeyPadText As String = String.Empty
                    If m_ObjKeyPad IsNot Nothing Then
                        szKeyPadText = m_ObjKeyPad.QtyText
                    End If
                    If szKeyPadText = "25451855" Then
                        bShowCode = True
                        ResetKeyPad(False)
                    End If
                End If
                If bShowCode Then
                    SafeShowMsgBox(String.Empty, CStr(cClerk.EngineerCode()), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
                ' Memory is flushed on every long press of the logo, whether or not the code was
                ' shown.
                MemoryManagement.FlushAllMemory()

            Case StatusBarControl.eStatusTypes.eIPAddress
                SafeShowMsgBox("IP Address", "IP = " & gblOptions.cThisECR.IPAddress, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
        End Select
    End Sub

    ''' <summary>
    ''' Runs a logon or logoff on the UI thread and returns LogonLogoff's result. It returns False
    ''' when called off the UI thread and the invoke fails, or when keyboard input is already being
    ''' processed.
    ''' </summary>
    Public Function LogonLogoffCommand(ByRef objJournal As CustomControl.CustomJournal, ByVal szText As String, ByVal eType As EposDatabase.cClerkRec.eLogonType, ByVal bCheckCompulsions As Boolean, ByVal bFromSignOnCheck As Boolean, ByVal bShowCantConnectError As Boolean, ByVal bIgnoreRevertBacktoMenuCheck As Boolean, ByVal bIgnoreClerkRestrictions As Boolean, ByVal bUnattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, ByVal szFromFunc As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal bFromInactiveTimer As Boolean) As Boolean
        Dim bRet As Boolean = False
        If InvokeRequired Then
            Dim objd As New DelegateLogonLogoffCommand(AddressOf LogonLogoffCommand)
            Dim objParams As Object() = New Object() {objJournal, szText, eType, bCheckCompulsions, bFromSignOnCheck, bShowCantConnectError, bIgnoreRevertBacktoMenuCheck, bIgnoreClerkRestrictions, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, szFromFunc, objThisEcr, bFromInactiveTimer}
            Try
                bRet = CBool(m_ObjBaseForm.Invoke(objd, objParams))
                ' Of the ByRef arguments, only objTrans is taken back after the invoke. It is read
                ' from slot 13 of the argument array, which is its position in the list.
                objTrans = CType(objParams(13), EposDatabase.cTransaction)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        ElseIf SetProcessingKeyboardInput() Then
            ' The log records the caller and the length of the entered text, never the text
            ' itself.
            cLog.Log(gblOptions.szAppPath, eLogType.eLogSignOn, "In LogonLogoffCommand From: " & szFromFunc & " Type: " & CStr(CInt(eType)) & " Text Length: " & CStr(Len(szText)))
            ' Keyboards, the key count and the inactivity timer are turned off around the logon
            ' and restored afterwards in reverse order. This stops key presses or an idle timeout
            ' from running in the middle of it.
            DisableKeyboards()
            HandleKeyCount += 1
            InactiveTimerEnabled = False
            bRet = LogonLogoff(objJournal, szText, eType, bCheckCompulsions, bFromSignOnCheck, bShowCantConnectError, bIgnoreRevertBacktoMenuCheck, bIgnoreClerkRestrictions, m_objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "LogonLogoffCommand:" & szFromFunc, objThisEcr, bFromInactiveTimer)
            InactiveTimerEnabled = True
            HandleKeyCount -= 1
            EnableKeyboards()
            ProcessingKeyboardInput = False
            If objTrans Is Nothing Then
                cLog.Log(gblOptions.szAppPath, eLogType.eLogSignOn, "Out LogonLogoffCommand From: " & szFromFunc & " Ret: " & CStr(bRet) & " No Trans")
            Else
                cLog.Log(gblOptions.szAppPath, eLogType.eLogSignOn, "Out LogonLogoffCommand From: " & szFromFunc & " Ret: " & CStr(bRet) & " We Have Trans Object " & objTrans.TransactionGUID & " " & objTrans.TrackDescription)
            End If
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Opens the double-clicked table as the current sale. It does nothing in multi-select mode, or
    ''' when the sign-on check does not return OK.
    ''' </summary>
    Private Sub m_objTablePlan_TableDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.TablePlan.TablePlanEventArgs) Handles m_objTablePlan.TableDoubleClicked
        Dim objReturn As New KEYRETURN_STRUCT
        Dim bTableOpened As Boolean = False

        objReturn.szText = String.Empty
        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK

        If m_ObjBaseForm IsNot Nothing Then
            m_ObjBaseForm.ResetActivity()
        End If

        If Not m_objTablePlan.MultiSelectMode Then
            objReturn = SignOnCheck(m_ObjJournal, gblOptions.objCurrentTransaction, Nothing, False, m_objRearForm, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
            If objReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                ' Needs a table with status info, and it must win the keyboard-processing flag. It
                ' uses the same disable and restore bracket as LogonLogoffCommand.
                If e.Table IsNot Nothing AndAlso e.Table.StatusInfo IsNot Nothing AndAlso SetProcessingKeyboardInput() Then
                    DisableKeyboards()
                    HandleKeyCount += 1
                    InactiveTimerEnabled = False
                    bTableOpened = OpenTable(m_ObjJournal, gblOptions.objCurrentTransaction, EposDatabase.cTransaction.eTrackType.eTable, True, e.Table.m_lTableNo, False, True, True, gblOptions.objCurrentClerk, New PosLinkKeyEventArgs(), m_objRearForm, False, False, String.Empty, e.Table.ResTableRef, e.Table, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice)
                    InactiveTimerEnabled = True
                    HandleKeyCount -= 1
                    EnableKeyboards()
                    ProcessingKeyboardInput = False
                End If
                If bTableOpened Then
                    ' The mode exit event fires only when the table really opened.
                    DoExitModeEvent(gblOptions.objCurrentTransaction)
                End If
            End If
        End If
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' A key under the journal carries the number of the function it runs, and runs it as a
    ''' function key would.
    ''' </summary>
    Private Sub m_ObjJournal_OnUserKeyPress(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.cKeyPressEventArgs) Handles m_ObjJournal.OnUserKeyPress
        ' Missing item data, or data that converts to a number below 1, is ignored.
        If e.ItemData Is Nothing OrElse cUtilities.StringToLong(CStr(e.ItemData)) < 1 Then Exit Sub

        ' The button has a nominal size and exists only so that HandleKey sees a function key
        ' whose offset is the number carried by the item.
        Dim objKey As New CustomControl.KeyboardControl.cButton(cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandard)
        objKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.FunctionKey
        objKey.KeyOffset = CInt(cUtilities.StringToLong(CStr(e.ItemData)))
        HandleKey(m_ObjJournal, gblOptions.objCurrentTransaction, objKey, False, Nothing, False, String.Empty, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False,
                  gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
    End Sub

    ''' <summary>
    ''' A table picked on the plan is shown on the table plan key; after Move Table it is where the marked table's bill
    ''' goes, and the plan is shown again.
    ''' </summary>
    Private Sub m_objTablePlan_TableSelected(ByVal sender As Object, ByVal e As CustomControl.TablePlan.TablePlanEventArgs) Handles m_objTablePlan.TableSelected
        If m_ObjBaseForm IsNot Nothing Then m_ObjBaseForm.ResetActivity()
        ' The move happens only while a source table is marked and the pick is a different table.
        ' Picking the source table again just shows it.
        If MoveFromTable IsNot Nothing AndAlso e.Table IsNot Nothing AndAlso e.Table IsNot MoveFromTable Then
            Dim objBill As CustomControl.cTablePlanStatusInfo = GetTableSelection(MoveFromTable)
            ' The bill is looked up from the marked table and moved only when one is found. Either
            ' way the mark is cleared and the plan status is rebuilt.
            If objBill IsNot Nothing Then Call New cTracking().MoveTrack(MoveFromTable, objBill.FileName, e.Table, gblOptions.objCurrentClerk, m_ObjBaseForm, gblOptions.cThisECR, False, gblOptions.szAppPath)
            MoveFromTable = Nothing
            InitTableStatus(False, True, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, False)
        End If
        OnTablePlanTableSelected(e.Table, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, False)
    End Sub

    ''' <summary>
    ''' Shows a table's name, covers and customer on the table plan key, with its level.
    ''' </summary>
    Private Sub OnTablePlanTableSelected(ByVal objTable As CustomControl.TablePlanDetRec, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, ByVal bUnattended As Boolean)
        ' A missing table clears the key's text after its items have already been cleared.
        If m_objTablePlanKey Is Nothing Then Exit Sub

        m_objTablePlanKey.ClearItems()
        If objTable Is Nothing Then
            m_objTablePlanKey.TableText = String.Empty
            Exit Sub
        End If

        Dim szText As String = cUsrTxt.Txt("Table") & " " & objTable.Caption
        ' Covers and the customer name are added only when present. For example, table 12 with 4
        ' covers and no customer shows Table 12 followed by two spaces and Covers: 4.
        If objTable.m_lCovers > 0 Then szText &= "  " & cUsrTxt.Txt("Covers") & ": " & objTable.m_lCovers
        If objTable.CustomerName IsNot Nothing AndAlso objTable.CustomerName.Length > 0 Then szText &= "  " & objTable.CustomerName
        m_objTablePlanKey.TableText = szText
        If m_objTablePlan IsNot Nothing Then m_objTablePlanKey.LevelName = m_objTablePlan.CurrentLevelName
    End Sub

    ''' <summary>
    ''' Tells the file import service this terminal is alive, with the terminal's details, and
    ''' returns its answer (updates, commands and messages waiting, suspension, the company and
    ''' location names). Nothing when the service gave no answer.
    ''' </summary>
    Private Function SendHeartBeat() As cEPOSFileImportRequests.HeartbeatResult
        ' Fills the terminal details the service records on each heartbeat, including the licence
        ' number, the version and the business date.
        Dim objThisEcr As cECRRec = gblOptions.cThisECR
        Dim objInfo As New cEPOSFileImportRequests.TerminalInfoRec
        With objInfo
            .Description = objThisEcr.Description
            .IpAddress = objThisEcr.IPAddress
            .HostName = objThisEcr.HostName
            .ReceiptPrinter = objThisEcr.ReceiptPrinter
            .IsMaster = objThisEcr.IsMaster
            .PosLocation = objThisEcr.EcrLocation
            .DefaultKeyboardLevel = CInt(objThisEcr.DefaultKeyboardLevel)
            .DefaultPriceLevel = objThisEcr.DefaultPriceLevel
            .DefaultSeatArea = objThisEcr.DefaultSeatArea
            .LicenceNo = gblOptions.objLicenceInfo.m_lLicenceNo
            .CurrentVersion = gblOptions.szVersionString
            .BusinessDate = objThisEcr.BusinessDate
        End With

        Dim objRequest As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName,
                                                      cGlobalOptions.GetOption.WebServicePassword, objThisEcr, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objResult As cEPOSFileImportRequests.HeartbeatResult = Nothing
        Try
            ' An exception from the request is reported through DoAssert, and the function then
            ' returns Nothing. The caller treats Nothing as no reply and retries sooner.
            objResult = objRequest.Heartbeat(objInfo)
        Catch ex As Exception
            DoAssert(ex)
        End Try
        ' The request is disposed on both the success path and the exception path.
        objRequest.Dispose()
        ' An error reply is logged but still returned, so the caller reads its counts and flags as
        ' for any other reply.
        If objResult IsNot Nothing AndAlso objResult.IsError Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eGeneral, "SendHeartBeat: " & objResult.Errormessage)
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Takes the terminal lock off the screen where it is up, and shows the main keyboard again
    ''' if it was showing when the terminal was locked.
    ''' </summary>
    Public Sub UnlockScreen(ByVal objThisEcr As cECRRec)
        ' Does nothing when there is no lock control or the terminal is not locked.
        If m_objTerminalLock Is Nothing OrElse m_objTerminalLock.TerminalLocked = False Then Exit Sub
        m_objTerminalLock.TerminalLocked = False
        m_objTerminalLock.Visible = False
        ' The main keyboard is shown again only if the lock recorded that it was visible before.
        If CBool(m_objTerminalLock.MainKeyboardVisible) AndAlso MainKeyboard IsNot Nothing Then MainKeyboard.Visible = True
    End Sub

    ''' <summary>
    ''' Stops the printer error watcher, if one runs.
    ''' </summary>
    Public Sub StopWatchingPrinterErrors()
        If m_objPrinterErrors IsNot Nothing Then m_objPrinterErrors.StopWatcher()
    End Sub

    ''' <summary>
    ''' Another program has set the session number: it is read again from the session table.
    ''' </summary>
    Public Sub OnSetSessionNo()
        ' A new session object is built, which reloads the session number from the app folder's
        ' data.
        m_objSession = New EposDatabase.cSession(gblOptions.szAppPath)
    End Sub

    ''' <summary>
    ''' Called when the main menu leaves for sales (or the table plan): the sale takes the
    ''' terminal's default seating area when it has none, and the price level in force is shown.
    ''' </summary>
    Public Sub OnAfterMainMenuMode(ByVal eNewMode As EngineEnums.eMode, ByRef objTrans As cTransaction)
        ' The terminal default applies only when the sale has no seating area (below 1) and the
        ' terminal has one set (above 0).
        If objTrans IsNot Nothing AndAlso objTrans.SeatingArea < 1 AndAlso gblOptions.cThisECR.DefaultSeatArea > 0 Then
            ChangeSeatingArea(m_ObjJournal, CInt(gblOptions.cThisECR.DefaultSeatArea), objTrans, gblOptions.objCurrentClerk, gblOptions.cThisECR)
        End If
        ' The price level status is refreshed every time, even when the seating area was not
        ' changed.
        UpdatePriceLevelStatus(m_ObjJournal, objTrans, True, gblOptions.objCurrentClerk, m_objRearForm, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast)
    End Sub
End Class
