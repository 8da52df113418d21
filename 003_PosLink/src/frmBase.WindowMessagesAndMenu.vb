' Runs the till's main form: its start, the Windows messages it answers, idle timing, the screen
' saver and the main menu. LoadThread runs off the form's thread. It waits for the splash, opens
' the database, reads this terminal's record and options, and settles the licence.
' StartAfterLicence then builds the engine m_ProcessKeys from the form's controls, checks the
' tables, starts its background threads and InactiveThreadProc, and asks the form's thread to show
' the sales screen. WndProc offers each message to the engine first, then handles power,
' WM_COPYDATA and end-of-session messages itself. m_bRunning lets ExitApp run once and stops the
' loops; m_lNoActivity is counted up by InactiveThreadProc and reset to 0 by ResetActivity; work
' from other threads reaches the controls through Me.Invoke.
Option Explicit On
Imports System.Threading
Imports System.Runtime.InteropServices
Imports EposDatabase
Imports CustomControl

Partial Public Class frmBase
    Inherits System.Windows.Forms.Form
    Implements SingleInstancing.SingleInstancing.ISingleInstanceEnforcer

    ''' <summary>
    ''' The Win32 COPYDATASTRUCT as WM_COPYDATA's LParam points to it: dwData is a value of the
    ''' sender's choosing, cbData the number of bytes and lpData their address. A VB Structure is
    ''' laid out sequentially by default, so the fields must keep this order and these sizes for
    ''' PtrToStructure to read them.
    ''' </summary>
    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As Int32
        Public lpData As IntPtr
    End Structure

    ''' <summary>
    ''' Builds the form with every top-level control hidden except the status bars. The screens
    ''' appear once the engine lays them out after the start.
    ''' </summary>
    Public Sub New()
        ' Set before InitializeComponent, so it is in place before any control is created.
        cUsrTxt.AutoTransLateLang = cUsrTxt.eCountrys.eUK

        ' Any exception from the designer code is swallowed, so the form still comes up with
        ' whatever controls were created.
        Try
            InitializeComponent()
        Catch ex As Exception
        End Try

        ' Only Me.Controls is walked, the top level; a child control shows or hides with its
        ' parent.
        For Each objControl As Control In Me.Controls
            Try
                If objControl.IsDisposed = False Then
                    If Not TypeOf objControl Is CustomControl.StatusBarControl Then
                        objControl.Visible = False
                    Else
                        objControl.Visible = True
                    End If
                End If
            Catch ex As Exception
                ' The first control that throws ends the whole loop, and the controls after it
                ' keep the visibility the designer gave them.
                Return
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Turns a WM_COPYDATA message into a command. The bytes are read as ASCII text and split on
    ''' commas; the first field, upper-cased, chooses the case and the rest are its arguments.
    ''' Example: "recache,Plu,Clerk" caches only the table classes whose TableName is PLU or CLERK,
    ''' and "RECACHE," caches every one. m.Result is 1 whenever cbData &gt; 0, even for a command no
    ''' case knows, and 0 for an empty message.
    ''' </summary>
    Private Sub HandleCopyDataMsg(ByRef m As Message)
        Dim data As New COPYDATASTRUCT
        Dim data2 As New COPYDATASTRUCT

        ' The structure and the bytes it points to can be read only while this message is being
        ' handled, so both are copied out here before anything else runs.
        data2 = CType(Marshal.PtrToStructure(m.LParam, data.GetType), COPYDATASTRUCT)

        data = data2

        If data.cbData > 0 Then
            ' The upper bound is cbData - 1, so the array holds exactly cbData bytes; cbData 12
            ' gives indices 0 to 11.
            Dim byteRecieved(data.cbData - 1) As Byte
            Marshal.Copy(data.lpData, byteRecieved, 0, data.cbData)

            ' ASCIIEncoding turns any byte above 127 into '?'. A NUL the sender counts in cbData
            ' stays in the text, so it ends up in the last field.
            Dim returnString As String = (New System.Text.ASCIIEncoding).GetString(byteRecieved)
            If returnString IsNot Nothing Then
                ' cbData > 0 guarantees at least one character, so arrParams(0) always exists; a
                ' string with no comma gives a single field.
                Dim arrParams As String() = Split(returnString, ",")
                ' Upper-cased so commands match in any case; RECACHE compares table names
                ' upper-cased in the same way.
                Dim szType As String = arrParams(0).ToUpper
                Try
                    ' Logging is wrapped so a failing log cannot stop the command; the matching
                    ' "Out" entry follows the Select.
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Multimedia, "In HandleCopyDataMsg szType: " & szType & " Data: " & returnString)
                Catch
                End Try

                Select Case szType
                    ' Passed to the engine only once it exists; before that, or if the engine
                    ' throws, the command does nothing.
                    Case "ONSETSESSIONNO"
                        Try
                            If m_ProcessKeys IsNot Nothing Then
                                m_ProcessKeys.OnSetSessionNo()
                            End If
                        Catch
                        End Try
                    ' Reloads this terminal's record into gblOptions.cThisECR, the same object
                    ' every other part reads. Close runs whether or not Find succeeded, and any
                    ' failure is swallowed.
                    Case "REFRESHCONFIG"
                        Try
                            Dim objTerm As New cTerminalConfig
                            If objTerm.Find("", False) Then
                                objTerm.LoadEcrRec(gblOptions.szAppPath, gblOptions.cThisECR)
                            End If
                            objTerm.Close()
                        Catch
                        End Try
                    ' These two cases and QUIT_APP have no Try of their own. An exception from
                    ' them leaves this method, and WndProc's Catch then leaves bIgnore False, so
                    ' the message goes on to MyBase.WndProc.
                    Case "READBIOTEMPLATES"
                        cBioMetric.ReadBioTemplates()
                    Case "READBACKGROUNDIMAGES"
                        ReadBackGroundImage()
                    Case "RECACHE"
                        ' RECACHE does nothing until LoadThread has filled arrDataBaseTypes with
                        ' the table classes.
                        If gblOptions.arrDataBaseTypes Is Nothing = False Then
                            Dim bRecacheAll As Boolean = False

                            ' Exactly two fields with an empty second, "RECACHE,", means every
                            ' table; "RECACHE" on its own has one field and falls to the
                            ' named-tables branch, where it matches nothing.
                            If arrParams.Length = 2 AndAlso arrParams(1) = String.Empty Then
                                bRecacheAll = True
                            End If

                            If bRecacheAll Then
                                For Each objType As Type In gblOptions.arrDataBaseTypes
                                    Dim objRs As cRecordset

                                    Try
                                        ' LoadThread lists only non-abstract classes with a public
                                        ' parameterless constructor, so this normally succeeds; a
                                        ' type whose constructor throws is skipped and the rest go
                                        ' on.
                                        objRs = Activator.CreateInstance(objType.UnderlyingSystemType)
                                    Catch ex As Exception
                                        objRs = Nothing
                                    End Try

                                    If objRs Is Nothing = False Then
                                        objRs.Cache()
                                        If m_ProcessKeys IsNot Nothing Then
                                            ' Each freshly cached table is handed to the engine
                                            ' through CheckForReinits, so parts that depend on it
                                            ' can react; this happens only once the engine exists.
                                            m_ProcessKeys.CheckForReinits(objRs, Nothing, Nothing)
                                        End If
                                    End If
                                Next
                            Else

                                ' The named-tables case: each table class is created and compared
                                ' with every name given after the command.
                                For Each objType As Type In gblOptions.arrDataBaseTypes
                                    Dim objRs As cRecordset

                                    Try
                                        objRs = Activator.CreateInstance(objType.UnderlyingSystemType)
                                    Catch ex As Exception
                                        objRs = Nothing
                                    End Try

                                    If objRs Is Nothing = False Then
                                        ' Index 0 holds the command, hence i > 0. Exit For stops
                                        ' at the first match, so a name given twice still caches
                                        ' its table once.
                                        For i As Integer = 0 To arrParams.Length - 1
                                            If i > 0 Then
                                                If arrParams(i).ToUpper = objRs.TableName.ToUpper Then
                                                    objRs.Cache()
                                                    If m_ProcessKeys IsNot Nothing Then
                                                        m_ProcessKeys.CheckForReinits(objRs, Nothing, Nothing)
                                                    End If
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    ' Not from start-up, so ExitApp stores the open sale and stops the engine
                    ' before the form closes.
                    Case "QUIT_APP"
                        ExitApp(True, eExitType.eUnknown, False)
                End Select
                Try
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Multimedia, "Out HandleCopyDataMsg szType: " & szType)
                Catch
                End Try
            End If

            ' 1 tells the sender the message was taken, whichever case ran.
            m.Result = New IntPtr(1) ' True
        Else
            m.Result = New IntPtr(0)
        End If
    End Sub

    ''' <summary>
    ''' Gives the engine every message first; when it returns True the message is treated as
    ''' consumed here as well. The cases below answer power, copy-data and end-of-session messages
    ''' themselves. A message that no code consumes, including every message that reaches Case Else,
    ''' goes to MyBase.WndProc.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Dim bIgnore As Boolean = False

        ' Listen for operating system messages
        If m_ProcessKeys IsNot Nothing Then
            bIgnore = m_ProcessKeys.WndProc(m)
        End If

        If bIgnore = False Then
            Select Case m.Msg
                ' Taken only while the engine reports the battery icon shown; bIgnore is
                ' reassigned from ShowBatteryIcon, so without the icon the notice goes on to the
                ' base handler.
                Case NativeMethods.WM_POWERBROADCAST
                    Try
                        If m_ProcessKeys IsNot Nothing Then
                            bIgnore = m_ProcessKeys.ShowBatteryIcon
                        End If

                        If bIgnore = True Then
                            HandlePowerMsg(m)
                        End If
                    Catch
                    End Try
                ' bIgnore is set once the handler returns, so the result it set is not overwritten
                ' by MyBase.WndProc.
                Case NativeMethods.WM_COPYDATA
                    ' If HandleCopyDataMsg throws, bIgnore stays False and the base window
                    ' procedure gets the message.
                    Try
                        HandleCopyDataMsg(m)
                        bIgnore = True
                    Catch
                    End Try
                ' With no engine yet nothing is done here and the base handler runs. While
                ' biometrics install, the session end is held off; otherwise the till closes.
                Case WM_ENDSESSION
                    Try
                        If m_ProcessKeys IsNot Nothing Then
                            If m_ProcessKeys.InstallingBioMetrics = True Then
                                'ignore shutdown or hibernate messages
                                'delay briefly, then tell system to allow hibernate
                                Thread.Sleep(500)
                                m.WParam = New IntPtr(0)
                                bIgnore = True
                            Else
                                Try
                                    ' bCloseForm is False because the session is ending anyway. If
                                    ' WM_QUERYENDSESSION came first, m_bQueryEndSessionDone is set
                                    ' and ExitApp does not store the open sale a second time.
                                    ExitApp(False, eExitType.ePower, False)
                                Catch
                                End Try
                                m.Result = New IntPtr(1)
                                bIgnore = True
                            End If
                        End If
                    Catch
                    End Try
                 ' SystemShuttingDown is set on every query. Only the first query in the process's
                 ' life stores the open sale, so a shutdown that is cancelled and asked again does
                 ' not store it twice.
                 Case NativeMethods.WM_QUERYENDSESSION
                    mainModule.CurrentServer.SystemShuttingDown = True
                    If m_bQueryEndSessionDone = False Then
                        m_bQueryEndSessionDone = True
                        ' Stored only when the engine exists and a transaction is open; with no
                        ' open sale there is nothing to keep.
                        If m_ProcessKeys IsNot Nothing AndAlso gblOptions.objCurrentTransaction Is Nothing = False Then
                            Try
                                'store the track on exit not in callback thread
                                m_ProcessKeys.StoreTrackOnExit()
                            Catch ex As Exception
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Exceptions, "StoreTrackOnExit Ex: " & ex.Message, 4)
                            End Try
                        End If
                    End If


                    ' Allow form to close
                    m.Result = New IntPtr(1)
                    ' The base handler is skipped, so the result of 1 set above is what Windows
                    ' receives.
                    bIgnore = True
                Case Else

            End Select
        End If

        ' Exceptions from the base window procedure are swallowed, so one bad message cannot end
        ' the message loop.
        If bIgnore = False Then
            Try
                MyBase.WndProc(m)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Set by the first WM_QUERYENDSESSION, which has already stored the open sale then; ExitApp
    ''' reads it so StoreTrackOnExit does not run twice.
    ''' </summary>
    Private m_bQueryEndSessionDone As Boolean = False

    ''' <summary>
    ''' Seconds without a touch. InactiveThreadProc adds 1 each second on its own thread, and
    ''' ResetActivity sets it back to 0 from the form's handlers. The timeouts compare with "=", so
    ''' each fires once per idle stretch.
    ''' </summary>
    Private m_lNoActivity As Integer = 0

    Private m_iLicenceHours As Integer = 0

    ''' <summary>
    ''' Built once and reused for every Invoke, so the hops from other threads need no new delegate
    ''' each time.
    ''' </summary>
    Private InvokeShowScreenSaver As DelegateShowScreenSaver = New DelegateShowScreenSaver(AddressOf ShowScreenSaver)
    Private InvokeOnKioskSaleComplete As DelegateOnKioskSaleComplete = New DelegateOnKioskSaleComplete(AddressOf OnKioskSaleComplete)
    Private Delegate Sub DelegateOnKioskSaleComplete(e As kioskModeSaleCompleteEventArgs)

    ''' <summary>
    ''' True until ExitApp clears it, under m_objExitAppLock. LoadThread's wait for the splash and
    ''' InactiveThreadProc's loop both end once it is False.
    ''' </summary>
    Private m_bRunning As Boolean = True
    Private m_bBackImageVisible As Boolean = True
    ''' <summary>
    ''' Tracks the Cursor.Show and Cursor.Hide calls made by ShowWaitCursor, which must stay paired
    ''' because Windows counts them.
    ''' </summary>
    Private m_bCursorVisible As Boolean = True

    Private m_objMyComputer As New Microsoft.VisualBasic.Devices.Computer
    Private m_dtNextLicenceCheck As Date = Date.Now
    Private m_dtNextHourCheck As Date = Date.Now
    ''' <summary>
    ''' The priority given to every background thread started in StartAfterLicence, including the
    ''' idle thread.
    ''' </summary>
    Private m_objLowThreadPriority As ThreadPriority = ThreadPriority.Lowest
    ''' <summary>
    ''' Kept in step with Me.Cursor by ShowWaitCursor.
    ''' </summary>
    Private m_eCusrorState As eCursorState = eCursorState.eNormal
    Private m_iLastHourScreenSaverTriggered As Integer = -1


