' Starts an external program through a cRunProgram object, passing Panel1 and a maximized window
' style, and lays out the form according to the on-screen keyboard type. With eOSKTypeFirst the
' panel is shortened and the exit button is shown; with eOSKTypeSecond InputKeyboard1 is shown and
' linked to the program's main window handle. The Load event runs LoadThread either directly or on
' a worker thread, which marshals itself back to the UI thread with Invoke. Fingerprint reads from
' the biometric instance opened in the constructor look up the clerk, fetch employee details from
' the data import service and type the employee code plus Enter on the keyboard. Closing, from
' Cancel or the keyboard's user key, closes the biometric instance, then closes the program window
' and kills its process on a separate thread.
Option Explicit On

Imports System.Threading
Imports EposDatabase.FunctionFlags


Public Class frmRunAppInWindow
    Private m_bselected As Boolean
    Private m_szRunApp As String = String.Empty
    Private m_szArgs As String = String.Empty
    Private m_bLoadThreaded As Boolean
    ''' <summary>
    ''' One shared runner object: LoadThread starts the program with it and CloseApps closes and
    ''' kills through the same instance, so both must use this field.
    ''' </summary>
    Private m_objRunProgram1 As New cRunProgram
    Private m_iSelectOffset As Integer = 10
    Private m_eOSKType As EposDatabase.FunctionFlags.cLaunchApp.eOSKType
    Private m_bKillOther As Boolean
    Private WithEvents m_objBioMetricInstance As New cBioMetric.cBioMetricInstance
    Private m_objProgResult As cRunProgram.cRunProgramResult = Nothing

    Public Sub New(ByVal szRunApp As String, ByVal szArgs As String, ByVal bKillOther As Boolean, ByVal bFindExisting As Boolean, ByVal eOSKType As EposDatabase.FunctionFlags.cLaunchApp.eOSKType, ByVal bLoadThreaded As Boolean)

        ' This call is required by the Windows Form Designer.
        Me.SetStyle(ControlStyles.Selectable, False)
        InitializeComponent()
        m_bLoadThreaded = bLoadThreaded
        m_eOSKType = eOSKType
        m_bKillOther = bKillOther
        AllowMoveDialog = False

        m_szRunApp = szRunApp
        m_szArgs = szArgs

        ' A failure to open the biometric instance is swallowed, so the form still opens, just
        ' without fingerprint events.
        Try
            cBioMetric.OpenInstance(mainModule.gblOptions.cThisECR, Me, m_objBioMetricInstance)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub CloseApps()
        m_objRunProgram1.CloseWindow()
        ' Waits 400 ms so the program can react to the window close before its process is killed
        ' by name.
        Thread.Sleep(400)
        m_objRunProgram1.KillProcess(m_szRunApp)
    End Sub

    Private Sub DoCloseForm()
        Try
            cBioMetric.CloseInstance(m_objBioMetricInstance)
        Catch ex As Exception

        End Try

        Dim t1 As Threading.Thread

        ' CloseApps runs on its own thread so the 400 ms sleep and the kill do not hold up
        ' Me.Close on the UI thread.
        t1 = New Threading.Thread(AddressOf CloseApps)
        t1.Start()

        Me.Close()
    End Sub

    Private Delegate Sub DelegateLoadThread()
    Private Sub LoadThread()
        ' When loading is threaded, this kill runs on the worker thread, and the Invoke below
        ' re-enters LoadThread on the UI thread, where the flag is checked again and KillProcess
        ' is called a second time.
        If m_bKillOther Then
            m_objRunProgram1.KillProcess(m_szRunApp)
        End If

        ' Everything after this touches controls, so a call from the worker started in Load is
        ' re-run on the UI thread; Invoke blocks the worker until it finishes, and errors are
        ' ignored.
        If InvokeRequired Then
            Dim d As New DelegateLoadThread(AddressOf LoadThread)
            Try
                Invoke(d)
            Catch ex As Exception

            End Try
        Else

            Select Case m_eOSKType
                Case cLaunchApp.eOSKType.eOSKTypeFirst
                    ' The panel is shortened by 80 pixels before launch, so a 600-pixel form gives
                    ' a 520-pixel panel; the same height is set again after launch.
                    Panel1.Height = Me.Height - 80
            End Select

            m_objProgResult = m_objRunProgram1.RunProgram(mainModule.gblOptions.szAppPath, m_szRunApp, m_szArgs, Panel1, cRunProgram.eWindowStyle.Maximized, String.Empty, True, False)

            ' On failure the panel is hidden and the prompt shows the program name and error text,
            ' but the keyboard layout below is still applied.
            If m_objProgResult.m_bOK = False Then
                Panel1.Visible = False
                Prompt = "Failed To Run: " & m_szRunApp & " Error: " & m_objProgResult.m_szError
            Else
                Select Case m_eOSKType
                    Case cLaunchApp.eOSKType.eOSKTypeSecond
                        ' Only the second keyboard type needs the launched program's main window
                        ' handle, widened here to Long.
                        InputKeyboard1.MainWindowHandle = CLng(m_objProgResult.m_iMainWindowHandle)
                End Select

                Try
                    NativeMethods.SetForegroundWindow(Me.Handle)
                Catch ex As Exception

                End Try

            End If

            Select Case m_eOSKType
                Case cLaunchApp.eOSKType.eOSKTypeFirst
                    Panel1.Height = Me.Height - 80
                    ' The first type uses the form's own exit button and hides the keyboard; the
                    ' second hides the exit button and relies on the keyboard's user key, labelled
                    ' Exit, to close.
                    Me.WantExitButton = True
                    InputKeyboard1.Visible = False
                Case cLaunchApp.eOSKType.eOSKTypeSecond
                    Me.WantExitButton = False
                    InputKeyboard1.KeyPadding = 2
                    ' Key beeps follow this terminal's DisableBeep flag.
                    InputKeyboard1.BeepDisabled = mainModule.gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.DisableBeep)

                    InputKeyboard1.UserKey1 = EposDatabase.cUsrTxt.Txt("Exit")
                    InputKeyboard1.MultiLine = True
                    InputKeyboard1.EnableArrows()
                    InputKeyboard1.Visible = True
            End Select
        End If

    End Sub

    Private Sub frmRunAppInWindow_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If m_bLoadThreaded Then
            Dim t1 As Threading.Thread
            t1 = New Threading.Thread(AddressOf LoadThread)
            t1.Start()
        Else
            LoadThread()
        End If

    End Sub

    Private Sub frmWebBrowse_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        DoCloseForm()

    End Sub

    Private Sub SelectControl()
        If m_bselected = False Then
            m_bselected = True
        End If
    End Sub

    Private Sub InputKeyboard1_OnButton1(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs) Handles InputKeyboard1.OnButton
        m_bselected = False
        SelectControl()

        ' Only the user key closes the form; every other key press just resets the selection flag.
        If e.ButtonKey.IsUserKey = True Then
            DoCloseForm()
        End If

    End Sub

    Private Sub m_objBioMetricInstance_OnFingerPrintRead(ByVal sender As Object, ByVal e As cBioMetric.cBioMetricInstance.BioMetricEventArgs) Handles m_objBioMetricInstance.OnFingerPrintRead
        m_bselected = False
        SelectControl()
        ResetActivity()

        Dim objClerks As New EposDatabase.cClerk
        Dim objClerkRec As EposDatabase.cClerkRec = Nothing
        Dim objDataImport As cEPOSDataImportRequests
        Dim objReply As SoapApis.EposDataImport.cGetClerkDetailsResult

        ' A ClerkID of zero or less means the read did not match a clerk, and the event's message
        ' is shown instead.
        If e.ClerkID > 0L Then
            objClerkRec = objClerks.FindCache(e.ClerkID)
            ' If the clerk is not in the cache, nothing is shown and no request is made.
            If objClerkRec Is Nothing = False Then
                m_eSwipeTypeUsed = EposDatabase.cKeyboardWedge.ReaderTypes.FingerPrint

                objDataImport = New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                ' The lookup is by clerk ID, using the ID of the cached record.
                objReply = objDataImport.GetClerkDetails(SoapApis.EposDataImport.enumClerkDataType.ID, objClerkRec.ClerkID)

                If objReply Is Nothing = False Then
                    If objReply.m_bError = False Then
                        If objReply.m_szEmployeeCode Is Nothing = False Then
                            ' A Nothing or an empty employee code gives the same "Not Linked To An
                            ' Employee" error.
                            If objReply.m_szEmployeeCode.Length > 0 Then
                                ' The code is typed as simulated key presses followed by Enter.
                                Me.InputKeyboard1.DoKeySim(objReply.m_szEmployeeCode)
                                Me.InputKeyboard1.DoKeySim("{ENTER}")
                            Else
                                ShowError("Error", "Not Linked To An Employee")
                            End If
                        Else
                            ShowError("Error", "Not Linked To An Employee")
                        End If
                    Else
                        ShowError("Error", objReply.m_szError)
                    End If
                Else
                    ' A Nothing reply shows the request object's last exception.
                    ShowError("Error", objDataImport.LastException)
                End If

                ' Reached on every branch once the clerk is found, so the request object is always
                ' disposed after the lookup.
                objDataImport.Dispose()
                objDataImport = Nothing
            End If
        Else
            ShowError("Error", e.Message)
        End If
    End Sub

    Private Sub frmRunAppInWindow_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Panel1.Focus()
    End Sub

End Class
