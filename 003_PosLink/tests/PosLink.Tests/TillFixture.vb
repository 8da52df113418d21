Imports System.Reflection
Imports System.Runtime.ExceptionServices

' One till in the process (gblOptions is shared): its tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The till started once for the tests, behind its licence, on a new database in a temporary
''' folder: what Sub Main and frmBase_Load set for the app path and the options, LoadThread's steps
''' before the licence check (folders, terminal record, table classes, options), then the form's own
''' StartAfterLicence (engine, tables, services, sales screen). A test class uses it by joining
''' the "Till" collection and taking it in its constructor; a test leaves the till as it found it
''' (on the sales screen, no dialog open).
''' </summary>
Public Class TillFixture
    Implements IDisposable

    ''' <summary>The till's folder (database, logs, exports), ending with a separator.</summary>
    Public ReadOnly AppPath As String
    Public ReadOnly Property Form As frmBase
    Public ReadOnly Engine As cEposEngine

    Public Sub New()
        AppPath = Path.Combine(Path.GetTempPath(), "PosLinkTests-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(AppPath)
        UnhandledExceptionManager.KillAppOnException = False
        UnhandledExceptionManager.AddHandler(False)

        gblOptions.InstanceGUID = Guid.NewGuid.ToString()
        gblOptions.szAppPath = AppPath
        gblOptions.szPosUpdatesDomain = cCheckForUpdates.PosUpdatesDomain(AppPath)
        gblOptions.objInternetCommsStatus = New cCommsCheck(False)
        gblOptions.objLoyaltyCommsStatus = New cCommsCheck(True)
        cUtilities.CreateFolder(AppPath & "LogFiles")
        gblOptions.szVersionString = cUtilities.FileVersionString(GetType(frmBase).Assembly)
        cRecordset.SetAppPath(AppPath)
        gblOptions.ScreenRect = Screen.PrimaryScreen.WorkingArea
        cEposEngine.InitScaleDLLChecksum()
        cRecordset.LoadConfig()

        cEposEngine.CreateFolders(AppPath)
        gblOptions.cThisECR = New cECRRec
        Dim objTerminal As New cTerminalConfig
        If objTerminal.Find(String.Empty, True) Then objTerminal.LoadEcrRec(AppPath, gblOptions.cThisECR)
        objTerminal.Close()
        gblOptions.arrDataBaseTypes = New ArrayList(GetType(cRecordset).Assembly.GetTypes().Where(
            Function(t) t.IsSubclassOf(GetType(cRecordset)) AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing).ToArray())
        Dim objOptions As New cGlobalOptions
        objOptions.Cache()
        objOptions.Close()
        cEposEngine.ResetTrackLocks()
        ' The licence object as LoadThread makes it before its check, never read: it holds no licence.
        gblOptions.objLicenceInfo = New cLicenceInfo(AppPath, AppPath & "Licence.Lic", cLicenceInfo.eProduct.ePosLinkComms)

        ' The form runs on its own thread; the start after the licence runs on this one, as on LoadThread.
        Dim objShown As New ManualResetEvent(False)
        Dim objUi As New Thread(Sub()
                                    _Form = New TillForm With {.WindowState = FormWindowState.Maximized}
                                    AddHandler _Form.Shown, Sub() objShown.Set()
                                    Application.Run(_Form)
                                End Sub)
        objUi.SetApartmentState(ApartmentState.STA)
        objUi.IsBackground = True
        objUi.Start()
        objShown.WaitOne()
        Engine = Form.StartAfterLicence()
    End Sub

    ''' <summary>A control of the form by its name (MainKeyboard, NumericKeyboard, MenuPad, CustomJournal1 ...), looked for on the form's thread.</summary>
    Public Function Ctl(ByVal szName As String) As Control
        If Not Form.InvokeRequired Then Return Form.Controls.Find(szName, True).FirstOrDefault()
        Dim objFound As Control = Nothing
        OnUi(Sub() objFound = Ctl(szName))
        Return objFound
    End Function

    ''' <summary>
    ''' Runs the action on the form's thread and waits up to iTimeOutMs for it; False when it is still
    ''' running then (a dialog it opened is open). What it throws is thrown here.
    ''' </summary>
    Public Function OnUi(ByVal objAction As Action, Optional ByVal iTimeOutMs As Integer = 20000) As Boolean
        Dim objError As Exception = Nothing
        Dim objRun As IAsyncResult = Form.BeginInvoke(Sub()
                                                          Try
                                                              objAction()
                                                          Catch ex As TargetInvocationException
                                                              objError = ex.InnerException
                                                          Catch ex As Exception
                                                              objError = ex
                                                          End Try
                                                      End Sub)
        Dim bDone As Boolean = objRun.AsyncWaitHandle.WaitOne(iTimeOutMs)
        If objError IsNot Nothing Then ExceptionDispatchInfo.Capture(objError).Throw()
        Return bDone
    End Function

    ''' <summary>
    ''' Presses a key of a keyboard (a KeyboardControl.cButton) or keypad (a Keypadkey) as a press
    ''' reaches it: the control's own press, whose event goes to its form's handler (Keyboard_OnButtonUp,
    ''' MenuPad_OnButton ...); on the form's thread, as OnUi.
    ''' </summary>
    Public Function Press(ByVal objControl As Control, ByVal objKey As Object, Optional ByVal iTimeOutMs As Integer = 20000) As Boolean
        Dim objPress As MethodInfo = objControl.GetType().GetMethod("PressKey", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim arrArgs As Object() = If(objPress.GetParameters().Length = 3, {objKey, objKey.Col, objKey.Row}, {objKey})
        Return OnUi(Sub() objPress.Invoke(objControl, arrArgs), iTimeOutMs)
    End Function

    ''' <summary>The dialog of that type that is showing, waited for up to iTimeOutMs; Nothing when none shows.</summary>
    Public Function Dialog(Of T As Form)(Optional ByVal iTimeOutMs As Integer = 10000) As T
        Dim dtUntil As Date = Date.Now.AddMilliseconds(iTimeOutMs)
        Do
            Dim objDialog As T = Nothing
            ' The open forms are read on the form's thread, where forms open and close.
            OnUi(Sub() objDialog = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible), iTimeOutMs)
            If objDialog IsNot Nothing OrElse Date.Now > dtUntil Then Return objDialog
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>
    ''' Waits up to iTimeOutMs for the dialog to be closed and disposed, then for the form's thread to finish
    ''' what the dialog's caller went on with (as OnUi); False when the dialog is still open.
    ''' </summary>
    Public Function Closed(ByVal objDialog As Form, Optional ByVal iTimeOutMs As Integer = 30000) As Boolean
        Dim dtUntil As Date = Date.Now.AddMilliseconds(iTimeOutMs)
        While Not objDialog.IsDisposed
            If Date.Now > dtUntil Then Return False
            Thread.Sleep(100)
        End While
        Return OnUi(Sub()
                    End Sub, iTimeOutMs)
    End Function

    ''' <summary>
    ''' A clerk whose number, sign-on code and security level are all lNumber, the level's Flags1 (what it
    ''' may do, cClerkSecurity's bits) being lFlags1; made once, the caches marked to be read again.
    ''' </summary>
    Public Sub AddClerk(ByVal lNumber As Long, ByVal lFlags1 As Long)
        If New cClerk().FindClerkBySignOnCode(lNumber) IsNot Nothing Then Return
        Dim objSecurity As New cClerkSecurity
        objSecurity.AddNew()
        objSecurity.Fields("SecurityLevel") = lNumber
        objSecurity.Fields("Flags1") = lFlags1
        objSecurity.Update()
        objSecurity.RemoveCacheRec(lNumber)
        objSecurity.Close()
        Dim objClerks As New cClerk
        objClerks.AddNew()
        objClerks.Fields("ClerkID") = lNumber
        objClerks.Fields("Description") = "Clerk " & lNumber
        objClerks.Fields("SecurityLevel") = lNumber
        objClerks.Fields("SignOnCode") = lNumber
        objClerks.Update()
        objClerks.RemoveCacheRec(lNumber)
        objClerks.Close()
    End Sub

    ''' <summary>A function of that type numbered as its type (szValue1 its first text setting), made once; its number.</summary>
    Public Function AddFunction(ByVal eType As cFunctions.FunctionKey, Optional ByVal szValue1 As String = "") As Long
        Dim objFunctions As New cFunctions
        If objFunctions.FindCache(CInt(eType)) Is Nothing Then
            objFunctions.AddNew()
            objFunctions.Fields("FunctionNo") = CInt(eType)
            objFunctions.Fields("Description") = eType.ToString()
            objFunctions.Fields("FunctionType") = CInt(eType)
            objFunctions.Fields("StringValue1") = szValue1
            objFunctions.Update()
            objFunctions.RemoveCacheRec(CInt(eType))
        End If
        objFunctions.Close()
        Return CInt(eType)
    End Function

    ''' <summary>Closes what a failed test left open, then the till as its exit does, and removes its folder.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Sub()
                 For Each objOpen As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form).ToArray()
                     objOpen.Close()
                 Next
             End Sub, 5000)
        Form.ExitApp(True, frmBase.eExitType.eUser, False)
        cRecordset.CloseDatabase(True, AppPath)
        Try
            Directory.Delete(AppPath, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>frmBase without its Load event: frmBase_Load's start (splash, LoadThread with the licence) is the fixture's.</summary>
    Private Class TillForm
        Inherits frmBase
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        End Sub
    End Class
End Class

<CollectionDefinition("Till")>
Public Class TillCollection
    Implements ICollectionFixture(Of TillFixture)
End Class
