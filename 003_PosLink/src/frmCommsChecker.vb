' Monitors connectivity to a server at a given IP and port and shows the results live on this
' form. The constructor starts three background loops: one pings the server, one pings the
' configured gateway, and one times TCP connects to the server port. All three loops share the
' m_bRunning flag and stop when Cancel clears it. UI changes from worker threads go through the
' marshalling helpers SetLED, SetText and AddListBoxItemServer. Log rows are added only when a
' ping status or connect result changes.
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Partial Public Class frmCommsChecker

	''' <summary>
	''' Appends a row of timestamp, message1 and message2 to the log list, then selects it and
	''' scrolls to it.
	''' </summary>
	Public Sub AddListBoxItemServer(ByVal szMessage1 As String, ByVal szMessage2 As String)

		' BeginInvoke queues the call without waiting, so the worker loop is not blocked; the
		' method then runs again on the UI thread.
		If Me.ListView1.InvokeRequired Then
			Try
				Me.ListView1.BeginInvoke(objCallBack_AddListBoxItemServer, New Object() {szMessage1, szMessage2})
			Catch ex As Exception

			End Try
		Else


			Dim newItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
			Dim newSubItem As System.Windows.Forms.ListViewItem.ListViewSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
			newItem.Text = Date.Now.ToString
			newSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
			newSubItem.Text = szMessage1
			newItem.SubItems.Add(newSubItem)

			newSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
			newSubItem.Text = szMessage2
			newItem.SubItems.Add(newSubItem)

			Me.ListView1.Items.Add(newItem)
			' Selecting, focusing and scrolling are guarded separately, so a failure in one does
			' not skip the others.
			Try
				newItem.Selected = True
			Catch ex As Exception

			End Try
			Try
				Me.ListView1.FocusedItem = newItem
			Catch ex As Exception

			End Try
			Try
				newItem.EnsureVisible()
			Catch ex As Exception

			End Try

		End If

	End Sub

	''' <summary>
	''' Unlike the log helper, this uses Invoke, so the calling worker waits until the LED is set.
	''' </summary>
	Public Sub SetLED(ByVal objControl As CustomControl.Led, ByVal bActive As Boolean)
		If Me.InvokeRequired Then
			Dim d As New DelegateSetLED(AddressOf SetLED)
			Try
				Me.Invoke(d, New Object() {objControl, bActive})
			Catch ex As Exception

			End Try
		Else
			objControl.Active = bActive
		End If
	End Sub

	Public Sub SetText(ByVal objControl As Label, ByVal szText As String)
		If Me.InvokeRequired Then
			Dim d As New DelegateSetText(AddressOf SetText)
			Try
				Me.Invoke(d, New Object() {objControl, szText})
			Catch ex As Exception

			End Try
		Else
			' Update repaints the label at once rather than waiting for the next paint cycle.
			objControl.Text = szText
			objControl.Update()
		End If
	End Sub

	Private ReadOnly m_objPing As New EposDatabase.cPingUtil
	Private ReadOnly m_szAppPath As String = String.Empty
	''' <summary>
	''' Created once and reused on every marshalled log call.
	''' </summary>
	Private ReadOnly objCallBack_AddListBoxItemServer As New SetTextCallback(AddressOf AddListBoxItemServer)

	Private Delegate Sub DelegateUpdateList(ByVal wlanIface As WlanClient.WlanInterface)
	Private Delegate Sub DelegateUpdateStatus(ByVal szText As String, ByVal berror As Boolean)
	Private Delegate Sub SetTextCallback(ByVal szMessage1 As String, ByVal szMessage2 As String)

	Private m_objCheckThread1 As Thread = Nothing
	Private m_objCheckThread2 As Thread = Nothing
	Private m_objCheckThread3 As Thread = Nothing
	''' <summary>
	''' Cleared on Cancel; each loop exits after its current pass finishes, including any sleep or
	''' connect attempt.
	''' </summary>
	Private m_bRunning As Boolean = True

	Private m_szIP As String = String.Empty
	Private m_iPortNo As Integer = 0

	Private Delegate Sub DelegateSetText(ByVal objControl As Label, ByVal szText As String)
	Private Delegate Sub DelegateSetLED(ByVal objControl As CustomControl.Led, ByVal bActive As Boolean)

	Public Sub New(ByVal szAppPath As String, ByVal szIP As String,
				   ByVal iPortNo As Integer)
		InitializeComponent()


		m_szAppPath = szAppPath
		m_szIP = szIP
		m_iPortNo = iPortNo
		SetLED(Led1, False)
		SetLED(Led2, False)


		' With a Nothing IP no thread starts, so the gateway check does not run either.
		If (m_szIP IsNot Nothing) Then
			If m_objCheckThread1 Is Nothing Then
				m_objCheckThread1 = New Thread(AddressOf DoWork1)
				m_objCheckThread1.Start()
			End If
			If m_objCheckThread2 Is Nothing Then
				m_objCheckThread2 = New Thread(AddressOf DoWork2)
				m_objCheckThread2.Start()
			End If
			If m_objCheckThread3 Is Nothing Then
				m_objCheckThread3 = New Thread(AddressOf DoWork3)
				m_objCheckThread3.Start()
			End If
		End If
	End Sub

	Private Sub frmCommsTest_OnCancelPressed(sender As Object, e As EventArgs) Handles Me.OnCancelPressed
		m_bRunning = False
		CloseForm(DialogResult.Cancel)
	End Sub

	''' <summary>
	''' Decodes only the first SSIDLength bytes of the SSID buffer as ASCII.
	''' </summary>
	Private Function GetStringForSSID(ByVal ssid As NativeMethods.Wlan.Dot11Ssid) As String
		Return Encoding.ASCII.GetString(ssid.SSID, 0, CInt(ssid.SSIDLength))
	End Function

	''' <summary>
	''' Starts at BadRoute, so the first reply with any other status produces a log row.
	''' </summary>
	Private m_eLastPingStatus As EposDatabase.NativeMethods.ICMPStatusEnum = EposDatabase.NativeMethods.ICMPStatusEnum.BadRoute
	''' <summary>
	''' Starts False, so an initial failed connect is not logged but the first success is.
	''' </summary>
	Private m_bLastConnectStat As Boolean
	Private Sub DoWork1()
		While m_bRunning
			If (m_szIP IsNot Nothing) Then
				Title = "Check IP : " & m_szIP & " " & DateTime.Now
				Dim Reply = m_objPing.PingIP(m_szIP, 2000, 32, 32)
				' Only status changes are logged; the latency label is still refreshed on every
				' pass.
				If (m_eLastPingStatus <> Reply.Status) Then
					If (Reply.Status = 0) Then
						SetLED(Led1, True)
						AddListBoxItemServer("Ping", "Success")
					Else
						SetLED(Led1, False)
						AddListBoxItemServer("Ping", "Failed Status: " & Reply.Status)
					End If
					m_eLastPingStatus = Reply.Status
				End If

				SetText(lblPingMs, Reply.RoundTripTime & "ms")
			End If
			Threading.Thread.Sleep(1000)
		End While
	End Sub
	Private Sub DoWork2()
		While (m_bRunning)
			' Updates only the router LED and label; gateway results never add log rows.
			Dim Reply = m_objPing.PingIP(gblOptions.cThisECR.GateWayAddress, 2000, 32, 32)

			If Reply.Status = 0 Then
				SetLED(ledRouterPing, True)
			Else
				SetLED(ledRouterPing, False)
			End If

			SetText(lblRouterPingms, Reply.RoundTripTime & "ms")
			Threading.Thread.Sleep(1000)
		End While
	End Sub
	Private Sub DoWork3()

		' One cTCP instance is reused, and it is disconnected after each attempt.
		Dim tcp As New cTCP(False, m_szAppPath, EposDatabase.cLog.eLogType.None)
		While (m_bRunning)
			Dim dtStart = DateTime.Now
			tcp.TimeOutSeconds = 10
			Dim bConnectStat = tcp.Connect(m_iPortNo, m_szIP, 10)
			Dim dtEnd = DateTime.Now

			' Measures the whole Connect call, including a timeout. For example, 0.456 s becomes
			' "Connects In 0.46 Sec" after rounding to two places.
			Dim Difference As TimeSpan = dtEnd - dtStart

			If (m_bLastConnectStat <> bConnectStat) Then
				If (bConnectStat) Then
					SetLED(Led2, True)
					AddListBoxItemServer("Port", "Success")
				Else
					SetLED(Led2, False)
					AddListBoxItemServer("Port", "Failed")
				End If
				m_bLastConnectStat = bConnectStat
			End If

			SetText(lblServerConnectTime, "Connects In " & Math.Round(Difference.TotalSeconds, 2) & " Sec")
			tcp.Disconnect()
			' The 100 ms pause makes connect attempts far more frequent than the one-second ping
			' loops.
			Threading.Thread.Sleep(100)
		End While
	End Sub
End Class
