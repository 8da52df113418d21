''' <summary>
''' Lets the operator view and set the device date and time. A worker thread started on load polls
''' the clock every 100 ms and calls UpdateTime once per new second; UpdateTime marshals itself onto
''' the UI thread and refreshes the label and any spinner that is still following the clock.
''' Pressing a spinner's button clears that spinner's flag, so it keeps the operator's value. OK and
''' Cancel both stop the polling loop. OK then builds a Date from the six spinners and applies it,
''' while the two sync buttons take the time from the master terminal or from the configured SNTP
''' server.
''' </summary>
Public Class frmDateTime
    ''' <summary>
    ''' Loop condition for DoWork; only the OK and Cancel handlers clear it.
    ''' </summary>
    Private m_bRunning As Boolean = True
    ''' <summary>
    ''' One flag per spinner; each is cleared by that spinner's button handler and nothing here sets
    ''' it back, so a touched field stays frozen.
    ''' </summary>
    Private m_bUpdateSeconds As Boolean = True
    Private m_bUpdateHours As Boolean = True
    Private m_bUpdateMins As Boolean = True
    Private m_bUpdateDay As Boolean = True
    Private m_bUpdateMonth As Boolean = True
    Private m_bUpdateYear As Boolean = True
    ''' <summary>
    ''' Starts at -1, which no Second value (0 to 59) can match, so the first DoWork pass always
    ''' updates.
    ''' </summary>
    Private m_lLastSec As Integer = -1
    Private m_iCurrentSession As Integer

    Private Delegate Sub DelegateUpdateTime(ByVal dtDate As Date)
    ''' <summary>
    ''' Called from the worker thread; when the label needs invoking, it re-enters itself through
    ''' the delegate on the UI thread. Any exception from Invoke is ignored.
    ''' </summary>
    Public Sub UpdateTime(ByVal dtDate As Date)
        If lblCurrent.InvokeRequired Then
            Dim d As New DelegateUpdateTime(AddressOf UpdateTime)
            Try
                lblCurrent.Invoke(d, New Object() {dtDate})
            Catch ex As Exception

            End Try
        Else

            ' The label is refreshed on every call whatever the flags are, so it always shows the
            ' live clock.
            lblCurrent.Text = EposDatabase.cUtilities.FormatDateString(dtDate, False, "/") & " " & _
                dtDate.ToLongTimeString()
            If m_bUpdateSeconds Then
                txtSecond.Value = dtDate.Second
            End If
            If m_bUpdateMins Then
                txtMinute.Value = dtDate.Minute
            End If
            If m_bUpdateHours Then
                txtHour.Value = dtDate.Hour
            End If
            If m_bUpdateDay Then
                txtDay.Value = dtDate.Day
            End If
            If m_bUpdateMonth Then
                txtMonth.Value = dtDate.Month
            End If
            If m_bUpdateYear Then
                txtYear.Value = dtDate.Year
            End If
        End If
    End Sub
    Public Sub DoWork()

        While m_bRunning
            ' Polling at 100 ms with a seconds comparison gives about one update per second:
            ' 12:00:05.0 to 12:00:05.9 all read 5 and are skipped after the first.
            If m_lLastSec <> Date.Now.Second Then
                m_lLastSec = Date.Now.Second
                UpdateTime(Date.Now)
            End If
            Threading.Thread.Sleep(100)
        End While

    End Sub
    Public Sub New(ByVal iCurrentSession As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Kept for the journal entry written after a time-server sync.
        m_iCurrentSession = iCurrentSession
        If gblOptions.cThisECR.IsMaster Then
            btnSyncFromMaster.Visible = False
        Else
            btnSyncFromMaster.Visible = True
        End If
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnSyncFromMaster_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSyncFromMaster.Click
        Dim oTracking As New cTracking
        ' On success, all six spinners are reset from the local clock whatever their flags are;
        ' Disconnect is called whether or not the sync succeeded.
        If oTracking.SetDateAndtime(Nothing, gblOptions.cThisECR, False, gblOptions.szAppPath) Then
            txtDay.Value = Date.Now.Day
            txtMonth.Value = Date.Now.Month
            txtYear.Value = Date.Now.Year
            txtHour.Value = Date.Now.Hour
            txtMinute.Value = Date.Now.Minute
            txtSecond.Value = Date.Now.Second
        End If
        oTracking.Disconnect()
    End Sub

    Private Sub frmDateTime_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The day range is 1 to 31 for every month, so an entry such as 31/2 passes here but fails
        ' when OK builds the Date.
        txtDay.InitRange(1, 31)
        txtMonth.InitRange(1, 12)
        txtYear.InitYears()
        txtHour.InitRange(0, 23)
        txtMinute.InitRange(0, 59)
        txtSecond.InitRange(0, 59)
        txtDay.Value = Date.Now.Day
        txtMonth.Value = Date.Now.Month
        txtYear.Value = Date.Now.Year
        txtHour.Value = Date.Now.Hour
        txtMinute.Value = Date.Now.Minute
        txtSecond.Value = Date.Now.Second
        ' The thread loops until m_bRunning is cleared by OK or Cancel.
        Dim thThread As New Threading.Thread(New Threading.ThreadStart(AddressOf DoWork))
        thThread.Start()
    End Sub

    Private Sub frmDateTime_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        m_bRunning = False
    End Sub

    Private Sub frmDateTime_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        m_bRunning = False
        Dim dtDate As Date
        Dim oSet As New EposDatabase.DeviceDateTime
        Try
            ' The Date constructor throws for an impossible date, for example year 2023, month 2,
            ' day 30; the Catch below reports that with the exception message.
            dtDate = New Date(CInt(txtYear.Value), CInt(txtMonth.Value), CInt(txtDay.Value), _
                                        CInt(txtHour.Value), CInt(txtMinute.Value), CInt(txtSecond.Value))
            ' A False return and an exception both end in an error message.
            If Not oSet.SetDeviceTime(gblOptions.szAppPath, dtDate, "frmDateTime_OnOK") Then
                ShowError("Error", "Failed To Set The Date/Time")
            End If
        Catch ex As Exception
            ShowError("Error", "Failed To Set The Date/Time " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each onButtonPressed handler stops clock updates for its own spinner only.
    ''' </summary>
    Private Sub txtSecond_onButtonPressed(ByVal sender As Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs) Handles txtSecond.onButtonPressed
        m_bUpdateSeconds = False
    End Sub

    Private Sub txtHour_onButtonPressed(ByVal sender As Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs) Handles txtHour.onButtonPressed
        m_bUpdateHours = False
    End Sub

    Private Sub txtMinute_onButtonPressed(ByVal sender As Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs) Handles txtMinute.onButtonPressed
        m_bUpdateMins = False
    End Sub

    Private Sub txtDay_onButtonPressed(ByVal sender As Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs) Handles txtDay.onButtonPressed
        m_bUpdateDay = False
    End Sub

    Private Sub txtMonth_onButtonPressed(ByVal sender As Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs) Handles txtMonth.onButtonPressed
        m_bUpdateMonth = False
    End Sub

    Private Sub txtYear_onButtonPressed(ByVal sender As Object, ByVal e As CustomControl.UpDownEx.UpDownExArgs) Handles txtYear.onButtonPressed
        m_bUpdateYear = False
    End Sub

    Private Sub btnSyncFromTimeServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSyncFromTimeServer.Click

        'Build time server client
        Dim timeServer As New EposComms.InternetTime.SntpClient
        Dim szMsg As String = "Failed To Get Date Time From Time Server"
        ' A missing interface and an empty URL both end in the same "No Time Server Configured"
        ' message.
        Dim TimeServerInterface As EposDatabase.cInterfaces.cTimeServerInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eistimeserver)
        If Not TimeServerInterface Is Nothing Then
            If TimeServerInterface.URL.Length > 0 Then
                'Try to get time server query result
                Dim cResult As EposComms.InternetTime.SntpClient.SyncTimeResult = timeServer.SyncTime(gblOptions.szAppPath, "frmDateTime", True, TimeServerInterface.URL, TimeServerInterface.TimeOut)

                'Check time server query result is valid or error
                If Not cResult.m_bError Then
                    ' A journal entry tagged with the current session is written only when the
                    ' sync reports no error.
                    EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Time Adjust: " & TimeServerInterface.URL, EposDatabase.cTransaction.eManualJournalTypes.ejtTimeAdjustment, gblOptions.cThisECR, Nothing, Nothing, False, 0, 0L, Nothing, m_iCurrentSession, 0L)
                    szMsg = "Date Time Set From Time Server " & TimeServerInterface.URL & " Adjustment Mins: " & cResult.m_dTotalMinutes
                Else
                    ' On failure the client's own error text is shown to the user.
                    szMsg = cResult.m_szError
                End If
            Else
                szMsg = "No Time Server Configured"
            End If
        Else
            szMsg = "No Time Server Configured"
        End If

        'Show msg to user
        Dim frmMsg As New frmMsgBox("DateTime", szMsg)
        frmMsg.initOK()
        ' The message box closes itself after a timeout of 10, choosing the first button.
        frmMsg.SetAutoCloseTimeOut(10, frmPopupBase.eButtonSelected.eButton1)
        frmMsg.ShowDialog()
        frmMsg.Dispose()

    End Sub
End Class