#Region " Safe Show Of Select File"

    ''' <summary>
    ''' Its fields match the values LoadThread takes back from DoLicenceLoop: cancelled, the code
    ''' entered, whether it is new and whether it came from a file.
    ''' </summary>
    Private Class SafeShowSelectFileResult
        Public m_bCancel As Boolean
        Public m_lCodeEntered As Long
        Public m_bNewLicenceEntered As Boolean
        Public m_bFromFile As Boolean
    End Class


#End Region

#Region " Safe Show Of Msg Boxes And Form Create Threads"

    ''' <summary>
    ''' Matches SafeShowMsgBox's signature, so SafeShowMsgBox can be called again through Me.Invoke.
    ''' </summary>
    Private Delegate Function DelegateShowMsgBox(szTitle As String, szMessage As String, iTimeOut As Integer, iButtons As Integer) As frmPopupBase.eButtonSelected
    Private Delegate Function DelegateShowMsgBox2(szTitle As String, szMessage As String, iTimeOut As Integer, szButton1Txt As String, szButton2Txt As String, szButton3Txt As String, szButton4Txt As String, eDefaultButton As frmPopupBase.eButtonSelected) As frmPopupBase.eButtonSelected

    ''' <summary>
    ''' Shows a message on the form's thread and returns the button chosen. iButtons
    ''' frmMsgBox.eButtons.eOK (1) gives OK only; any other value gives Yes and No, Yes being
    ''' eButton1. When the Invoke fails, eButton2 comes back, which callers take as not confirmed.
    ''' </summary>
    Private Function SafeShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal iButtons As Integer) As frmPopupBase.eButtonSelected
        ' Called from another thread, the method sends itself to the form's thread. The second
        ' call finds InvokeRequired False and shows the box there, and this thread waits for its
        ' answer.
        If Me.InvokeRequired Then
            Dim eResult As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton2
            Try
                eResult = CType(Me.Invoke(New DelegateShowMsgBox(AddressOf SafeShowMsgBox), szTitle, szMessage, iTimeOut, iButtons), frmPopupBase.eButtonSelected)
            Catch ex As Exception
            End Try
            Return eResult
        End If

        Dim objMsgBox As New frmMsgBox(szTitle, szMessage)
        If iButtons = frmMsgBox.eButtons.eOK Then
            objMsgBox.initOK()
        Else
            objMsgBox.initYesNo()
        End If
        ' eButton1 is given for the auto-close. In a Yes/No box that is Yes, so the exit question
        ' in HandleMenuSelection, left unanswered for 30 s, exits.
        objMsgBox.SetAutoCloseTimeOut(iTimeOut, frmPopupBase.eButtonSelected.eButton1)
        objMsgBox.TopMost = True
        ' Modal and owned by the form, and TopMost so it shows above the full-screen till;
        ' ButtonSelected is read before Dispose.
        objMsgBox.ShowDialog(Me)
        Dim eSelected As frmPopupBase.eButtonSelected = objMsgBox.ButtonSelected
        objMsgBox.Dispose()
        Return eSelected
    End Function

    ''' <summary>
    ''' The till's start, on the thread frmBase_Load starts while the splash screen shows: the
    ''' database and this terminal's record, the options, the licence (no licence, no till), the
    ''' engine with the form's controls, the tables, the engine's background work, then the splash
    ''' closes and the sales screen shows. A step that fails shows why and closes the till.
    ''' </summary>
    Private Sub LoadThread()
        ' Load shows the splash only after starting this thread: its window is waited for, so the
        ' updates and the closing below reach it.
        While m_bRunning AndAlso m_objSplash IsNot Nothing AndAlso Not m_objSplash.IsHandleCreated
            ' Polls every 50 ms. The wait also ends if ExitApp clears m_bRunning or there is no
            ' splash, so it cannot hang the start.
            Thread.Sleep(50)
        End While

        UpdateSplashText(cUsrTxt.Txt("Creating Folders"), False)
        ' The folders come first, before anything that writes files.
        cEposEngine.CreateFolders(gblOptions.szAppPath)

        ' Only a SQL Server database waits for its local service. While WaitForStart runs, each
        ' state change reaches the splash through m_objSrv_ServiceStateChanged.
        If cRecordset.DatabaseType = cRecordset.eDatabase.eSQLServer Then
            UpdateSplashText(cUsrTxt.Txt("Waiting For Database Service"), False)
            m_objSrv = New cWindowsService("MSSQL$SQLEXPRESS", String.Empty, String.Empty, String.Empty)
            m_objSrv.WaitForStart()
        End If

        ' Reading this terminal's record opens the database; a terminal without a record yet keeps
        ' the new record's settings.
        UpdateSplashText(cUsrTxt.Txt("Opening Database"), False)
        gblOptions.cThisECR = New cECRRec
        Dim objTerminal As New cTerminalConfig
        ' Found: the record is loaded into the new cECRRec. Not found with an error description:
        ' the database failed, so the error is shown and the till closes. Not found with an empty
        ' description: the defaults stay.
        If objTerminal.Find(String.Empty, True) Then
            objTerminal.LoadEcrRec(gblOptions.szAppPath, gblOptions.cThisECR)
        ElseIf objTerminal.GetLastError.Description.Length > 0 Then
            SafeShowMsgBox("Database Error", objTerminal.GetLastError.Description, 30, frmMsgBox.eButtons.eOK)
            objTerminal.Close()
            ' bFromStartUp is True, so ExitApp leaves the engine alone; it does not exist yet.
            ExitApp(True, eExitType.eUnknown, True)
            Return
        End If
        objTerminal.Close()

        ' Every table class of the database, for the table checks and the caches.
        gblOptions.arrDataBaseTypes = New ArrayList
        ' Reflection over the assembly that holds cRecordset. IsSubclassOf also finds classes
        ' derived from other table classes, and GetConstructor(Type.EmptyTypes) keeps only classes
        ' with a public parameterless constructor, which RECACHE's Activator.CreateInstance needs.
        For Each objType As Type In GetType(cRecordset).Assembly.GetTypes()
            If objType.IsSubclassOf(GetType(cRecordset)) AndAlso Not objType.IsAbstract AndAlso objType.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                gblOptions.arrDataBaseTypes.Add(objType)
            End If
        Next

        UpdateSplashText(cUsrTxt.Txt("Reading Options"), False)
        Dim objOptions As New cGlobalOptions
        ' The options are cached before the licence and the engine, which read them.
        objOptions.Cache()
        objOptions.Close()
        cEposEngine.ResetTrackLocks()

        ' The licence: without one the till goes no further.
        UpdateSplashText(cUsrTxt.Txt("Checking Licence"), False)
        Dim szLicenceFile As String = gblOptions.szAppPath & "Licence.Lic"
        gblOptions.objLicenceInfo = New cLicenceInfo(gblOptions.szAppPath, szLicenceFile, cLicenceInfo.eProduct.ePosLinkComms)
        Dim bContinue As Boolean = True
        Dim lCodeEntered As Long = 0
        Dim bNewLicenceEntered As Boolean = False
        Dim bLicenceFromFile As Boolean = False
        ' DoLicenceLoop fills bContinue and the three values after it; they are read straight
        ' after, so it must set them through its ByRef parameters.
        DoLicenceLoop(bContinue, szLicenceFile, lCodeEntered, bNewLicenceEntered, bLicenceFromFile)
        If Not bContinue Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "No Licence, PosLink Closing", cLog.SeverityLevel.Severe)
            ExitApp(True, eExitType.eUnknown, True)
            Return
        End If
        ' A licence entered now is this terminal's licence number from here on.
        If bNewLicenceEntered AndAlso lCodeEntered > 0 Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "New Licence " & lCodeEntered & If(bLicenceFromFile, " From File", " From Web"))
            gblOptions.cThisECR.LicenceNo = lCodeEntered
            Dim objTerminalSave As New cTerminalConfig
            objTerminalSave.SaveEcrRec(gblOptions.cThisECR)
        End If

        ' LoadThread ignores the engine returned; it is kept in m_ProcessKeys.
        StartAfterLicence()
    End Sub

    ''' <summary>
    ''' The till's start once its licence is in force: the engine with the form's controls, the
    ''' tables checked, the engine's background work and the terminal's settings, then the splash
    ''' closes and the sales screen shows. Answers the engine, or Nothing when the tables check
    ''' fails and the till closes.
    ''' </summary>
    Public Function StartAfterLicence() As cEposEngine
        ' The engine, given the form's controls.
        UpdateSplashText(cUsrTxt.Txt("Starting"), False)
        ' From here m_ProcessKeys is set, so WndProc, the keyboard handlers and HandleCopyDataMsg
        ' start passing work to the engine.
        m_ProcessKeys = New cEposEngine(Me, NumericKeyboard, MainKeyboard, FunctionBar, CustomJournal1, TablePlan1, ReportViewer1, MenuPad, StatusBar1, StatusBar2, TablePlanKey1, QuickServiceKeyboard, pnlProg, TerminalLock1,
                                        gblOptions.eDeviceMode, SplashLabel(), ScreenSaver1, gblOptions.cThisECR.Platform, cECRRec.eNumDeviceType.None, ButtonOptionsList1, MenuGrid1, gblOptions.szAppPath)

        If m_objSplash IsNot Nothing Then m_objSplash.InitProgressBar(gblOptions.arrDataBaseTypes.Count + 4)
        ' A failed table check leaves through ExitApp with bFromStartUp False, so the engine, now
        ' built, is closed too.
        If Not m_ProcessKeys.CheckAllTables(True, m_objSplash) Then
            ExitApp(True, eExitType.eUnknown, False)
            Return Nothing
        End If

        ' The command-line actions run after the tables are checked and before any background
        ' thread starts, so no thread touches a table being dropped or cleared.
        If m_objArgs IsNot Nothing Then
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eDropTable) Then
                m_ProcessKeys.DropTable(m_objArgs.Data(cCommandLineArgs.eCommandArg.eDropTable))
            End If
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eRebuildMaster) Then
                m_ProcessKeys.InitMasterTracks(True)
            End If
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eDropSales) Then
                m_ProcessKeys.ClearAllSalesData_Function(Nothing, Nothing, gblOptions.objCurrentClerk, gblOptions.cThisECR)
            End If
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eClearAllTracks) Then
                m_ProcessKeys.ClearAllTracks(Nothing, Nothing, gblOptions.objCurrentClerk, Nothing, Nothing, False, Nothing, Nothing, Nothing, gblOptions.cThisECR)
            End If
            ' The terminal configuration screen, on the form's thread; what it saves is read back.
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eShowConfig) Then
                Me.Invoke(Sub() m_ProcessKeys.InitConfiguration(True, False, gblOptions.objCurrentClerk, False))
                m_ProcessKeys.InitConfiguration(False, True, gblOptions.objCurrentClerk, False)
            End If
            If m_objArgs.Selected(cCommandLineArgs.eCommandArg.eExecSql) Then
                ' Call New ... is VB's form for calling a method on a new object without keeping
                ' it.
                Call New cSqlScripts(m_objArgs.Data(cCommandLineArgs.eCommandArg.eExecSql)).CheckRun()
            End If
        End If

        ' The engine's background work.
        UpdateSplashText(cUsrTxt.Txt("Starting Services"), False)
        ' TLS 1.2 is checked before any of the network threads below start.
        m_ProcessKeys.CheckTLS12()
        ' Every service thread runs at m_objLowThreadPriority, which is Lowest, so the till's
        ' screen keeps the CPU first.
        m_ProcessKeys.StartUDPServer(gblOptions.cThisECR, m_objLowThreadPriority)
        m_ProcessKeys.StartHeartBeatThread(m_objLowThreadPriority)
        m_ProcessKeys.StartCurrencyUpdateThread(m_objLowThreadPriority)
        m_ProcessKeys.StartSyncTimeThread(m_objLowThreadPriority)
        m_ProcessKeys.StartPostingThread1(m_objLowThreadPriority)
        m_ProcessKeys.StartPostingThread2(m_objLowThreadPriority)
        m_ProcessKeys.StartLiveStoreSendThread(m_objLowThreadPriority)
        m_ProcessKeys.StartFileSendThreads(m_objLowThreadPriority)
        m_ProcessKeys.StartSendFailedVouchersThread(m_objLowThreadPriority)
        m_ProcessKeys.StartSendFailedHttpRequests(m_objLowThreadPriority)
        m_ProcessKeys.StartFailedTracksThread(m_objLowThreadPriority)
        m_ProcessKeys.StartPollWebOrdersThread(m_objLowThreadPriority)
        m_ProcessKeys.StartKioskOrdersKPSendThread(m_objLowThreadPriority)
        m_ProcessKeys.StartPollZapperThread(m_objLowThreadPriority)
        m_ProcessKeys.StartPollCheckinsThread(m_objLowThreadPriority)
        ' The terminal's settings taken up as after a restore (the table reservation interface a table's
        ' opening asks among them), then the rear display; both as at boot, with the splash label.
        m_ProcessKeys.OnAfterRestore(Me, String.Empty, gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk, SplashLabel())
        m_ProcessKeys.InitRearDisplay(SplashLabel(), Me, True)
        m_ProcessKeys.InitGenericKiosk()
        m_ProcessKeys.InitSteltronic()
        ' The battery and WiFi monitors start only on a handheld.
        If gblOptions.cThisECR.IsHandHeld Then
            m_ProcessKeys.StartBatteryMonitor(m_objLowThreadPriority)
            m_ProcessKeys.StartWIFIMonitor(m_objLowThreadPriority)
        End If
        ' The fingerprint reader, when this till has one set up (the splash shows how it opened).
        m_ProcessKeys.OpenBioMetrics(True, SplashLabel())
        m_ProcessKeys.LoadComplete()
        ' Offline transactions are sent only after LoadComplete, once the engine has finished
        ' loading.
        SendOffLineTransactions()

        ' A background thread, so it never keeps the process alive after the form closes; its loop
        ' ends when m_bRunning goes False.
        m_InactiveThread = New Thread(AddressOf InactiveThreadProc)
        m_InactiveThread.Name = "Base InactiveThread"
        m_InactiveThread.Priority = m_objLowThreadPriority
        m_InactiveThread.IsBackground = True
        m_InactiveThread.Start()

        UpdateSplashText(cUsrTxt.Txt("Complete"), True)
        ' The splash closes only after the last step above, so it stays up through every start
        ' step.
        CloseSplashScreen()

        ' The status bars' panes, then the sales screen: the main menu's Sales option, so the main menu
        ' (with the numeric pad's keys) is laid out first.
        Try
            ' Invoke waits for the form's thread. Any exception in the layout or the menu
            ' selection comes back here and is logged, so the start is not torn down.
            Me.Invoke(Sub()
                          m_ProcessKeys.CurrentMode = eMode.eMenu
                          m_ProcessKeys.InitStatusBars(True, True)
                          m_ProcessKeys.SafeDoLayout(eMode.eNONE, gblOptions.objCurrentTransaction)
                          HandleMenuSelection(eNumMainMenuOptions.eSalesMode, gblOptions.objCurrentTransaction)
                      End Sub)
        Catch ex As Exception
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "LoadThread Sales Screen Ex: " & ex.Message, cLog.SeverityLevel.Severe)
        End Try
        Return m_ProcessKeys
    End Function

    ''' <summary>
    ''' Counts the seconds without a touch (ResetActivity starts again from 0) while the till runs:
    ''' the business date and the internet status are checked each second, and once the engine
    ''' allows it the screen saver shows when the count reaches its timeout, and a clerk signed on
    ''' is signed off when it reaches the terminal's Clerk TimeOut.
    ''' </summary>
    Private Sub InactiveThreadProc()
        While m_bRunning
            ' The sleep comes first and m_bRunning is checked again after it, so no checks run
            ' after ExitApp has begun.
            Thread.Sleep(1000)
            If m_bRunning AndAlso m_ProcessKeys IsNot Nothing Then
                m_lNoActivity += 1
                Try
                    m_ProcessKeys.CheckBusDate()
                    m_ProcessKeys.UpdateInternetComms()
                    If m_ProcessKeys.InactiveTimerEnabled AndAlso m_ProcessKeys.CanInactiveTime Then
                        Dim iTimeOut As Integer = m_ProcessKeys.ScreenSaverTimeout
                        ' Equality, so each timeout fires once per idle stretch. Screen saver 120
                        ' and clerk timeout 300 show the saver at the 120th second and sign off at
                        ' the 300th. A second when the engine blocks idle timing is skipped for
                        ' good, until the next touch resets the count.
                        If iTimeOut > 0 AndAlso m_lNoActivity = iTimeOut Then
                            ShowScreenSaver()
                        End If
                        ' A clerk counts as signed on when ClerkID > 0; with no clerk or ClerkID 0
                        ' there is no one to sign off.
                        If gblOptions.cThisECR.ClerkTimeOut > 0 AndAlso m_lNoActivity = gblOptions.cThisECR.ClerkTimeOut AndAlso gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID > 0 Then
                            InactiveLogoff()
                        End If
                    End If
                Catch ex As Exception
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "InactiveThread Ex: " & ex.Message, cLog.SeverityLevel.Severe)
                End Try
            End If
        End While
    End Sub

    ''' <summary>
    ''' Closes the till once: the splash goes, the engine stores any open sale and stops, the
    ''' journal and status bars are disposed, and with bCloseForm the form closes (FormClosed passes
    ''' False, the form being closed already). bFromStartUp: the till is leaving before or while it
    ''' starts, so nothing of the engine is stopped.
    ''' </summary>
    Public Sub ExitApp(ByVal bCloseForm As Boolean, ByVal eType As eExitType, ByVal bFromStartUp As Boolean)
        ' The lock makes the check and the clearing one step. Calls from WndProc, the menu, engine
        ' events and copy-data may race, and only the first one goes on.
        SyncLock m_objExitAppLock
            If Not m_bRunning Then Exit Sub
            m_bRunning = False
        End SyncLock
        ' Also set by WM_QUERYENDSESSION, so any part reading it sees the shutdown whichever path
        ' came first.
        mainModule.CurrentServer.SystemShuttingDown = True

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "ExitApp " & eType.ToString())
        CloseSplashScreen()

        If Not bFromStartUp AndAlso m_ProcessKeys IsNot Nothing Then
            Try
                ' Skipped when WM_QUERYENDSESSION has already stored the open sale.
                If Not m_bQueryEndSessionDone Then
                    m_ProcessKeys.StoreTrackOnExit()
                End If
                m_ProcessKeys.StopWIFIMonitor()
                m_ProcessKeys.CloseEngine(True)
            Catch ex As Exception
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "ExitApp Ex: " & ex.Message, cLog.SeverityLevel.Severe)
            End Try
        End If

        ' The journal and status bars are disposed even when leaving from start-up.
        SafeDisposeCustomJournal()
        SafeDisposeStatusBars()

        If bCloseForm Then
            SafeCloseForm()
        End If
    End Sub

    ''' <summary>
    ''' Hooked to UnhandledExceptionManager: before the error is shown, the splash and the screen
    ''' saver are taken away so the message can be seen.
    ''' </summary>
    Private Sub BeforeExceptionCaused(sender As Object, e As EventArgs)
        Try
            CloseSplashScreen()
            HideScreenSaver()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The -SQL argument: asks up to iTries times for the name of the database to use (the current
    ''' one offered) and writes the name given to the database configuration. Returns OK once a name
    ''' is written, else the dialog's result.
    ''' </summary>
    Private Function SafeShowSelectSqlServer(ByVal iTries As Integer) As DialogResult
        If Me.InvokeRequired Then
            Dim eResult As DialogResult = DialogResult.Cancel
            Try
                ' Same pattern as SafeShowMsgBox: the call is sent to the form's thread and this
                ' thread waits; a failed Invoke gives Cancel.
                eResult = CType(Me.Invoke(New Func(Of Integer, DialogResult)(AddressOf SafeShowSelectSqlServer), iTries), DialogResult)
            Catch ex As Exception
            End Try
            Return eResult
        End If

        Dim eRet As DialogResult = DialogResult.Cancel
        For iTry As Integer = 1 To iTries
            Dim frmName As New frmAlphaEntry(cUsrTxt.Txt("Config Sql Database"), cMagCardConfig.eNumCardTypes.None, 30, False, False, True, False)
            frmName.Text = cRecordset.DatabaseName
            frmName.ShowDialog(Me)
            eRet = frmName.DialogResult
            Dim szName As String = frmName.ReturnString
            frmName.Dispose()
            ' Any answer other than OK ends the loop at once. OK with an empty name uses up a try:
            ' with iTries 3 and three empty names the result is Cancel.
            If eRet <> DialogResult.OK Then Exit For
            If szName.Length > 0 Then
                cRecordset.DatabaseName = szName
                cRecordset.UpdateDatabaseConfig(gblOptions.szAppPath)
                Return DialogResult.OK
            End If
            eRet = DialogResult.Cancel
        Next
        Return eRet
    End Function

#End Region

#Region "Safe Dispose Custom Journal And Dispose Touch Bars"


#End Region


#Region " Safe Do Splash Screen Control"


    Private Delegate Sub DelegateClosePrinterForm()
#End Region

#Region " Safe Splash Screen Creation and Closure"


    Private Delegate Sub DelegateSetBackGroundImage(value As Drawing.Image)

#End Region

#Region " Safe Do BringToFront and Invalidate"

#End Region

#Region " Safe Do Main Screen Updates "


#End Region



#Region " Safe Show Screen Saver"

    Private Delegate Sub DelegateShowScreenSaver()

    ''' <summary>
    ''' Covers the form with the screen saver and starts it; on the form's thread.
    ''' </summary>
    Private Sub ShowScreenSaver()
        If Me.InvokeRequired Then
            Try
                ' The delegate built when the form was created is reused.
                Me.Invoke(InvokeShowScreenSaver)
            Catch ex As Exception
            End Try
        Else
            ' Sized to the client area when shown, so it covers the form after any resize.
            ScreenSaver1.Bounds = Me.ClientRectangle
            ScreenSaver1.Visible = True
            ScreenSaver1.BringToFront()
            ScreenSaver1.Running = True
        End If
    End Sub


#End Region

#Region " Safe Inactive Logoff"

    Private Delegate Sub DelegateInactiveLogoff()

    ''' <summary>
    ''' The terminal's Clerk TimeOut has passed without a touch: the payment screen is left and the
    ''' clerk signed off, the open sale stored under the clerk as a sign-off stores it; on the form's thread.
    ''' </summary>
    Private Sub InactiveLogoff()
        If Me.InvokeRequired Then
            Try
                Me.Invoke(New DelegateInactiveLogoff(AddressOf InactiveLogoff))
            Catch ex As Exception
            End Try
        Else
            ' StartInactiveLogoff runs before the sign-off command, with the same transaction the
            ' sign-off then works on.
            m_ProcessKeys.StartInactiveLogoff(gblOptions.objCurrentTransaction)
            m_ProcessKeys.LogonLogoffCommand(CustomJournal1, String.Empty, cClerkRec.eLogonType.eSignoff, False, False, True, False, True, True, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice,
                                             gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, "InactiveLogoff", gblOptions.cThisECR, True)
        End If
    End Sub

#End Region

#Region " Safe Hide Screen Saver"

    Private Delegate Sub DelegateHideScreenSaver()

    ''' <summary>
    ''' Stops and hides the screen saver; on the form's thread. The idle count goes on: a caller that hides
    ''' it for a touch calls ResetActivity, so the saver ending itself is no touch.
    ''' </summary>
    Public Sub HideScreenSaver()
        If Me.InvokeRequired Then
            Try
                Me.Invoke(New DelegateHideScreenSaver(AddressOf HideScreenSaver))
            Catch ex As Exception
            End Try
        Else
            ' Stopped before being hidden.
            ScreenSaver1.Running = False
            ScreenSaver1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A touch, a key or any use of the till: the idle count starts again from 0.
    ''' </summary>
    Public Sub ResetActivity()
        m_lNoActivity = 0
    End Sub

    ''' <summary>
    ''' The wait cursor on or off. Windows counts Cursor.Show and Hide, so m_bCursorVisible keeps
    ''' them paired; the cursor is hidden again only when the terminal's eShowMouseCursor flag is not set.
    ''' </summary>
    Private Sub ShowWaitCursor(ByVal bShowCursor As Boolean)
        If bShowCursor Then
            If Not m_bCursorVisible Then
                System.Windows.Forms.Cursor.Show()
                m_bCursorVisible = True
            End If
            Me.Cursor = Cursors.WaitCursor
            ' The cursor state follows Me.Cursor, eWait here and eNormal below.
            m_eCusrorState = eCursorState.eWait
        Else
            Me.Cursor = Cursors.Default
            m_eCusrorState = eCursorState.eNormal
            If gblOptions.cThisECR IsNot Nothing AndAlso Not gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eShowMouseCursor) AndAlso m_bCursorVisible Then
                System.Windows.Forms.Cursor.Hide()
                m_bCursorVisible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' A power notice while the battery is shown: a request to suspend is refused
    ''' (BROADCAST_QUERY_DENY), every other notice is answered True.
    ''' </summary>
    Private Sub HandlePowerMsg(ByRef m As Message)
        ' PBT_APMQUERYSUSPEND is 0 among the Win32 power broadcast events and arrives in WParam.
        Const PBT_APMQUERYSUSPEND As Integer = 0
        If m.WParam.ToInt32() = PBT_APMQUERYSUSPEND Then
            m.Result = New IntPtr(BROADCAST_QUERY_DENY)
        Else
            m.Result = New IntPtr(1)
        End If
    End Sub

    ''' <summary>
    ''' A kiosk sale is over: the customer is given the order (bill) number unless the sale ended
    ''' on a timeout, and the kiosk goes back to its screen saver; on the form's thread.
    ''' </summary>
    Private Sub OnKioskSaleComplete(ByVal e As kioskModeSaleCompleteEventArgs)
        If Me.InvokeRequired Then
            Try
                Me.Invoke(InvokeOnKioskSaleComplete, e)
            Catch ex As Exception
            End Try
        Else
            ' A bill number of 57 shows "Your Order Number Is 57" for up to 10 s; a timed-out
            ' sale, or one with no bill, shows nothing. The screen saver follows either way, once
            ' the box has closed.
            If Not e.m_bTimeout AndAlso e.m_lBillNo > 0 Then
                SafeShowMsgBox(cUsrTxt.Txt("Thank You"), cUsrTxt.Txt("Your Order Number Is") & " " & e.m_lBillNo, 10, frmMsgBox.eButtons.eOK)
            End If
            ShowScreenSaver()
        End If
    End Sub


#End Region

    ' Operation region from main screen
    Private Sub HandleMenuSelection(ByVal eMenuOption As eNumMainMenuOptions, ByRef objTrans As cTransaction)
        ' Carries out a main menu option. Lock, clock-on, remote support and break all work the
        ' same way: they find the configured function of that type and press a made-up Functions
        ' key carrying its number through HandleKey. An option whose function is not set up does
        ' nothing.
        Dim Button As KeyboardControl.cButton = Nothing
        Dim objFunctions As cFunctionsRec = Nothing


        Select Case eMenuOption
            Case eNumMainMenuOptions.eAccessTeamviewer

                m_ProcessKeys.AccessTeamviewer_Function()
            Case eNumMainMenuOptions.eLockTerminal
                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eLockTerm)

                If objFunctions Is Nothing = False Then
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)
                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    ' The keyboards and both menus ignore input while the key runs. They come back
                    ' only when HandleKey reports no terminal lock; otherwise they stay disabled.
                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    ' Lock passes an empty quantity, while clock-on, remote support and break pass
                    ' the numeric keyboard's QtyText.
                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, String.Empty, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If


                End If

            Case eNumMainMenuOptions.eClockOn

                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eEmployeeClocking)
                If objFunctions Is Nothing = False Then
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)

                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, NumericKeyboard.QtyText, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If
                End If

            Case eNumMainMenuOptions.eSalesMode
                Dim bShowTablePlan As Boolean = False
                Dim iLevel As Integer

                ' The terminal's default floor plan level is the starting point; the clerk
                ' settings below may change it.
                iLevel = gblOptions.cThisECR.DefaultFloorPlanLevel

                If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eKioskMode Then
                    Dim lClerkNo As Long = -1

                    If gblOptions.objCurrentClerk Is Nothing = False Then
                        lClerkNo = gblOptions.objCurrentClerk.ClerkID
                    End If

                    ' Signs on the clerk 999999998 unless that clerk is already current; either
                    ' outcome is shown for 10 s with OK only.
                    If lClerkNo <> 999999998 Then
                        'its Kiosk logon 
                        If m_ProcessKeys.LogonLogoffCommand(CustomJournal1, 999999998, cClerkrec.eLogonType.eKiosk, False, False, True, True, True, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, objTrans, "HandleMenuSelection", gblOptions.cThisECR, False) = True Then
                            SafeShowMsgBox("Kiosk", "Switched To Kiosk Clerk", 10, 1)
                        Else

                            SafeShowMsgBox("Kiosk Error", "Failed To Switch To Kiosk Clerk", 10, 1)
                        End If
                    End If
                Else

                    ' The table plan is chosen in order. First the terminal flag, with a default
                    ' level above 0, shows that level. Then, unless
                    ' DisableClerkLogonLoadsTablePlan is set, the clerk's floor plan replaces the
                    ' level and the terminal's ClerkLogonLoadsTablePlan decides any case still
                    ' open. Example: flag off, clerk floor plan 2, setting
                    ' eClerkLogonLoadsTablePlan: level 2 is shown.
                    If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ClerkLogonLoadsTablePlan) = True AndAlso gblOptions.cThisECR.DefaultFloorPlanLevel > 0 Then
                        iLevel = gblOptions.cThisECR.DefaultFloorPlanLevel
                        bShowTablePlan = True
                    End If


                    If gblOptions.objClerkSecurity Is Nothing = False Then
                        If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableClerkLogonLoadsTablePlan) = False Then
                            If gblOptions.objClerkSecurity.m_lFloorPlan > 0 Then
                                iLevel = gblOptions.objClerkSecurity.m_lFloorPlan
                            End If

                            If bShowTablePlan = False Then

                                Select Case gblOptions.cThisECR.ClerkLogonLoadsTablePlan
                                    Case cECRRec.eClerkLogonLoadsTablePlan.eClerkLogonLoadsTablePlan
                                        bShowTablePlan = True
                                    Case cECRRec.eClerkLogonLoadsTablePlan.eClerkLogonLoadsMenu
                                        bShowTablePlan = False
                                    Case Else
                                        ' Any other setting leaves the choice to the clerk's own
                                        ' m_bClerkLogonLoadsTablePlan.
                                        bShowTablePlan = gblOptions.objClerkSecurity.m_bClerkLogonLoadsTablePlan
                                End Select

                            End If
                        End If
                    End If

                    If bShowTablePlan = True Then
                        If iLevel < 1 Then
                            ' With no level set, the lowest LevelNo among the table plan heads is
                            ' used.
                            iLevel = CInt((New cTablePlanHead).MinNo("LevelNo", ""))

                            ' Kept on the in-memory terminal record, so the next sales selection
                            ' starts from this level.
                            gblOptions.cThisECR.DefaultFloorPlanLevel = iLevel


                            ' No table plan level exists at all, so the sales screen shows instead
                            ' of an empty plan.
                            If iLevel < 1 Then
                                bShowTablePlan = False
                            End If
                        End If
                    End If
                End If

                ' The rear display sign-on message and OnAfterMainMenuMode run before the mode
                ' changes, for kiosk and normal tills alike.
                m_ProcessKeys.RearMessageSignOn(gblOptions.objCurrentClerk, objTrans, gblOptions.objRearDisplay)

                m_ProcessKeys.OnAfterMainMenuMode(eMode.eSalesMode, objTrans)

                If bShowTablePlan Then
                    ' The level is set before the layout, so the plan opens at that level.
                    TablePlan1.CurrentLevel = iLevel
                    m_ProcessKeys.CurrentMode = eMode.eTablePlan
                    m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
                Else
                    m_ProcessKeys.CurrentMode = eMode.eSalesMode
                    m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
                End If
            ' Reports need no security check; programming and exit both need MenuSecurityCheck to
            ' pass.
            Case eNumMainMenuOptions.eReports
                m_ProcessKeys.ShowLoggedOffMessage(gblOptions.objRearDisplay)
                m_ProcessKeys.CurrentMode = eMode.eReportMode

                m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
            Case eNumMainMenuOptions.eProgramming
                If m_ProcessKeys.MenuSecurityCheck(gblOptions.objCurrentClerk, eMenuOption, False, Nothing) Then
                    m_ProcessKeys.ShowLoggedOffMessage(gblOptions.objRearDisplay)
                    m_ProcessKeys.CurrentMode = eMode.eProgramMode
                    m_ProcessKeys.SafeDoLayout(eMode.eMenu, objTrans)
                End If
            Case eNumMainMenuOptions.eExit
                If m_ProcessKeys.MenuSecurityCheck(gblOptions.objCurrentClerk, eMenuOption, False, Nothing) Then
                    ' Buttons 2 gives Yes and No. Only eButton1 (Yes) exits; a failed Invoke
                    ' answers eButton2, so it never exits.
                    If SafeShowMsgBox("Exit PosLink", "Are You Sure You Want To Exit PosLink ?", 30, 2) = frmPopupBase.eButtonSelected.eButton1 Then
                        ExitApp(True, eExitType.eUser, False)
                    End If
                End If
            Case eNumMainMenuOptions.eRemoteSupport
                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eRemoteSupport)

                If objFunctions Is Nothing = False Then
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)
                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, NumericKeyboard.QtyText, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If
                End If

            Case eNumMainMenuOptions.eBreakInOut
                objFunctions = New cFunctions().FindFunctionByType(cFunctions.FunctionKey.eBreakInOut)

                If objFunctions Is Nothing = False Then
                    Button = New KeyboardControl.cButton(Color.AliceBlue, 1, 1, 1, 1, KeyboardControl.cButton.eKeyBoardType.KeyAction)

                    Button.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.Functions
                    Button.KeyOffset = objFunctions.m_lFunctionNo

                    m_ProcessKeys.DisableKeyboards()
                    MenuPad.MouseEventsDisabled = True
                    MenuGrid1.MouseEventsDisabled = True

                    Dim objResult As KEYRETURN_STRUCT

                    objResult = m_ProcessKeys.HandleKey(CustomJournal1, objTrans, Button, False, Nothing, False, NumericKeyboard.QtyText, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
                    If objResult.bLockTerminalOccured = False Then
                        m_ProcessKeys.EnableKeyboards()
                        MenuPad.MouseEventsDisabled = False
                        MenuGrid1.MouseEventsDisabled = False
                    End If
                End If
            Case eNumMainMenuOptions.eShutdown
                m_ProcessKeys.ShutDownPC(CustomJournal1, objTrans, True, New PosLinkKeyEventArgs, Nothing, gblOptions.objCurrentClerk, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.cThisECR)
            Case eNumMainMenuOptions.eSupportBox
                Dim arrItemList As New ArrayList
                Dim frmNotes As frmPluNotes = New frmPluNotes(False, Nothing, True)

                ' The support dialog is owned by the form and disposed once it returns.
                frmNotes.LoadSupportDialog(Me)
                frmNotes.Dispose()
        End Select
        Return

    End Sub
    ' Operation region from Touch Pad
    Private Sub MenuPad_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles MenuPad.OnButton

        Dim eButtonSelected As eNumMainMenuOptions = eNumMainMenuOptions.eNONE

        Try
            ' ItemData that cannot become a menu option gives eNONE, which matches no case in
            ' HandleMenuSelection, so the press does nothing.
            eButtonSelected = CType(e.ItemData, eNumMainMenuOptions)

        Catch ex As Exception
            eButtonSelected = eNumMainMenuOptions.eNONE
        End Try

        ResetActivity()

        ' The pad raises no events while the option runs, so presses made meanwhile do not start a
        ' second selection.
        CType(sender, CustomControl.Keypad).EnableRaisingEvents = False

        HandleMenuSelection(eButtonSelected, gblOptions.objCurrentTransaction)

        CType(sender, CustomControl.Keypad).EnableRaisingEvents = True
    End Sub


    ' Handle the double click on the app
    Private Sub ModeDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only a right double-click acts: the Win32 ShowCursor call adds to Windows' cursor
        ' display count.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            NativeMethods.ShowCursor(1)
        End If
    End Sub
    Private Sub frmBase_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        ModeDoubleClick(e)
    End Sub

    Private Sub frmBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize can fire before the engine exists, during the form's creation, so the controls
        ' are sized only once it is built.
        If m_ProcessKeys Is Nothing = False Then
            m_ProcessKeys.SafeSizeControls()
        End If
    End Sub

    ' Handle the screen saver mouse down event
    Private Sub ScreenSaver1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ScreenSaver1.MouseDown
        ' A touch on the saver hides it and counts as activity, so the idle count starts again
        ' from 0.
        HideScreenSaver()
        ResetActivity()
    End Sub

    ' Handle the screen saver time out event anyways hide the screen saver
    Private Sub ScreenSaver1_OnTimeOut() Handles ScreenSaver1.OnTimeOut
        ' Hidden without ResetActivity: the saver ending itself is not a touch, and the idle count
        ' goes on.
        HideScreenSaver()
    End Sub
    Private Sub ScreenSaver1_OnTimeOut(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub m_ProcessKeys_OnkioskModeSaleComplete(ByVal sender As Object, ByVal e As kioskModeSaleCompleteEventArgs) Handles m_ProcessKeys.OnkioskModeSaleComplete
        ' The event may come from an engine thread; OnKioskSaleComplete sends the work to the
        ' form's thread itself.
        OnKioskSaleComplete(e)
    End Sub

    Private Sub frmBase_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The form coming to the front counts as activity.
        ResetActivity()
    End Sub

    Private Sub m_objSrv_ServiceStateChanged(ByVal sender As Object, szState As String) Handles m_objSrv.ServiceStateChanged

        ' Shows the database service's state on the splash while LoadThread waits for the service
        ' to start.
        UpdateSplashText(szState, False)

    End Sub

    ''' <summary>
    ''' A key let go on one of the sales screen's keyboards goes to the engine as that key, with the
    ''' quantity typed on the numeric keyboard.
    ''' </summary>
    Private Sub Keyboard_OnButtonUp(ByVal sender As Object, ByVal e As CustomControl.KeyboardControl.cKeyboardEventArgs) Handles MainKeyboard.OnButtonUp, FunctionBar.OnButtonUp, NumericKeyboard.OnButtonUp, QuickServiceKeyboard.OnButtonUp
        ResetActivity()
        ' Activity is reset before the guard, so even a key pressed before the engine exists, or
        ' carrying no key, counts as a touch.
        If m_ProcessKeys Is Nothing OrElse e.Key Is Nothing Then Exit Sub
        m_ProcessKeys.HandleKey(CustomJournal1, gblOptions.objCurrentTransaction, e.Key, False, CType(sender, CustomControl.KeyboardControl), False, NumericKeyboard.QtyText, String.Empty, cKeyboardWedge.ReaderTypes.Unknown, False, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, gblOptions.objCurrentClerk, gblOptions.cThisECR)
    End Sub

    Private Sub MainKeyboard_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MainKeyboard.MouseDoubleClick
        ModeDoubleClick(e)
    End Sub

    Private Sub CustomJournal1_OnJournalItemClicked(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.CustomJournalEventArgs) Handles CustomJournal1.OnJournalItemClicked
        ResetActivity()
    End Sub

    Private Sub m_ProcessKeys_OnExitApp(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ProcessKeys.OnExitApp
        ' An exit the engine asks for closes the form and stops the engine, the same as the menu's
        ' Exit.
        ExitApp(True, eExitType.eUser, False)
    End Sub

    ''' <summary>
    ''' A main menu option chosen through the engine (its menu grid or a function key) runs as one
    ''' chosen on the menu pad; on the form's thread.
    ''' </summary>
    Private Sub m_ProcessKeys_OnMainMenuSelection(ByVal sender As Object, ByVal e As MainMenuSelectionEventArgs) Handles m_ProcessKeys.OnMainMenuSelection
        ResetActivity()
        If Me.InvokeRequired Then
            Try
                Me.Invoke(Sub() HandleMenuSelection(e.MenuOption, gblOptions.objCurrentTransaction))
            Catch ex As Exception
            End Try
        Else
            HandleMenuSelection(e.MenuOption, gblOptions.objCurrentTransaction)
        End If
    End Sub

    Private Sub m_ProcessKeys_ReadBackGroundImages(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ProcessKeys.ReadBackGroundImages
        ' The images are read again and the form is invalidated so the new background is painted.
        ReadBackGroundImage()
        SafeInvalidate()
    End Sub
End Class
