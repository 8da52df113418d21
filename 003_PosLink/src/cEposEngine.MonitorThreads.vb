' Runs the engine's background monitoring loops. WIFIMonitorThread and GetUDPPump loop while
' m_bRunning is True, and SyncTimeThread and BattMonitorThread loop on their own flags; most of
' them sleep in steps of a second or less between checks of their flag. The WiFi and battery loops
' turn readings into status-bar bitmaps through UpDatePaneBitmap on m_objStatusBarBottom, keeping
' the last shown state in m_eStrength and m_objBattStat so they redraw only on change.
' StartUDPServer starts the UDP and TCP servers on port 11000 and, when the UDP server uses a pump
' queue, one GetUDPPump thread that drains that queue into HandleUDPPacket. BroadCastOnLineNoReply
' announces this terminal over UDP, and YesNoString gives localized yes/no text.
Imports EposDatabase
Imports EposComms

Partial Public Class cEposEngine
	Inherits cEngineBase

    ''' <summary>
    ''' Polls the WLAN interfaces once a second and reduces them to one strength code in
    ''' eNewStrength: a level from StrengthFromDB, -1 when an operational wired adapter exists, 6
    ''' when the master terminal answers a ping, or 0 otherwise. Monitoring is skipped entirely when
    ''' NoSignal.txt exists in the application path, when the OS major version is below 6, or when
    ''' OpenInterFace fails.
    ''' </summary>
    Private Sub WIFIMonitorThread() 'Should be in a thread, only once

		Dim iDBVal As Integer
		Dim eNewStrength As EposDatabase.cUtilities.StrengthType
		Dim bUpdateBitmap As Boolean

		' Forces the first pass to draw a bitmap even when the first strength equals the starting
		' m_eStrength.
		Dim bInitBattMask As Boolean = True
        Dim bCheckWifi As Boolean

		Dim objClient As WlanClient = Nothing
		Dim objInterFace As WlanClient.WlanInterface = Nothing
        ' The last accepted dB reading, carried between passes; it is the fallback when RSSIResult
        ' reports an error and the reference for the small-drop filter below.
        Dim iCheckDBVal As Integer = 0
        ' The adapter name from the previous pass, compared with szCurrentAdapter to log adapter
        ' changes.
        Dim szCheckCurrentAdapter As String = String.Empty
        Dim szCurrentAdapter As String = String.Empty

        bCheckWifi = True
        If EposDatabase.cUtilities.FileExists(gblOptions.szAppPath & "NoSignal.txt") = True Then bCheckWifi = False

        'Win 7+ Only For WIFI
        If bCheckWifi AndAlso Environment.OSVersion.Version.Major >= 6 Then
            objClient = New WlanClient
            If objClient.OpenInterFace = True Then
                Try
                    Do While m_bRunning = True
						Dim iNumberOfInterfaces As Integer = 0
						Dim iNumberOfInterfacesConnected As Integer = 0
						Dim objInterfaces As WlanClient.cGetInterfacesResult = objClient.GetInterfaces
						If objInterfaces.m_bError = False Then
							' Reset on each pass, so an adapter that disappears shows up as a
							' change to an empty name.
							szCurrentAdapter = String.Empty 'Set before checking interfaces

							If objClient.InterfaceArray Is Nothing = False Then
								If objClient.InterfaceArray.Length > 0 Then
                                    ' iDBVal is overwritten for each interface, so with several
                                    ' interfaces the last one in InterfaceArray decides the
                                    ' reading, and szCurrentAdapter holds the last connected
                                    ' interface that gave a good result.
                                    For Each objInterFace In objClient.InterfaceArray
                                        If objInterFace Is Nothing = False Then
											iNumberOfInterfaces += 1
											If objInterFace.InterfaceState = NativeMethods.Wlan.WlanInterfaceState.Connected Then
												Dim objRes As WlanClient.WlanInterface.cResult = objInterFace.RSSIResult 'Added to return previous good value if any error
												' On an error the previous good value iCheckDBVal is
												' kept instead of dropping to zero.
												If objRes.m_szError.Length > 0 Then
													cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "Interface Error: " & objRes.m_szError)
													iDBVal = iCheckDBVal
                                                Else
                                                    iDBVal = objRes.m_iResult
                                                    szCurrentAdapter = objInterFace.InterfaceName
                                                    ' Worked example: a previous reading of 7 and a new
                                                    ' 0 give iDiff 7, which lies between 1 and 9, so 7
                                                    ' is kept and a momentary zero does not flip the
                                                    ' icon; a previous 15 gives iDiff 15, and the 0 is
                                                    ' accepted.
                                                    If iCheckDBVal <> iDBVal AndAlso iDBVal = 0 Then
														'Slight change in some drivers, wifi = 0 with short delay.
                                                        Dim iDiff As Integer = iCheckDBVal - iDBVal
														If iDiff > 0 AndAlso iDiff < 10 Then
															cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, objInterFace.InterfaceName & " DB Movement: " & iDiff & " Old: " & iCheckDBVal & " New: " & iDBVal)
                                                            iDBVal = iCheckDBVal
                                                        End If
                                                    End If
                                                End If
                                                iNumberOfInterfacesConnected += 1
                                            Else
                                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "Interface Not Connected: " & objInterFace.InterfaceState & " Name: " & objInterFace.InterfaceName)
                                                iDBVal = 0
                                            End If
                                            'If With An Access Point And A Machine That Supports It
                                            If cGlobalOptions.GetOption.WIFIManagementType = cOptionsRec.eWIFIManagementSystem.eSignalChecker Then
                                                If cTracking.CheckBestAccessPoint(objInterFace) = True Then
                                                    If objInterFace.InterfaceState = NativeMethods.Wlan.WlanInterfaceState.Connected Then
                                                        iDBVal = objInterFace.RSSI
                                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, objInterFace.InterfaceName & " Got RSSI: " & iDBVal)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

									' No connected interface was found on this pass, so the
									' reading is zero.
									If iNumberOfInterfacesConnected = 0 Then
										cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "Interface But Not Connected")
										iDBVal = 0
									End If
                                Else
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "InterfaceArray Zero")
                                    iDBVal = 0
                                End If
                                ' Reached when no non-null interface was counted, which includes
                                ' an empty InterfaceArray; a single-entry array still gets the
                                ' access-point check, and any other length leaves the reading at
                                ' zero.
                                If iNumberOfInterfaces = 0 Then

                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "WifiMonitor No Connected Count")

                                    'If it goes bad immediately after first init, leave as low
                                    eNewStrength = 0
									If objClient.InterfaceArray.Length = 1 Then
                                        objInterFace = objClient.InterfaceArray(0)
                                        If cGlobalOptions.GetOption.WIFIManagementType = cOptionsRec.eWIFIManagementSystem.eSignalChecker Then
                                            If cTracking.CheckBestAccessPoint(objInterFace) = True Then
                                                If objInterFace.InterfaceState = NativeMethods.Wlan.WlanInterfaceState.Connected Then
                                                    iDBVal = objInterFace.RSSI
                                                End If
                                            End If
                                        End If
                                    Else
                                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "WifiMonitor Has More Interfaces")
										iDBVal = 0
                                    End If
                                End If
								Else
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "WifiMonitor No Interface Array")
                                    iDBVal = 0
                                End If
                            Else
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "WifiMonitor Failed To Get Interfaces: " & objInterfaces.m_szError)
                                iDBVal = 0
                            End If

                            ' Remembers this pass's reading for the error fallback and the
                            ' small-drop filter on the next pass.
                            If iDBVal <> iCheckDBVal Then
                                iCheckDBVal = iDBVal
                            End If

                            'Changed Adapters
                            If szCurrentAdapter <> szCheckCurrentAdapter Then
                                If szCheckCurrentAdapter <> String.Empty Then
                                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "WifiMonitor Adapter Change From: " & szCheckCurrentAdapter & " To : " & szCurrentAdapter)
                                End If
                                szCheckCurrentAdapter = szCurrentAdapter
                            End If


                            ' A failure in StrengthFromDB is logged at Live severity and treated
                            ' as no signal, so the loop keeps running.
                            Try
                                eNewStrength = EposDatabase.cUtilities.StrengthFromDB(iDBVal)
                            Catch ex As Exception
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "WifiMonitor Ex: " & ex.Message, cLog.SeverityLevel.Live)
                                eNewStrength = 0
                            End Try

                            'If no wifi then it must be ethernet or something else
                            'so dont do any further checks
                            If eNewStrength = 0 AndAlso iNumberOfInterfaces > 0 Then
                                Dim objIPInfo As New EposDatabase.AdapterInfo.IPInfo
                                If objIPInfo.GetInterfaceInfo(gblOptions.szAppPath, cLog.eLogType.MonitorAndLiveLog) = True Then
                                    Dim arrInters As ArrayList = objIPInfo.GetInterfaces
                                    For Each objInter As AdapterInfo.IPInfo.cInterfaceInfoRec In arrInters
                                        If objInter.WireLess = False AndAlso objInter.OperationalStatus = AdapterInfo.IPInfo.cInterfaceInfoRec.eOperationalStatus.Operational Then
                                            eNewStrength = -1
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            'If no wifi, try a ping to server
                            If eNewStrength = 0 Then
                                Dim objPing As New cPingUtil
                                If objPing.PingIP(cTracking.MasterTerminal.IPAddress, 2000, 32, 32).Status = EposDatabase.NativeMethods.ICMPStatusEnum.Success Then
                                    eNewStrength = 6
                                End If
                            End If

                            bUpdateBitmap = False

                            ' Redraws only when the code differs from the one last shown, so the
                            ' status bar is not repainted every second.
                            If m_eStrength <> eNewStrength Then
                                cLog.Log(gblOptions.szAppPath, cLog.eLogType.Monitor, "Wifi Signal Changed From: " & m_eStrength & " To: " & eNewStrength & " Interfaces: " & iNumberOfInterfacesConnected & " Adapter: " & szCurrentAdapter)
                                bUpdateBitmap = True
                            End If

                            If bInitBattMask = True Then
                                bUpdateBitmap = True
                                bInitBattMask = False
                            End If

                            'Dont have to check constantly, per sec would do
							If bUpdateBitmap = True Then
								m_eStrength = eNewStrength
								' Codes 6 down to 3 use bitmaps 5 down to 2, -1 (wired) uses
								' bitmap 1, and every other value, including 0, 1 and 2, uses
								' bitmap 0 with the True flag that the other cases leave False.
								Select Case eNewStrength
                                    Case 6
                                        UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eWIFI, m_arrWiFiBitmaps(5), False, m_objStatusBarBottom)

                                    Case 5
                                        UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eWIFI, m_arrWiFiBitmaps(4), False, m_objStatusBarBottom)

                                    Case 4
                                        UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eWIFI, m_arrWiFiBitmaps(3), False, m_objStatusBarBottom)

                                    Case 3
                                        UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eWIFI, m_arrWiFiBitmaps(2), False, m_objStatusBarBottom)

                                    Case -1
                                        UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eWIFI, m_arrWiFiBitmaps(1), False, m_objStatusBarBottom)

                                    Case Else
                                        UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eWIFI, m_arrWiFiBitmaps(0), True, m_objStatusBarBottom)

                                End Select

                            End If
                        ' The sleep happens on every pass, including after an interface error, so
                        ' the loop polls at most about once a second.
                        Threading.Thread.Sleep(1000) '1 second Wait Seems Ok
                    Loop

                Catch ex As Exception
                    ' Any exception leaves the Do loop for good; monitoring stops for the rest of
                    ' the run, and only the WLAN handle is released below.
                    cEngineBase.DoAssert(ex)
                End Try
                ' Runs after a normal exit (m_bRunning False) and after an exception, so the
                ' handle from OpenInterFace is closed either way.
                If objClient Is Nothing = False Then
                    objClient.CloseInterFace()
                    objClient = Nothing
                End If
            End If
        End If
    End Sub


	''' <summary>
	''' Every iBusDateTimeCheckMins minutes, and only while the SyncWithTimeServer flag is set and
	''' the time-server interface has a URL, calls SyncTime(False); a success waits 60 minutes
	''' before the next attempt and a failure retries after 2. Between checks it sleeps in
	''' one-second steps, so clearing m_bSyncTimeThreadRunning ends it within about five seconds.
	''' </summary>
	Private Sub SyncTimeThread()

		' Used both as the count of one-second sleeps between due checks and as the five-minute
		' wait when syncing is not possible.
		Const CHECK_SECONDS As Integer = 5
		Dim iBusDateTimeCheckMins As Integer = 60 'Check Every Hour

		' Seeding the due time with the current time starts the schedule when the thread starts.
		m_dtNextSyncTimeDue = Date.Now
		Dim objTimeServer As cInterfaces.cTimeServerInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTimeServer)

		Try
			cLog.Log(gblOptions.szAppPath, cLog.eLogType.InterserverCommunications, "SyncTimeThread Start")
			Do While m_bSyncTimeThreadRunning = True

				If TimerMinutesNowDue(m_dtNextSyncTimeDue, iBusDateTimeCheckMins) = True Then

					'Every Hour Check To Sync
					If objTimeServer Is Nothing = False Then
						If objTimeServer.URL.Length > 0 Then
							If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SyncWithTimeServer) = True Then
								' The running flag is checked again so that a stop request made
								' while waiting does not start a new sync.
								If m_bSyncTimeThreadRunning = True Then
									If SyncTime(False) = True Then
                                        iBusDateTimeCheckMins = 60
                                    Else
                                        iBusDateTimeCheckMins = 2
                                    End If
								End If
							Else
								iBusDateTimeCheckMins = CHECK_SECONDS
							End If
						Else
							iBusDateTimeCheckMins = CHECK_SECONDS
						End If
					Else
						iBusDateTimeCheckMins = CHECK_SECONDS
					End If
					' A failed sync schedules the next attempt two minutes from now, and a
					' successful one sixty minutes from now.
					m_dtNextSyncTimeDue = Date.Now.AddMinutes(iBusDateTimeCheckMins)
				Else
					'Sleep For x Seconds Only
					For i As Integer = 1 To CHECK_SECONDS
						If m_bSyncTimeThreadRunning = True Then
							Threading.Thread.Sleep(1000)
						Else
							cLog.Log(gblOptions.szAppPath, cLog.eLogType.InterserverCommunications, "Out SyncTimeThread")
							' Exit Do leaves the outer loop directly, ending the thread without
							' another due check. Any exception also ends the method, without
							' logging.
							Exit Do
						End If
					Next
				End If

			Loop
		Catch ex As Exception
		End Try

	End Sub


	''' <summary>
	''' Each pass keeps the app running with the screen off, reads the power status and redraws the
	''' battery pane only when the percentage changes; when GetBitValue reports bit 4 of BatteryFlag
	''' set, it instead cycles five bitmaps over about five seconds. A pass without that bit sleeps
	''' in five one-second steps, so a stop request is seen within about a second.
	''' </summary>
	Private Sub BattMonitorThread()


		Dim bInitDone As Boolean = False
        Dim bUnbeatableFlag As Boolean = False

        Try
            Do While m_bBattMonitorThreadRunning = True

                'Make sure screen doesnt blank out

				NativeMethods.KeepAppRunningWhenOff(True)
                Dim objBattStat As NativeMethods.SYSTEM_POWER_STATUS_EX
                objBattStat = NativeMethods.GetBatteryLeftPercentage

                ' While this bit is set the stored percentage is forced to 0, so the first reading
                ' after it clears differs and redraws the pane, unless that reading is itself 0.
                If EposDatabase.cUtilities.GetBitValue(CInt(objBattStat.BatteryFlag), 4) = True Then
                    bUnbeatableFlag = True
                    m_objBattStat.BatteryLifePercent = 0
                Else
                    bUnbeatableFlag = False
                    ' Only a changed percentage is processed; an unchanged reading skips the beep,
                    ' the redraw and the warning.
                    If objBattStat.BatteryLifePercent <> m_objBattStat.BatteryLifePercent Then
                        m_objBattStat = objBattStat

                        ' The checks below run from the lowest threshold upward and each sets
                        ' bInitDone, so at most one bitmap is drawn; for example, 15% fails the 10
                        ' check, matches 20 and shows m_objBattery1 with the True flag.
                        bInitDone = False
                        ' DoErrorBeep(2) is called on every change of percentage at 5% or below.
                        If m_objBattStat.BatteryLifePercent <= 5 Then
                            CustomControl.Sounds.DoErrorBeep(2)
                        End If

                        'Dont draw full every second
                        If bInitDone = False AndAlso m_objBattStat.BatteryLifePercent <= 10 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery0, True, m_objStatusBarBottom)
                            bInitDone = True
                        End If

                        If bInitDone = False AndAlso m_objBattStat.BatteryLifePercent <= 20 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery1, True, m_objStatusBarBottom)
                            bInitDone = True
                        End If

                        If bInitDone = False AndAlso m_objBattStat.BatteryLifePercent <= 40 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery2, False, m_objStatusBarBottom)
                            bInitDone = True
                            ' A reading above 20% re-arms the low-battery warning, so it can show
                            ' again on a later drop.
                            m_bBatteryWarningShown = False
                        End If

                        If bInitDone = False AndAlso m_objBattStat.BatteryLifePercent <= 60 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery3, False, m_objStatusBarBottom)
                            bInitDone = True
                            m_bBatteryWarningShown = False
                        End If

                        If bInitDone = False AndAlso m_objBattStat.BatteryLifePercent <= 80 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery4, False, m_objStatusBarBottom)
                            bInitDone = True
                            m_bBatteryWarningShown = False
                        End If

                        If bInitDone = False AndAlso m_objBattStat.BatteryLifePercent <= 100 Then
                            UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery5, False, m_objStatusBarBottom)
                            bInitDone = True
                            m_bBatteryWarningShown = False
                        End If

                        If m_bBattMonitorThreadRunning = True Then
                            ' The warning shows once per drop to 20% or below;
                            ' m_bBatteryWarningShown stays True until a reading above 20% clears
                            ' it.
                            If m_objBattStat.BatteryLifePercent <= 20 AndAlso m_bBatteryWarningShown = False Then
                                m_bBatteryWarningShown = True
                                SafeShowMsgBox("Warning", "Battery Is At " & m_objBattStat.BatteryLifePercent & "%", 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                            End If
                        End If

                    End If

                End If

                If bUnbeatableFlag = True Then
                    'If Battery charging flag is set, Then do a charging animation
                    If m_bBattMonitorThreadRunning = True Then
                        ' Steps through m_objBattery1 to m_objBattery5 one second apart, leaving
                        ' early if the thread is stopped.
                        For i As Integer = 0 To 4
                            Select Case i
                                Case 0
                                    UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery1, False, m_objStatusBarBottom)
                                Case 1
                                    UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery2, False, m_objStatusBarBottom)
                                Case 2
                                    UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery3, False, m_objStatusBarBottom)
                                Case 3
                                    UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery4, False, m_objStatusBarBottom)
                                Case 4
                                    UpDatePaneBitmap(CustomControl.StatusBarControl.eStatusTypes.eBattery, m_objBattery5, False, m_objStatusBarBottom)
                            End Select
                            If m_bBattMonitorThreadRunning = False Then Exit For
                            Threading.Thread.Sleep(1000) '1 second timer is fine
                        Next
                    End If
                Else
                    ' Five one-second sleeps give roughly a five-second polling interval, and Exit
                    ' Do ends the thread as soon as the flag is cleared.
                    For i As Integer = 1 To 5
                        If m_bBattMonitorThreadRunning = True Then
                            Threading.Thread.Sleep(1000) '1 second timer is fine
                        Else
                            Exit Do
                        End If
                    Next
                End If
            Loop

        Catch te As Threading.ThreadAbortException

        Catch ex As Exception
            ' Other exceptions are asserted and end the monitor, while a ThreadAbortException is
            ' swallowed silently above.
            cEngineBase.DoAssert(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Starts m_UDPServer and m_TCPServer on port 11000 when each exists, and objThreadPriority
    ''' applies only to the pump thread. The pump thread is created only when the UDP server uses
    ''' its pump queue and no thread was made earlier, so repeated calls start at most one.
    ''' </summary>
    Public Sub StartUDPServer(ByVal objThisEcr As cECRRec, ByVal objThreadPriority As Threading.ThreadPriority)
        If m_UDPServer Is Nothing = False Then
            m_UDPServer.StartServer(gblOptions.szAppPath, 11000, objThisEcr, True)

            If m_UDPServer.UsePumpQue = True Then
                If m_UDPMessages Is Nothing Then 'This default 50 messages then overload which is why set to debug
                    ' GetUDPPump runs until m_bRunning is False, handing queued packets to
                    ' HandleUDPPacket on its own thread.
                    m_UDPMessages = New Threading.Thread(AddressOf Me.GetUDPPump)
                    m_UDPMessages.Name = "StartUDPServer"
                    m_UDPMessages.Priority = objThreadPriority

                    Try
                        m_UDPMessages.Start()
                    Catch ex As Exception
                        ' A start failure is reported in a localized message box, and the server
                        ' stays started without a pump; m_UDPMessages stays set, so later calls do
                        ' not create another thread.
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start UDPMessages Thread") & ControlChars.NewLine & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End Try
                End If
            End If
        End If

		If m_TCPServer Is Nothing = False Then
			m_TCPServer.StartServer(11000, gblOptions.szAppPath, True, 255, 0, cSimpleTCPServer.eEncodingMethod.eASCII)
		End If

	End Sub

	''' <summary>
	''' Takes one item per pass from the UDP pump queue and passes its received data, its endpoint
	''' and the current transaction to HandleUDPPacket. It sleeps 500 ms only when the queue is
	''' empty, so queued items are handled back to back.
	''' </summary>
	Private Sub GetUDPPump()
		'Seperate Thrd from Sync Call

		While m_bRunning = True

			If m_UDPServer Is Nothing = False Then
				Dim objItemToPump As cUDPServer.cPumpQueItem = m_UDPServer.GetNextPumpQueItem
				If objItemToPump Is Nothing = False Then
					If objItemToPump.m_objUDPSession Is Nothing = False Then

						' A failing packet is asserted and dropped, so one bad message does not
						' stop the pump.
						Try
							HandleUDPPacket(gblOptions.objCurrentTransaction, objItemToPump.m_objUDPSession.m_DataRecieved, objItemToPump.m_objEndPoint)
						Catch ex As Exception
							cEngineBase.DoAssert(ex)
						End Try
					End If
				End If

				'No Pump Messages to Check
				If m_UDPServer.PumpQueLength < 1 AndAlso m_bRunning = True Then System.Threading.Thread.Sleep(500)

			Else
				'False, list not exist so sleep
				If m_bRunning = True Then System.Threading.Thread.Sleep(1000)
			End If

		End While
	End Sub
	''' <summary>
	''' Registers this terminal with SetThisTerminalInIRC, then runs a one-off BroadcastIPAddress
	''' job through a cUDPSender on ports 11000 and 12000, passing the ResendTerminalBroadcast flag,
	''' and returns the result of RunJob.
	''' </summary>
	Public Function BroadCastOnLineNoReply() As Boolean

		SetThisTerminalInIRC()

		Dim objUDPSender As New cUDPSender(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.BroadcastIPAddress, String.Empty, gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ResendTerminalBroadcast), 11000, 12000)
		' Replies arriving during RunJob go to m_UDPServer_DataRecieved; the handler is attached
		' only for the job and removed after the socket is closed.
		AddHandler objUDPSender.DataRecieved, AddressOf m_UDPServer_DataRecieved
		Dim bRes As Boolean = objUDPSender.RunJob(Nothing)
		objUDPSender.CloseSocket()
		If objUDPSender Is Nothing = False Then
			RemoveHandler objUDPSender.DataRecieved, AddressOf m_UDPServer_DataRecieved
			objUDPSender = Nothing
		End If

        Return bRes

    End Function

    ''' <summary>
    ''' Returns the localized text for Yes or No through cUsrTxt.Txt.
    ''' </summary>
    Private Function YesNoString(ByVal bVal As Boolean) As String
        If bVal = True Then
            Return cUsrTxt.Txt("Yes")
        Else
            Return cUsrTxt.Txt("No")
        End If
    End Function


End Class
