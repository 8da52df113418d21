' Edits one stored WiFi access point (SSID, password, threshold) identified by an offset, while
' two background threads feed live status to the form. LoadRecord registers every stored SSID with
' the WLAN client, fills the fields, sets m_bRunning and then starts both threads. The monitor
' thread rescans access points into lstAccessPoints once a second. The ping thread pings the
' master terminal once a second and drives Led1 and the labels. Cancel, Delete and OK clear
' m_bRunning so both loops end, and the WLAN interface is closed by whichever side finds the
' monitor thread finished.
Imports System.Threading
Imports EposDatabase
Public Class frmWIFIAccessPoints
    Inherits PosLink.frmProgramBase
    ''' <summary>
    ''' SetLED and SetText use these delegates to call themselves again on the form's own thread.
    ''' </summary>
    Private Delegate Sub DelegateSetLED(ByVal objControl As CustomControl.Led, ByVal bActive As Boolean)
    Private Delegate Sub DelegateSetText(ByVal objControl As Label, ByVal szText As String)

    ''' <summary>
    ''' When InvokeRequired is true, the method re-invokes itself on the UI thread with the same
    ''' arguments, so the second call takes the Else branch. Any exception from Invoke is discarded,
    ''' so the worker thread carries on and the LED keeps its old state.
    ''' </summary>
    Public Sub SetLED(ByVal objControl As CustomControl.Led, ByVal bActive As Boolean)
        If InvokeRequired Then
            Dim del As New DelegateSetLED(AddressOf SetLED)
            Try
                Invoke(del, New Object() {objControl, bActive})
            Catch ex As Exception
            End Try
        Else
            objControl.Active = bActive
        End If
    End Sub

    ''' <summary>
    ''' Works like SetLED, and Update repaints the label at once rather than waiting for the next
    ''' paint cycle.
    ''' </summary>
    Public Sub SetText(ByVal objControl As Label, ByVal szText As String)
        If InvokeRequired Then
            Dim del As New DelegateSetText(AddressOf SetText)
            Try
                Invoke(del, New Object() {objControl, szText})
            Catch ex As Exception
            End Try
        Else
            objControl.Text = szText
            objControl.Update()
        End If
    End Sub
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The master terminal is read once before the loop. If it is Nothing, the loop only sleeps a
    ''' second per pass until m_bRunning goes false.
    ''' </summary>
    Private Sub DoPing()
        Dim objDevice As cECRRec = cTracking.MasterTerminal
        Dim objReply As NativeMethods.ICMPReplyStructure
        Dim objPing As New cPingUtil
        Dim lLostPackets As Long = 0

        If Not objDevice Is Nothing Then
            SetText(lblPing, "Ping: " & objDevice.IPAddress)
        Else
            SetText(lblPing, "No Master")
        End If
        While m_bRunning
            If Not objDevice Is Nothing Then
                If m_bRunning Then
                    ' PingIP returns before the one-second sleep, so each cycle lasts the ping
                    ' time plus about a second.
                    objReply = objPing.PingIP(objDevice.IPAddress, 2000, 32, 32)
                    If objReply.Status = NativeMethods.ICMPStatusEnum.Success Then
                        SetLED(Led1, True)
                    Else
                        SetLED(Led1, False)
                        ' The count wraps to zero at Long.MaxValue before the increment, so adding
                        ' one can never overflow.
                        If lLostPackets >= Long.MaxValue Then
                            lLostPackets = 0
                        End If
                        lLostPackets += 1
                    End If
                    ' The round-trip time is shown after failed pings too, not only successful
                    ' ones.
                    SetText(lblPingMs, objReply.RoundTripTime & "ms")
                    SetText(lblLostPackets, lLostPackets)
                    Thread.Sleep(1000)
                End If
            Else
                Thread.Sleep(1000)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Runs until m_bRunning is cleared. The interface is reopened on each pass, and the checkbox
    ''' state is read fresh every time.
    ''' </summary>
    Private Sub DoMonitor()
        While m_bRunning
            If m_objWanClient.OpenInterFace Then
                m_objWanClient.ListAvailableAPS(chkConfiguredOnly.Checked, lstAccessPoints)
            End If
            Thread.Sleep(1000)
        End While
        ' The interface is released here so it is never closed while a scan is in progress.
        m_objWanClient.CloseInterFace()
    End Sub
    ''' <summary>
    ''' The result stays at its default False when Open fails. Close runs whether or not the open
    ''' succeeded.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        If m_rstAccessPoints.Open("Select * From " & m_rstAccessPoints.TableName & " Where Offset=" & m_lCurrentOffset, False) Then
            DeleteRecord = m_rstAccessPoints.Delete()
        End If
        m_rstAccessPoints.Close()
    End Function

    ''' <summary>
    ''' Upsert on m_lCurrentOffset: if no row matches, a new one is added and Offset is stamped on
    ''' it, otherwise the existing row is edited.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        SaveRecord = False
        If m_rstAccessPoints.Open("Select * From " & m_rstAccessPoints.TableName & " Where Offset=" & m_lCurrentOffset, False) Then
            If m_rstAccessPoints.EOF Then
                m_rstAccessPoints.AddNew()
                m_rstAccessPoints.SetFields("Offset", m_lCurrentOffset)
            Else
                m_rstAccessPoints.Edit()
            End If
            m_rstAccessPoints.SetFields("SSID", txtSSID.Text)
            m_rstAccessPoints.SetFields("Password", txtPassword.Text)
            m_rstAccessPoints.SetFields("Threshold", txtThreshold.LongValue)
            SaveRecord = m_rstAccessPoints.Update()
            m_rstAccessPoints.Close()
        End If

    End Function

    ''' <summary>
    ''' The first query registers all stored SSIDs with m_objWanClient before the threads start, so
    ''' the first scan already has them.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        LoadRecord = False
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstAccessPoints.Open("Select * From " & m_rstAccessPoints.TableName, False) Then
            While Not m_rstAccessPoints.EOF
                m_objWanClient.AddConfiguredAP(m_rstAccessPoints.StringValue("SSID"))
                m_rstAccessPoints.MoveNext()
            End While
        End If
        m_rstAccessPoints.Close()

        If m_rstAccessPoints.Open("Select * From " & m_rstAccessPoints.TableName & " Where Offset=" & m_lCurrentOffset, False) Then
            If Not m_rstAccessPoints.EOF Then
                txtSSID.Text = m_rstAccessPoints.StringValue("SSID")
                txtPassword.Text = m_rstAccessPoints.StringValue("Password")
                txtThreshold.Text = m_rstAccessPoints.LongValue("Threshold")
                DELETEButtonVisible = True
            Else
                DELETEButtonVisible = False
            End If
        End If
        m_rstAccessPoints.Close()
        ' The flag must be set before the threads start, or both While loops would exit at once.
        m_bRunning = True
        m_objSearchThread = New Threading.Thread(AddressOf DoMonitor)
        m_objSearchThread.Name = "frmWIFIAccess.DoMonitor"

        m_objSearchThread.Start()
        m_objPingThread = New Threading.Thread(AddressOf DoPing)
        m_objPingThread.Name = "frmWIFIAccess.DOPing"
        m_objPingThread.Start()

        LoadRecord = True
    End Function

    ''' <summary>
    ''' If the monitor thread is still alive, it closes the interface itself when its loop ends.
    ''' Otherwise it is closed here. The ping thread simply stops at its next check of the flag.
    ''' </summary>
    Private Sub frmWIFIAccessPoints_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        m_bRunning = False
        If m_objSearchThread Is Nothing OrElse Not m_objSearchThread.IsAlive Then m_objWanClient.CloseInterFace()

    End Sub
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        m_bRunning = False
        If m_objSearchThread Is Nothing OrElse Not m_objSearchThread.IsAlive Then m_objWanClient.CloseInterFace()
        ' The record is deleted right away, without waiting for the worker threads to finish.
        DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        m_bRunning = False
        If m_objSearchThread Is Nothing OrElse Not m_objSearchThread.IsAlive Then m_objWanClient.CloseInterFace()
        SaveRecord()
    End Sub

    ''' <summary>
    ''' m_bRunning is written on the UI thread and read by both worker threads as their stop signal.
    ''' </summary>
    Private m_rstAccessPoints As New EposDatabase.cWIFIAccessPoints
    Private m_objWanClient As New WlanClient
    Private m_objSearchThread As System.Threading.Thread = Nothing
    Private m_objPingThread As System.Threading.Thread = Nothing
    Private m_bRunning As Boolean = False

    Private Sub btnGetVerifoneSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetVerifoneSettings.Click
        ' The test uses the SSID and password as currently typed, not the saved values.
        If m_objWanClient.OpenInterFace Then
            m_objWanClient.TestConnection(lstTestResults, txtSSID.Text, txtPassword.Text)
        End If
    End Sub

    Private Sub FsButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FsButton1.Click
        If m_objWanClient.OpenInterFace Then
            m_objWanClient.DeleteAllProfiles(lstTestResults)
        End If
    End Sub

    Private Sub FsButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FsButton2.Click
        If m_objWanClient.OpenInterFace Then
            m_objWanClient.Disconnect()
        End If
    End Sub

    ''' <summary>
    ''' The Tag of the first selected item is copied into txtSSID only when the box is empty, so
    ''' text already typed is never overwritten.
    ''' </summary>
    Private Sub lstAccessPoints_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAccessPoints.DoubleClick
        If Not lstAccessPoints.SelectedItems Is Nothing Then
            If lstAccessPoints.SelectedItems.Count > 0 Then
                Dim objItemX As ListViewItem = lstAccessPoints.SelectedItems(0)
                If txtSSID.Text.Length = 0 Then
                    txtSSID.Text = objItemX.Tag
                End If
            End If
        End If
    End Sub
End Class
