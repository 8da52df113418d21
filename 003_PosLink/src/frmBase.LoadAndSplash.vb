' Runs the main form's startup. The Load handler fills the global options from machine
' information, from marker files in the application folder and from command-line arguments. Some
' arguments trigger one-shot maintenance runs that exit straight away. It then optionally lets the
' user switch database and shows a splash screen modally while a thread running LoadThread carries
' on loading. SetWindowState marshals onto the UI thread with Invoke and UpdateSplashText guards
' against a missing splash, so both can be called from that thread. AfterExceptionCaused is hooked
' into the unhandled-exception manager so input is re-enabled after an error.
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.Runtime.InteropServices

Imports CustomControl
Imports EposDatabase
Imports System.Diagnostics

Partial Public Class frmBase
    Inherits System.Windows.Forms.Form
    Implements SingleInstancing.SingleInstancing.ISingleInstanceEnforcer


    ''' <summary>
    ''' Re-enables mouse input on every keypad, menu grid and table plan control, turns MenuPad
    ''' event raising back on, resets the key processor's count and busy flag, and hides the wait
    ''' cursor. The whole body sits in one Try with an empty Catch, so a failure during recovery
    ''' never raises another exception from this handler.
    ''' </summary>
    Private Sub AfterExceptionCaused(sender As Object, e As EventArgs)
        Try
            FunctionBar.MouseEventsDisabled = False
            MainKeyboard.MouseEventsDisabled = False
            NumericKeyboard.MouseEventsDisabled = False
            QuickServiceKeyboard.MouseEventsDisabled = False
            MenuPad.MouseEventsDisabled = False
            MenuGrid1.MouseEventsDisabled = False
            TablePlan1.MouseEventsDisabled = False
            TablePlanKey1.MouseEventsDisabled = False

            MenuPad.EnableRaisingEvents = True
            ' m_ProcessKeys is checked because an exception can occur before it has been created
            ' during startup.
            If Not m_ProcessKeys Is Nothing Then
                m_ProcessKeys.HandleKeyCount = 0
                m_ProcessKeys.ProcessingKeyboardInput = False
            End If
            SafeShowWaitCursor(False)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Disposes any previous image first, so its resources are released before it is replaced.
    ''' Candidates are tried in order: files matching scrnsave*.* in the application folder, then
    ''' the embedded resource.
    ''' </summary>
    Private Sub ReadBackGroundImage()
        If Not m_objBackImage Is Nothing Then
            Try
                m_objBackImage.Dispose()
                m_objBackImage = Nothing
            Catch ex As Exception

            End Try
        End If
        'No Background Read, Create A New One
        Dim aryScreenSaveFiles As String() = cUtilities.GetFilesEx(gblOptions.szAppPath, "scrnsave*.*")
        If Not aryScreenSaveFiles Is Nothing Then
            For Each szFile As String In aryScreenSaveFiles
                If Not szFile Is Nothing Then
                    ' Each candidate is copied to an "InUse_" name and the image is loaded from
                    ' the copy. Image.FromFile keeps its source file locked while the image lives,
                    ' so the original stays free to be replaced. Example: C:\Pos\scrnsave1.jpg is
                    ' copied to C:\Pos\InUse_scrnsave1.jpg.
                    Dim szNewFile As String = gblOptions.szAppPath & "InUse_" & System.IO.Path.GetFileName(szFile)
                    cUtilities.CopyFile(szFile, szNewFile)

                    If cUtilities.FileExists(szNewFile) Then
                        Try
                            m_objBackImage = Image.FromFile(szNewFile, True)
                        Catch ex As Exception
                            m_objBackImage = Nothing
                        End Try
                        ' The first file that loads as an image wins. A file that fails to load
                        ' leaves the image Nothing, and the loop moves on to the next candidate.
                        If Not m_objBackImage Is Nothing Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        If m_objBackImage Is Nothing Then
            Try
                m_objBackImage = My.Resources.AccessScrnsave
            Catch ex As Exception
                m_objBackImage = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Hides each child control that is still alive and returns True if any child is already
    ''' disposed. frmBase_Load treats that as a reason to exit instead of continuing startup.
    ''' Disposed controls are skipped rather than hidden, and a failure to hide one control does not
    ''' stop the others.
    ''' </summary>
    Private Function HideAllControls() As Boolean
        Dim bHIdden As Boolean = False
        For Each ctl As Control In Me.Controls
            If Not ctl.IsDisposed Then
                Try
                    ctl.Visible = False
                Catch ex As Exception

                End Try
            Else
                bHIdden = True
            End If
        Next
        Return bHIdden
    End Function


    Private Sub frmBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A fresh GUID on every start identifies this running instance.
        gblOptions.InstanceGUID = Guid.NewGuid.ToString()
        ' The application path is set first because every marker file, log folder and config path
        ' below is formed by appending a file name directly to it.
        gblOptions.szAppPath = cUtilities.GetAppPath()
        gblOptions.szPosUpdatesDomain = cCheckForUpdates.PosUpdatesDomain(gblOptions.szAppPath)

        gblOptions.eLookAndFeel = enumLookAndFeel.eStandard

        gblOptions.objInternetCommsStatus = New cCommsCheck(False)
        gblOptions.objLoyaltyCommsStatus = New cCommsCheck(True)

        gblOptions.eDeviceMode = enumDeviceMode.eNormal

        ' The log folder is created before the first cLog.Log call below.
        cUtilities.CreateFolder(gblOptions.szAppPath & "LogFiles")

        ' When more than one PosLink window is open, the attempt is logged and the app exits
        ' before any marker file or database is touched.
        If cSendMessage.WindowOpenCount > 1 Then
            cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.Debug, "Cannot Load PosLink as PosLink Already Running", EposDatabase.cLog.SeverityLevel.Severe)
            ExitApp(True, frmBase.eExitType.eUnknown, True)
            Exit Sub
        End If

        ' Quit.txt and ReadConfig.txt are cleared at start so that files left from a previous run
        ' are not picked up by this one.
        cUtilities.DeleteFile(gblOptions.szAppPath & "Quit.txt")
        cUtilities.DeleteFile(gblOptions.szAppPath & "ReadConfig.txt")
        cUtilities.DeleteFilesFromFolder(gblOptions.szAppPath, "LogVerifone.txt", 7)

        'Hook Unhandled Exception Events
        AddHandler UnhandledExceptionManager.AfterExceptionCaused, AddressOf AfterExceptionCaused
        ' Both handlers are hooked before the remaining startup work, so errors raised later in
        ' Load go through AfterExceptionCaused.
        AddHandler UnhandledExceptionManager.BeforeExceptionCaused, AddressOf BeforeExceptionCaused

        Dim objMotherBoardInfo As cUtilities.cMotherBoardInfo = cUtilities.GetMotherBoardInfo()
        gblOptions.szMotherboardManufacturer = objMotherBoardInfo.m_szMotherboardManufacturer
        gblOptions.szBiosManufacturer = objMotherBoardInfo.m_szBiosManufacturer
        gblOptions.szBiosVersion = objMotherBoardInfo.m_szBiosVersion
        gblOptions.szBiosSerial = objMotherBoardInfo.m_szBiosSerial
        gblOptions.szMotherboardProductID = objMotherBoardInfo.m_szMotherboardProductID
        gblOptions.szMotherboardSerialNo = objMotherBoardInfo.m_szMotherboardSerialNo

        ' Only the presence of these marker files matters; their contents are never read.
        If cUtilities.FileExists(gblOptions.szAppPath & "DotNet4Enabled.txt") Then
            gblOptions.bDotNet4Compatable = True
        End If

        If cUtilities.FileExists(gblOptions.szAppPath & "Windows10.txt") Then
            gblOptions.eLookAndFeel = enumLookAndFeel.eWindows10
        End If

        If cUtilities.FileExists(gblOptions.szAppPath & "beta.txt") Then
            gblOptions.bBeta = True
        End If

        ' ManualEOD.txt survives a restart only on beta installs; otherwise it is deleted on every
        ' start.
        If gblOptions.bBeta = False Then
            cUtilities.DeleteFile(gblOptions.szAppPath & "ManualEOD.txt")
        End If

        If cUtilities.FileExists(gblOptions.szAppPath & "ShowAllBookings.txt") Then
            gblOptions.bShowAllBookings = True
        End If

        Me.ShowIcon = True
        Me.Icon = My.Resources.icon48X483

        SafeBringToFront()

        Me.BackgroundImageLayout = ImageLayout.Stretch

        'Set Version No
        gblOptions.szVersionString = cUtilities.FileVersionString(System.Reflection.Assembly.GetExecutingAssembly)
        ' A FakeVersion.txt override is read and stripped of all line breaks. If anything remains,
        ' it replaces the assembly version string. The file is deleted after being read, so the
        ' override lasts for this run only. Example: "1.2.3" followed by CR LF becomes "1.2.3".
        Dim szFakeVersionFile As String = gblOptions.szAppPath & "FakeVersion.txt"
        If cUtilities.FileExists(szFakeVersionFile) Then
            Dim szVersion As String = cUtilities.ReadFile(szFakeVersionFile)
            szVersion = szVersion.Replace(vbNewLine, "")
            szVersion = szVersion.Replace(vbCr, "")
            szVersion = szVersion.Replace(vbLf, "")
            If Not String.IsNullOrEmpty(szVersion) Then
                gblOptions.szVersionString = szVersion
            End If
            cUtilities.DeleteFile(szFakeVersionFile)
        End If

        gblOptions.szLatestFrameWork = cUtilities.LatestFramework()
        gblOptions.szOSVersion = cUtilities.OSName
        gblOptions.iOSNo = cUtilities.OSVersionNo()

        ' cRecordset gets the path before any LoadConfig or database call below.
        cRecordset.SetAppPath(gblOptions.szAppPath)

        Dim bHidden As Boolean = HideAllControls()

        ' Command-line processing and screen setup run only when no disposed child control was
        ' found.
        If bHidden = False Then
            m_objArgs = New cCommandLineArgs
            If m_objArgs.HelpShown = True Then
                ExitApp(True, frmBase.eExitType.eUnknown, True)
                Exit Sub
            End If
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eSQLSelectServer) Then
                ' Cancelling the SQL server selection deletes the config and exits. Confirming it
                ' reloads the config so the chosen server is used from here on.
                If SafeShowSelectSqlServer(1) <> DialogResult.OK Then
                    cRecordset.DeleteConfig()
                    ExitApp(True, frmBase.eExitType.eUnknown, True)
                    Exit Sub
                End If
                cRecordset.LoadConfig()
            End If


            ' Fixing a suspect database is a one-shot run: the result is reported and the app
            ' always exits.
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eFixSuspectDB) Then
                Dim rs As New cRecordset
                If rs.FixSuspect = True Then
                    MsgBox("Fix OK")
                Else
                    MsgBox("Fix Failed" & vbNewLine & rs.GetLastError.Description)
                End If
                ExitApp(True, frmBase.eExitType.eUnknown, True)
                Exit Sub
            End If

            ' The log is shrunk before the database. Unlike the fix option, startup continues
            ' after the shrink.
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eShinkDatabase) Then
                Dim rs As New cRecordset
                rs.ShrinkLog()
                If rs.ShrinkDatabase = True Then
                    MsgBox("Shrink OK")
                Else
                    MsgBox("Shrink Failed" & vbNewLine & rs.GetLastError.Description)
                End If

            End If

            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eNoPopup) Then
                gblOptions.bNoPopups = True
            End If
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eNoBackup) Then
                gblOptions.bNoBackup = True
            End If

            ' Device mode is derived from the primary screen's working area. It becomes portrait
            ' when the area is narrower than it is tall. A width under 600 overrides that with
            ' small-device mode. Example: 480x800 ends as eSmallDevice, and 768x1024 ends as
            ' ePortrait.
            gblOptions.ScreenRect = Screen.PrimaryScreen.WorkingArea
            If gblOptions.ScreenRect.Width < gblOptions.ScreenRect.Height Then
                gblOptions.eDeviceMode = enumDeviceMode.ePortrait
            End If
            ' Check screen size, switch to small device mode at start up on narrow screens
            If gblOptions.ScreenRect.Width < 600 Then
                gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice
            End If


            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eRunInWindow) Then
                gblOptions.bWindowMode = True
                SetWindowState(FormWindowState.Normal)
            Else
                SetWindowState(FormWindowState.Maximized)
            End If

            If gblOptions.bWindowMode = True Then
                ' Width and height arguments apply only in window mode. A value that converts to
                ' zero or less is ignored, which keeps the size set by SetWindowState.
                If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eSetWidth) Then
                    Dim iWidth As Integer = cUtilities.StringToInt(m_objArgs.Data(cCommandLineArgs.eCommandArg.eSetWidth))
                    If iWidth > 0 Then
                        Me.Width = iWidth
                    End If
                End If
                If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eSetHeight) Then
                    Dim iHeight As Integer = cUtilities.StringToInt(m_objArgs.Data(cCommandLineArgs.eCommandArg.eSetHeight))
                    If iHeight > 0 Then
                        Me.Height = iHeight
                    End If
                End If
            End If

            ' The Scale Uses A DLL Variable That Must Be Initialised Before We Can Read Data
            Dim objInitScaleDLLChecksumResult As cInitScaleDLLChecksumResult = cEposEngine.InitScaleDLLChecksum()
            ' When the scale checksum cannot be initialised, the error is shown in a modal box and
            ' the app exits before any data is read.
            If objInitScaleDLLChecksumResult.m_bError = True Then
                Dim frm As New frmMsgBox(cUsrTxt.Txt("Scale Error"), objInitScaleDLLChecksumResult.m_szError)
                frm.initOK()
                frm.ShowDialog()
                frm.Dispose()
                ExitApp(True, frmBase.eExitType.eUnknown, True)
                Exit Sub
            End If
        End If

        If bHidden = True Then
            ExitApp(True, frmBase.eExitType.eUnknown, True)
            Exit Sub
        End If

        ReadBackGroundImage()

        ' The database config is loaded before listing, so the current DatabaseName is known and
        ' can be preselected.
        cRecordset.LoadConfig()

        'Ask the user which Database is to be used

        Dim aryDatabases As New ArrayList
        Dim arySources As New ArrayList

        ' Each database name returned by ListDatabases is wrapped in a cDatabaseFile carrying the
        ' current database type. The dialog is shown only when at least one database is found.
        If cRecordset.ShowDatabaseSelection = True Then
            arySources = New cRecordset().ListDatabases()
            If arySources.Count >= 1 Then
                For Each szDatabase As String In arySources
                    Dim objDbFile As New cRecordset.cDatabaseFile
                    objDbFile.m_eType = cRecordset.DatabaseType
                    objDbFile.m_szFileName = szDatabase
                    aryDatabases.Add(objDbFile)
                Next
            End If

            If aryDatabases.Count >= 1 Then
                Dim frm As New frmSelectDatabase

                frm.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", cUsrTxt.Txt("Database"))
                frm.ShowHeaders() = True
                frm.WantAddNewButton() = True
                frm.Title() = "Select Database"

                frm.ItemPadding(14)

                For Each ds As cRecordset.cDatabaseFile In aryDatabases
                    Dim lv As New CustomControl.RoundedListview.RoundedListViewItem
                    lv.ItemData = ds
                    lv.SetItem(1, 1, ds.m_szFileName)
                    frm.AddItem(lv)
                    If ds.m_szFileName = cRecordset.DatabaseName Then
                        frm.SelectItem(lv)
                    End If
                Next

                ' If left unattended, the dialog closes itself as though its first button had been
                ' pressed.
                frm.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton1)
                frm.ShowDialog(Me)

                If frm.DialogResult = DialogResult.OK Then
                    Dim objDatabaseFile As cRecordset.cDatabaseFile = DirectCast(frm.SelectedItem(), cRecordset.cDatabaseFile)
                    ' The switch only happens when the user picks a database different from the
                    ' current one. The current database is closed, the config is reloaded, the new
                    ' name is set and the config is saved. If dbconfig.txt has content, that
                    ' content is passed to cTracking. Finally the server application process is
                    ' killed.
                    If objDatabaseFile Is Nothing = False AndAlso objDatabaseFile.m_szFileName <> cRecordset.DatabaseName Then
                        cRecordset.CloseDatabase(True, gblOptions.szAppPath)
                        cRecordset.LoadConfig()
                        cRecordset.DatabaseName = objDatabaseFile.m_szFileName
                        cRecordset.UpdateDatabaseConfig(gblOptions.szAppPath)

                        Dim szFileBoxFile As String = cUtilities.ReadFile(gblOptions.szAppPath & "dbconfig.txt")
                        If String.IsNullOrEmpty(szFileBoxFile) = False Then
                            Dim objTracking As New cTracking
                            objTracking.UpdateDbConfig(szFileBoxFile)
                            objTracking.Disconnect()
                        End If

                        cSendMessage.KILLApplication(cSendMessage.eApplication.ServerAPP)
                    End If
                End If

                frm.Dispose()
                frm = Nothing
            End If
        End If

        Me.Focus()

        ' The beta notice is suppressed when popups are disabled by argument.
        If gblOptions.bBeta AndAlso gblOptions.bNoPopups = False Then
            SafeShowMsgBox("Beta Release", "You Are Running A Beta Release", 10, frmMsgBox.eButtons.eOK)
        End If

        Dim szLicenceUrl As String = cUtilities.GetLicenceURL(gblOptions.szAppPath)
        ' A licence host other than the default triggers a notice unless popups are off. A host
        ' beginning with "preprod", in any letter case, also flags a pre-production install.
        If szLicenceUrl <> "licence.vendor.example" Then
            If gblOptions.bNoPopups = False Then
                SafeShowMsgBox("Licence Server", "You Are Pointing To " & szLicenceUrl, 10, frmMsgBox.eButtons.eOK)
            End If
            If szLicenceUrl.ToLower.StartsWith("preprod") = True Then
                gblOptions.IsPreProd = True
            End If
        End If

        If cUtilities.FileExists(gblOptions.szAppPath & "beta.txt") Then
            gblOptions.bBeta = True
        End If

        'Start The App
        Dim strText As String = gblOptions.szVersionString
        If gblOptions.bBeta Then
            strText &= " Beta"
        End If
        'Splash Screen
        m_objSplash = New EposSplashScreen(strText, False)

        ' Create New Thread To Handle Launching The Menu
        Dim objThread = New System.Threading.Thread(New ThreadStart(AddressOf LoadThread))
        objThread.Name = "Base LoadThread"
        objThread.Start()

        m_objSplash.StartPosition = FormStartPosition.CenterParent
        m_objSplash.ShowDialog(Me)

    End Sub

    Private Delegate Sub DelegateSetWindowState(ByVal eState As FormWindowState)
    ''' <summary>
    ''' Can be called from any thread. Off the UI thread, it re-invokes itself through the delegate,
    ''' and any error from Invoke is discarded.
    ''' </summary>
    Private Sub SetWindowState(ByVal eState As FormWindowState)
        If Me.InvokeRequired = True Then
            Dim d As New DelegateSetWindowState(AddressOf SetWindowState)
            Try
                Me.Invoke(d, New Object() {eState})
            Catch ex As Exception

            End Try
        Else

            Select Case eState
                ' Normal gives a sizable window with all title-bar buttons, placed at 0,0 and
                ' filling the working area. Maximized gives a borderless window with no control
                ' box.
                Case FormWindowState.Normal
                    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                    Me.WindowState = FormWindowState.Normal

                    Me.ControlBox = True
                    Me.MinimizeBox = True
                    Me.MaximizeBox = True

                    Me.Left = 0
                    Me.Top = 0
                    Me.Width = m_objMyComputer.Screen.WorkingArea.Width
                    Me.Height = m_objMyComputer.Screen.WorkingArea.Height

                Case FormWindowState.Maximized
                    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                    Me.ControlBox = False
                    Me.MinimizeBox = False
                    Me.MaximizeBox = False
                    Me.WindowState = FormWindowState.Maximized
            End Select
            ' The requested state is assigned last in every case, including states that neither
            ' branch handles.
            Me.WindowState = eState
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when there is no splash. Any exception thrown while updating the text or
    ''' advancing progress is discarded, so callers on the load thread are never interrupted.
    ''' </summary>
    Private Sub UpdateSplashText(ByVal szTxt As String, ByVal bIncProress As Boolean)
        If m_objSplash Is Nothing = False Then
            Try
                m_objSplash.UpdateText(szTxt)
                If bIncProress = True Then
                    m_objSplash.IncrementProgress()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Callers must handle Nothing, which is returned when no splash screen exists.
    ''' </summary>
    Private Function SplashLabel() As Label
        If Not m_objSplash Is Nothing Then
            Return m_objSplash.lblStatus
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Checks each listed library in order: the file must exist and must load with
    ''' Assembly.LoadFile. The first failure writes a message into szErr and returns False. A
    ''' Nothing or empty path skips every check and returns True. A Nothing szErr is first replaced
    ''' with an empty string.
    ''' </summary>
    Public Function CriticalFileCheck(ByVal szAppPath As String, ByRef szErr As String) As Boolean
        If Not szAppPath Is Nothing AndAlso szAppPath.Length > 0 Then
            Dim aryFiles As New ArrayList()
            If szErr Is Nothing Then
                szErr = String.Empty
            End If
            aryFiles.Add(szAppPath & "Interop.SpeechLib.dll")
            aryFiles.Add(szAppPath & "EposComms.dll")
            aryFiles.Add(szAppPath & "Speech.dll")
            aryFiles.Add(szAppPath & "CustomControl.dll")
            aryFiles.Add(szAppPath & "EposDatabase.dll")
            aryFiles.Add(szAppPath & "BioMetricsV2.dll")
            aryFiles.Add(szAppPath & "NWML.dll")
            aryFiles.Add(szAppPath & "Speech.dll")
            If aryFiles.Count > 0 Then
                For Each szFile As String In aryFiles
                    If cUtilities.FileExists(szFile) = False Then
                        szErr = "Missing File: " & szFile
                        Return False
                    Else
                        Dim objAssembly As System.Reflection.Assembly
                        Try
                            objAssembly = System.Reflection.Assembly.LoadFile(szFile)
                        Catch ex As Exception
                            objAssembly = Nothing
                        End Try
                        If objAssembly Is Nothing Then
                            szErr = "Failed To Load: " & szFile
                            Return False
                        End If
                    End If
                Next
            End If
        End If
        Return True
    End Function

    Public Sub SendOffLineTransactions()
        ' Skipped entirely in small-device mode.
        If gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice Then Exit Sub
        Dim objKeyReturn As KEYRETURN_STRUCT
        objKeyReturn.szText = String.Empty
        Dim aryEFTPOS As ArrayList = New cEFTDevices().GetAllDevices
        If aryEFTPOS Is Nothing = False Then
            For Each objEFTDevice As cEFTDeviceRec In aryEFTPOS
                If objEFTDevice Is Nothing = False Then
                    ' Only devices flagged to send offline transactions at boot or end of day are
                    ' processed, through m_ProcessKeys, which must already exist. A non-empty
                    ' reply text causes a 500 ms pause before the next device.
                    If objEFTDevice.SendOffLineTransactionsAtBootEOD = True Then
                        objKeyReturn = m_ProcessKeys.SendOffLineTransactions(True, Nothing, False, objEFTDevice, Nothing, New PosLinkKeyEventArgs(), False)
                        If objKeyReturn.szText Is Nothing = False AndAlso objKeyReturn.szText.Length > 0 Then
                            Thread.Sleep(500)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Repeats until the licence file populates successfully or the user cancels. The by-reference
    ''' arguments report the outcome: bContinue becomes False on cancel, and the code, new-licence
    ''' and from-file flags come from the last file selection. If bContinue is False on entry, the
    ''' loop ends after its first pass.
    ''' </summary>
    Private Sub DoLicenceLoop(ByRef bContinue As Boolean, ByVal szLicenceFile As String, ByRef lCodeEntered As Long, ByRef bNewLicenceEntered As Boolean, ByRef bLicenceFromFile As Boolean)
        Dim bLicenceOK As Boolean = False
        While Not bLicenceOK
            Dim objPopulateResult As cLicenceInfo.cPopulateMembersResult = gblOptions.objLicenceInfo.PopulateMembers(szLicenceFile)
            ' For a corrupt file, when a terminal config is found with an ECR number above zero, a
            ' replacement licence is requested from the web service. Any data returned is saved
            ' and the file is populated again before it is judged.
            If objPopulateResult.m_bFileCorrupt Then
                Dim objEcrRec As New cECRRec
                Dim objTerminalConfig As New cTerminalConfig
                If objTerminalConfig.Find("", False) Then
                    objTerminalConfig.LoadEcrRec(gblOptions.szAppPath, objEcrRec)
                    If objEcrRec.EcrNo > 0 Then
                        Dim objRequests As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                        Dim objLicenceResult As cEPOSFileImportRequests.GetLicenceFileResult = objRequests.GetLicenceNumber(gblOptions.objLicenceInfo.PcSerialNo, objEcrRec.EcrNo, objEcrRec.Description, objEcrRec.IPAddress, gblOptions.szVersionString, objPopulateResult.m_iGenMethod)
                        If objLicenceResult Is Nothing = False AndAlso objLicenceResult.Data Is Nothing = False Then
                            cLicenceInfo.SaveLicenceDataFromServer(szLicenceFile, objLicenceResult.Data)
                            objPopulateResult = gblOptions.objLicenceInfo.PopulateMembers(szLicenceFile)
                        End If
                        objRequests.Dispose()
                    End If
                End If
                ' The terminal config is closed whether or not Find succeeded.
                objTerminalConfig.Close()
            End If
            bLicenceOK = objPopulateResult.m_bOK
            If Not bLicenceOK Then
                ' When the licence is still not valid, the user picks a licence file or enters a
                ' code. Unless they cancel, the loop tries populating again.
                Dim objSelectResult As SafeShowSelectFileResult = SafeShowSelectFile(szLicenceFile)
                If objSelectResult.m_bCancel Then
                    bContinue = False
                Else
                    lCodeEntered = objSelectResult.m_lCodeEntered
                    bNewLicenceEntered = objSelectResult.m_bNewLicenceEntered
                    bLicenceFromFile = objSelectResult.m_bFromFile
                End If
            End If
            If Not bContinue Then
                Exit While
            End If
        End While
    End Sub
End Class
