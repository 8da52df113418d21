' A hidden modal dialog that blocks the calling thread until a watched form closes or the
' cash-drawer wait returns. Start and StartWaitCashDrawer each save their inputs, start one worker
' thread and then block in ShowDialog. The worker sleeps 700 ms, does its wait, then closes this
' dialog through SafeCloseForm, which lets ShowDialog return. SafeCloseForm moves the close onto
' the UI thread with Invoke. Because the worker is started before ShowDialog, the close can only
' come from that worker.
Option Explicit On

Imports EposDatabase
Imports System.Threading

Public Class cDialogWait

    ''' <summary>
    ''' Set only by StartWaitCashDrawer and read by DoWorkCashDrawer on the worker thread.
    ''' </summary>
    Private m_objCashDrawer As cCashDraw2
    Private m_objRearDisplay As EposDatabase.cRearDisplay

    Private m_iDrawerAlarmTime As Integer
    Private m_iDrawerAlarmTimeout As Integer

    Private m_objForm As Form
    Private m_szAppPath As String = String.Empty

    Public Sub New(szAppPath As String)
        m_szAppPath = szAppPath
        Call EposDatabase.cLog.Log(m_szAppPath, cLog.eLogType.eBarcodeScanner, "DialogWait New")
    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by Start. If Start was given Nothing, the wait is skipped
    ''' and the dialog is closed right after the delay.
    ''' </summary>
    Private Sub DoWorkForForm()
        Call Thread.Sleep(700)
        Call EposDatabase.cLog.Log(m_szAppPath, cLog.eLogType.eBarcodeScanner, "DoWorkForForm Start")
        If Not m_objForm Is Nothing Then
            ' This loop spins with no pause until m_objForm is closed or disposed.
            While Not m_objForm.IsDisposed AndAlso m_objForm.Visible
                'Wait
            End While
        End If
        Call EposDatabase.cLog.Log(m_szAppPath, cLog.eLogType.eBarcodeScanner, "DoWorkForForm End")
        ' Up to five close attempts, 100 ms apart, so at most about 500 ms of extra delay.
        ' SafeCloseForm returns False when Invoke or Close throws, so a later attempt can still
        ' succeed.
        For iAttempts As Integer = 1 To 5
            If SafeCloseForm() = True Then Exit For
            Call Thread.Sleep(100)
        Next
        Call EposDatabase.cLog.Log(m_szAppPath, cLog.eLogType.eBarcodeScanner, "Out DoWorkForForm")
    End Sub

    Private Sub DoWorkCashDrawer()
        Call Thread.Sleep(700)
        Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "In DoWorkCashDrawer")
        ' The worker thread stays blocked for as long as this call runs. It receives this dialog
        ' and the stored rear display and alarm settings.
        m_objCashDrawer.WaitForDrawersClosed(Me, m_objRearDisplay, m_iDrawerAlarmTime, m_iDrawerAlarmTimeout)
        For iAttempts As Integer = 1 To 5
            If SafeCloseForm() = True Then Exit For
            Call Thread.Sleep(100)
        Next
        Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "Out DoWorkCashDrawer")
    End Sub

    Private Delegate Function DelegateCloseForm() As Boolean
    ''' <summary>
    ''' On a worker thread this calls itself again on the UI thread and returns that call's result;
    ''' an Invoke exception is swallowed and gives False. On the UI thread it closes the dialog and
    ''' logs any exception.
    ''' </summary>
    Private Function SafeCloseForm() As Boolean
        Dim bReturn As Boolean = False
        If Me.InvokeRequired Then
            Dim d As New DelegateCloseForm(AddressOf SafeCloseForm)
            Try
                bReturn = CBool(Me.Invoke(d))
            Catch ex As Exception

            End Try
        Else
            Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "In SafeCloseForm")
            Try
                Call Close()
                bReturn = True
            Catch ex As Exception
                Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "SafeCloseForm Exception: " + ex.Message, EposDatabase.cLog.SeverityLevel.eAll)
            End Try
            Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "Out SafeCloseForm")
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Both paint overrides are empty, so the zero-size dialog never draws anything.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    ''' <summary>
    ''' The dialog is borderless, zero-size and kept off the taskbar, so the caller is blocked
    ''' without anything being seen. The watched form is stored before the thread starts because the
    ''' worker reads m_objForm.
    ''' </summary>
    Public Sub Start(ByRef objForm As Form)
        m_objForm = objForm
        Call EposDatabase.cLog.Log(m_szAppPath, cLog.eLogType.eBarcodeScanner, "Start")
        Me.ShowInTaskbar = False
        Me.FormBorderStyle = FormBorderStyle.None
        Me.Width = 0
        Me.Height = 0
        Me.Visible = False
        Dim thrWaitFor As Thread = New Thread(AddressOf DoWorkForForm)
        Call thrWaitFor.Start()
        Call EposDatabase.cLog.Log(m_szAppPath, cLog.eLogType.eBarcodeScanner, "Start ShowDialog")
        Try
            Call Me.ShowDialog()
        Catch ex As Exception

        End Try
        Call EposDatabase.cLog.Log(m_szAppPath, cLog.eLogType.eBarcodeScanner, "End ShowDialog")
    End Sub

    Public Sub StartWaitCashDrawer(ByRef objCashDrawer As cCashDraw2, objRearDisplay As cRearDisplay, iDrawerAlarmTime As Integer, iDrawerAlarmTimeout As Integer)
        Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "StartWaitCashDrawer")
        m_objCashDrawer = objCashDrawer
        m_objRearDisplay = objRearDisplay
        m_iDrawerAlarmTime = iDrawerAlarmTime
        m_iDrawerAlarmTimeout = iDrawerAlarmTimeout
        MyBase.ShowInTaskbar = False
        MyBase.FormBorderStyle = FormBorderStyle.None
        MyBase.Width = 0
        MyBase.Height = 0
        MyBase.Visible = False
        ' The drawer arguments were stored in fields first because DoWorkCashDrawer reads them on
        ' this new thread.
        Dim thrWaitFor As New Thread(AddressOf DoWorkCashDrawer)
        Call thrWaitFor.Start()
        Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "StartWaitCashDrawer - ShowDialog")
        Try
            Call Me.ShowDialog()
        Catch ex As Exception

        End Try
        Call EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eBarcodeScanner, "StartWaitCashDrawer - End ShowDialog")
    End Sub
End Class
