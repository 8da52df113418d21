''' <summary>
''' Shows a modal "Close Cash Drawer" prompt while a worker thread waits on a cCashDraw2 for the
''' drawers to close, then closes itself. StartWaitCashDrawer starts DoWorkCashDrawer and then shows
''' the dialog. The worker polls m_bShown, which the Shown event sets, for up to about 30 seconds,
''' adds the change amount to the prompt when it is not zero, and then calls WaitForDrawersClosed. A
''' drawer OnTimeout event rebuilds the keypad as a single Cancel button; pressing it sets
''' CancelWait and CancelPressed and closes the form. After the wait returns, the worker tries
''' SafeCloseForm up to five times, 100 ms apart, and each attempt uses Invoke to reach the UI
''' thread.
''' </summary>
Public Class frmWaitForDrawerClose
    ''' <summary>
    ''' Declared WithEvents so the drawer's OnTimeout event can reveal the Cancel button.
    ''' </summary>
    Private WithEvents m_objCashDrawer As cCashDraw2
    Private m_objRearDisplay As EposDatabase.cRearDisplay
    Private m_iDrawerAlarmTime As Integer
    Private m_iDrawerAlarmTimeout As Integer
    Private m_bShown As Boolean = False
    ''' <summary>
    ''' Set only by the keypad Cancel button, not by the base form's OK or Cancel handlers.
    ''' </summary>
    Private m_bCancelPressed As Boolean = False
    Private m_dActualChange As Double = 0R
    Private m_szChangeSymbol As String = String.Empty
    Private m_szAppPath As String = String.Empty

    Private Sub frmClerkEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "Wait For Cash Drawer OnCancelPressed")
        Me.CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmClerkEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "Wait For Cash Drawer OnOKPressed")
        Me.CloseForm(DialogResult.OK)
    End Sub

    Public Sub New(ByVal szAppPath As String, ByRef objCashDrawer As cCashDraw2, ByVal objRearDisplay As EposDatabase.cRearDisplay, ByVal szChangeSymbol As String, ByVal dActualChange As Double, ByVal iDrawerAlarmTime As Integer, ByVal iDrawerAlarmTimeout As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Prompt = EposDatabase.cUsrTxt.Txt("Close Cash Drawer")

        m_szChangeSymbol = szChangeSymbol
        m_szAppPath = szAppPath
        m_dActualChange = dActualChange
        m_objCashDrawer = objCashDrawer
        m_objRearDisplay = objRearDisplay
        m_iDrawerAlarmTime = iDrawerAlarmTime
        m_iDrawerAlarmTimeout = iDrawerAlarmTimeout

        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "Wait For Cash Drawer Close Start")
    End Sub

    Public ReadOnly Property CancelPressed() As Boolean
        Get
            Return m_bCancelPressed
        End Get
    End Property

    Public Sub StartWaitCashDrawer(ByVal objBase As System.Windows.Forms.IWin32Window)
        AutoCloseTimeOut = 0

        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "StartWaitCashDrawer")

        ' The worker starts before ShowDialog because ShowDialog blocks this caller until the form
        ' closes; the worker waits for m_bShown before going further.
        Dim t1 As New System.Threading.Thread(AddressOf DoWorkCashDrawer)
        t1.Start()
        Try
            Me.ShowDialog(objBase)
        Catch ex As Exception

        End Try

    End Sub

    Private Delegate Sub DelegateShowCancelButton()
    Public Sub SafeShowCancelButton()
        ' OnTimeout can arrive from the drawer-waiting thread, so the keypad is rebuilt on the UI
        ' thread through the keypad's Invoke.
        If KeyPadControl1.InvokeRequired Then
            Dim d As New DelegateShowCancelButton(AddressOf SafeShowCancelButton)
            Try
                KeyPadControl1.Invoke(d)
            Catch ex As Exception

            End Try
        Else
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
            ' Makes a one-column keypad with a single stay-down Cancel key at row 1, column 1.
            KeyPadControl1.InitKey(1, 1, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.ssButton_StayDown, EposDatabase.cUsrTxt.Txt("Cancel"), Nothing, CustomControl.Theme.ImagePosition.ITP_BOTTOM, False, 1, String.Empty, Nothing, 1)
            KeyPadControl1.Visible = True
        End If
    End Sub

    Private Sub DoWorkCashDrawer()
        Dim iLoop As Integer = 0

        Me.Prompt = EposDatabase.cUsrTxt.Txt("Close Cash Drawer")

        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "In DoWorkCashDrawer")

        ' 300 polls of 100 ms cap the wait at about 30 seconds; if the form is never shown, the
        ' drawer wait still goes ahead.
        Do While m_bShown = False
            System.Threading.Thread.Sleep(100)
            iLoop += 1
            If iLoop > 300 Then
                Exit Do
            End If
        Loop

        If m_dActualChange <> 0R Then
            ' A non-zero change adds a second prompt line: the text "Change", a space, and the
            ' amount formatted with the change symbol.
            Me.Prompt = Me.Prompt & "" & vbNewLine & EposDatabase.cUsrTxt.Txt("Change") & " " & EposDatabase.cUtilities.FormatVal(m_szChangeSymbol, m_dActualChange)
        End If

        m_objCashDrawer.IgnoreTimeout = True
        ' The form and the rear display are passed to the drawer; the form is closed only after
        ' this call returns, either when the drawers close or after the Cancel key sets
        ' CancelWait.
        m_objCashDrawer.WaitForDrawersClosed(Me, m_objRearDisplay, m_iDrawerAlarmTime, m_iDrawerAlarmTimeout)

        EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "Out DoWorkCashDrawer")

        ' Stops at the first successful close, so the worker spends at most about half a second
        ' retrying.
        For loop1 As Integer = 1 To 5
            If SafeCloseForm() = True Then
                Exit For
            End If
            System.Threading.Thread.Sleep(100)
        Next
    End Sub

    Private Delegate Function DelegateCloseForm() As Boolean
    Private Function SafeCloseForm() As Boolean
        Dim bRet As Boolean = False

        If Me.InvokeRequired Then
            Dim d As New DelegateCloseForm(AddressOf SafeCloseForm)
            Try
                ' The Boolean result comes back through Invoke as an Object; if Invoke throws,
                ' bRet stays False and the caller tries again.
                bRet = Me.Invoke(d)
            Catch ex As Exception
            End Try
        Else
            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "In SafeCloseForm")
            Try
                Me.Close()
                bRet = True
            Catch ex As Exception
            End Try
            EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Comms, "Out SafeCloseForm")
        End If

        Return bRet
    End Function

    Private Sub frmWaitForDrawerClose_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Lets the worker's polling loop continue now that the form is on screen.
        m_bShown = True
    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' CancelWait is set before closing so the blocking drawer wait on the worker thread can
        ' end.
        m_objCashDrawer.CancelWait = True
        m_bCancelPressed = True
        SafeCloseForm()
    End Sub

    Private Sub m_objCashDrawer_OnTimeout(ByVal sender As Object, ByVal e As cCashDraw2.CashDrawerEventArgs) Handles m_objCashDrawer.OnTimeout
        ' The Cancel button is built only once the drawer reports a timeout.
        SafeShowCancelButton()
    End Sub
End Class
