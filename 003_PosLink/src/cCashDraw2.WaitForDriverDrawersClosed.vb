Imports System.Threading
Imports EposDatabase

Partial Public Class cCashDraw2

#Region "Class Members"

#End Region

#Region "Functions"

  ''' <summary>
  ''' Polls the Datavan C615 inputs for drawers 1 and 2 until both read closed, the deadline passes
  ''' or the wait is cancelled. It then releases the driver, raises an event and empties the Datavan
  ''' table.
  ''' </summary>
  Private Sub WaitForDatavanIODrawersClosed()
    'Waits for the drawers to close

    Dim objExternalDevicesRec As EposDatabase.cExternalDevicesRec
    Dim bIs64BitOperatingSystem As Boolean = NativeMethods.Is64BitOperatingSystem
    Dim bDrawerCloseWait(3) As Boolean
    Dim bWaitForCashDrawer As Boolean = False
    Dim bDrawerCloseWaitForced As Boolean = False
    Dim nInputs(3) As Integer

    Dim iLocalCashDrawerTimeOut As Integer
    Dim dtWarning As Date
    Dim bDrawer1Closed As Boolean = False
    Dim bDrawer2Closed As Boolean = False
    Dim bDrawer3Closed As Boolean = False

    Dim iCurrentlyCashDrawerDisconnectCounter As Integer = 0

    'Allow this to force a cash event 
    Dim bCashEventForced As Boolean = False
    Dim bThreadingSound As Boolean

    Dim iDLLRet As Short = 0

    'Turn on the drawers that are used by the DLL 
    Dim enumerator As IDictionaryEnumerator
    Dim entry As DictionaryEntry

    'Work out the drawer alarm timeout that is in addition to the warning
    iLocalCashDrawerTimeOut = Me.DrawerAlarmTime + Me.DrawerAlarmTimeOut
    ' The deadline is the warning time plus the alarm timeout, in seconds from now. For example,
    ' DrawerAlarmTime 30 and DrawerAlarmTimeOut 15 put the deadline 45 seconds after the wait
    ' starts.
    dtWarning = Date.Now.AddSeconds(iLocalCashDrawerTimeOut)

    'Set the DeviceStatus To Chose Ports
    bDrawer1Closed = False
    bDrawer2Closed = False
    bDrawer3Closed = False
    Me.TimeoutEventRaised = False

    ' Only CashDrawer1 and CashDrawer2 records are acted on. Drawer 3 is never polled, so
    ' bDrawer3Closed keeps its initial False in every event this routine raises.
    enumerator = m_collDatavanDLLDrawersFired.GetEnumerator()
    While (enumerator.MoveNext())
      entry = enumerator.Current
      objExternalDevicesRec = CType(entry.Value, EposDatabase.cExternalDevicesRec)
      Select Case objExternalDevicesRec.m_eDeviceType
        Case cExternalDevicesRec.eDeviceType.CashDrawer1
          bDrawerCloseWait(1) = True
          nInputs(1) = objExternalDevicesRec.m_iCDPort
          bWaitForCashDrawer = True
        Case cExternalDevicesRec.eDeviceType.CashDrawer2
          bDrawerCloseWait(2) = True
          nInputs(2) = objExternalDevicesRec.m_iCDPort
          bWaitForCashDrawer = True
      End Select
    End While

    'Init the drawer driver
    If bWaitForCashDrawer = True Then
      ' The native entry points are chosen by OS bitness. A failed init is logged and becomes -1,
      ' so no polling happens.
      If bIs64BitOperatingSystem = False Then
        Try
          iDLLRet = NativeMethods.Win32.InitG516Drawer
        Catch ex As Exception
          cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO Init EX: " & ex.Message, cLog.SeverityLevel.Information)
          iDLLRet = -1
        End Try
      Else
        Try
          iDLLRet = NativeMethods.Win64.InitG516Drawer
        Catch ex As Exception
          cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO Init EX: " & ex.Message, cLog.SeverityLevel.Information)
          iDLLRet = -1
        End Try
      End If
    End If

    ' Init reports success as 0, while the status reads below report success as 1. If no drawer
    ' was registered, no init call is made and iDLLRet stays 0, but the loop is skipped because
    ' bWaitForCashDrawer is False.
    If iDLLRet = 0 Then
      'Init OK - we can use the drawer driver
      cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO Init OK", cLog.SeverityLevel.Information)

      While bWaitForCashDrawer
        'Assume that the drawer is closed - until we find a drawer that is not closed...
        bWaitForCashDrawer = False
        Dim bCDStatus As Boolean = False

        'Drawer 1
        If bDrawerCloseWait(1) Then
          ' nInputs holds the configured m_iCDPort. A value of 1 or 2 picks which C615 input is
          ' read, and 0 or less means not wired. Any other value reads as -1 and the drawer counts
          ' as closed.
          If nInputs(1) > 0 Then
            'Connected to an input 
            If bDrawer1Closed = False Then
              If bIs64BitOperatingSystem Then
                Try
                  Select Case nInputs(1)
                    Case 1
                      iDLLRet = NativeMethods.Win64.GetC615CD_CashDrawer1(bCDStatus)
                      cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO GetC615CD_CashDrawer1 iDLLRet=" & CType(iDLLRet, String) & " bCDStatus = " & CType(bCDStatus, String), cLog.SeverityLevel.Information)
                    Case 2
                      iDLLRet = NativeMethods.Win64.GetC615CD_CashDrawer2(bCDStatus)
                      cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO GetC615CD_CashDrawer2 iDLLRet=" & CType(iDLLRet, String) & " bCDStatus = " & CType(bCDStatus, String), cLog.SeverityLevel.Information)
                    Case Else
                      iDLLRet = -1
                  End Select
                Catch ex As Exception
                  iDLLRet = -1
                End Try
              Else
                Try
                  Select Case nInputs(1)
                    Case 1
                      iDLLRet = NativeMethods.Win32.GetC615CD_CashDrawer1(bCDStatus)
                      cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO GetC615CD_CashDrawer1 iDLLRet=" & CType(iDLLRet, String) & " bCDStatus = " & CType(bCDStatus, String), cLog.SeverityLevel.Information)
                    Case 2
                      iDLLRet = NativeMethods.Win32.GetC615CD_CashDrawer2(bCDStatus)
                      cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO GetC615CD_CashDrawer2 iDLLRet=" & CType(iDLLRet, String) & " bCDStatus = " & CType(bCDStatus, String), cLog.SeverityLevel.Information)
                    Case Else
                      iDLLRet = -1
                  End Select
                Catch ex As Exception
                  iDLLRet = -1
                End Try
              End If
              ' bCDStatus True means closed. Any result other than 1, including an exception, also
              ' counts as closed, so a failed read cannot keep the wait going.
              If iDLLRet = 1 Then
                'Read OK 
                bWaitForCashDrawer = True
                bDrawer1Closed = bCDStatus
              Else
                bDrawer1Closed = True
              End If
            End If
          Else
            'Not connected to anything 
            bDrawer1Closed = True
          End If
        Else
          bDrawer1Closed = True
        End If

        'Drawer 2
        If bDrawerCloseWait(2) Then
          If nInputs(2) > 0 Then
            'Connected to an input 
            If bDrawer2Closed = False Then
              If bIs64BitOperatingSystem Then
                Try
                  Select Case nInputs(2)
                    Case 1
                      iDLLRet = NativeMethods.Win64.GetC615CD_CashDrawer1(bCDStatus)
                    Case 2
                      iDLLRet = NativeMethods.Win64.GetC615CD_CashDrawer2(bCDStatus)
                    Case Else
                      iDLLRet = -1
                  End Select
                Catch ex As Exception
                  iDLLRet = -1
                End Try
              Else
                Try
                  Select Case nInputs(2)
                    Case 1
                      iDLLRet = NativeMethods.Win32.GetC615CD_CashDrawer1(bCDStatus)
                    Case 2
                      iDLLRet = NativeMethods.Win32.GetC615CD_CashDrawer2(bCDStatus)
                    Case Else
                      iDLLRet = -1
                  End Select
                Catch ex As Exception
                  iDLLRet = -1
                End Try
              End If
              If iDLLRet = 1 Then
                'Read OK 
                bWaitForCashDrawer = True
                bDrawer2Closed = bCDStatus
              Else
                bDrawer2Closed = True
              End If
            End If
          Else
            'Not connected to anything 
            bDrawer2Closed = True
          End If
        Else
          bDrawer2Closed = True
        End If

        If (bDrawer1Closed And bDrawer2Closed) Then
          cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO We Are Closed", cLog.SeverityLevel.Information)
          bDrawerCloseWaitForced = True
          bWaitForCashDrawer = False
        Else
          'Drawer is not closed - wait for a drawer timeout
          If iCurrentlyCashDrawerDisconnectCounter = Integer.MaxValue Then
            iCurrentlyCashDrawerDisconnectCounter = 0
          End If
          iCurrentlyCashDrawerDisconnectCounter += 1

          ' With IgnoreTimeout set, passing the deadline raises OnTimeout once (TimeoutEventRaised
          ' stops repeats) and the wait carries on. Otherwise the loop ends at the deadline. Both
          ' paths need DrawerAlarmTimeOut above zero, so with zero there is no deadline at all.
          If Me.IgnoreTimeout Then
            If Not Me.TimeoutEventRaised Then
              If Date.Compare(Date.Now, dtWarning) > 0 Then
                If Me.DrawerAlarmTimeOut > 0 Then
                  RaiseEvent OnTimeout(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
                  Me.TimeoutEventRaised = True
                End If
              End If
            End If
          Else
            If Me.DrawerAlarmTimeOut > 0 AndAlso Date.Compare(Date.Now, dtWarning) > 0 Then
              'Boomsday - Got to die at some point - we are now over the warning...
              bDrawerCloseWaitForced = False
              bWaitForCashDrawer = False
              Exit While
            End If
          End If
          ' The counter and these flags live outside the loop, so any state they hold carries from
          ' one pass to the next. CheckAlarm is reached only on passes where a drawer is still
          ' open and the wait has not ended at the deadline.
          CheckAlarm(iCurrentlyCashDrawerDisconnectCounter, bCashEventForced, bThreadingSound)
        End If

        'Allow for the cancellation of the drawer timeout
        If (m_bCancelWait) Then
          cLog.Log(Me.m_szAppPath, cLog.eLogType.Hardware, "WaitForDatavanIO Cancel Wait", cLog.SeverityLevel.Information)
          Exit While
        End If
      End While
    End If

    'Release the drawer driver
    If bIs64BitOperatingSystem = False Then
      Try
        NativeMethods.Win32.ReleaseG516Drawer()
      Catch ex As Exception
      End Try
    Else
      Try
        NativeMethods.Win64.ReleaseG516Drawer()
      Catch ex As Exception
      End Try
    End If

    If bDrawerCloseWaitForced = True Then
      'A close event has been generated
      '---------------------------------------------------------------------
      RaiseEvent OnCashDrawClosed(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
    Else
      '---------------------------------------------------------------------
      RaiseEvent OnCashDrawAlarmTimeOut(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
    End If

    'Wipe the collection
    m_collDatavanDLLDrawersFired.Clear()

  End Sub

  ''' <summary>
  ''' Polls drawers 1 and 2 through the WS6 comms object, which is always closed and released on the
  ''' way out.
  ''' </summary>
  Private Sub WaitForMicrosWS6DrawersClosed()

    'Waits for the drawers to close

    Dim objExternalDevicesRec As EposDatabase.cExternalDevicesRec
    Dim bDrawerCloseWait(3) As Boolean
    Dim bWaitForCashDrawer As Boolean = False


    Dim iLocalCashDrawerTimeOut As Integer
    Dim dtWarning As Date
    ' Unlike the Datavan routine, drawers start as closed, so an unlisted or never-read drawer
    ' reports closed.
    Dim bDrawer1Closed As Boolean = True
    Dim bDrawer2Closed As Boolean = True
    Dim bDrawer3Closed As Boolean = True
    Dim iCurrentlyCashDrawerDisconnectCounter As Integer
    Dim bCashEventForced As Boolean
    Dim bThreadingSound As Boolean

    'Turn on the drawers that are used by the DLL 
    Dim enumerator As IDictionaryEnumerator
    Dim entry As DictionaryEntry

    'Work out the drawer alarm timeout that is in addition to the warning
    iLocalCashDrawerTimeOut = Me.DrawerAlarmTime + Me.DrawerAlarmTimeOut
    dtWarning = Date.Now.AddSeconds(iLocalCashDrawerTimeOut)

    'Set the DeviceStatus To Chose Ports
    Me.TimeoutEventRaised = False

    enumerator = m_collMicrosWS6DrawersFired.GetEnumerator()
    While (enumerator.MoveNext())
      entry = enumerator.Current
      objExternalDevicesRec = CType(entry.Value, EposDatabase.cExternalDevicesRec)
      Select Case objExternalDevicesRec.m_eDeviceType
        Case cExternalDevicesRec.eDeviceType.CashDrawer1
          bDrawerCloseWait(1) = True
          bWaitForCashDrawer = True
        Case cExternalDevicesRec.eDeviceType.CashDrawer2
          bDrawerCloseWait(2) = True
          bWaitForCashDrawer = True
      End Select
    End While

    If bWaitForCashDrawer = True Then
      'We will now cycle until the drawer to which we have asked to wait for is closed or we get an error
      If m_objMicrosComms Is Nothing Then
        'We have not allocated the object as yet 
        m_objMicrosComms = New EposDatabase.cMicrosComms
        m_objMicrosComms.Open(Me.m_szAppPath, False)
      End If

      If Not m_objMicrosComms.PortOpen Then
        bWaitForCashDrawer = False
      End If
    End If

    While bWaitForCashDrawer
      'Assume that the drawer is closed - until we find a drawer that is not closed...
      bWaitForCashDrawer = False

      'Check the drawers (If Required) for a closed status 
      If bDrawerCloseWait(1) Then
        ' Error is handled like Closed. Both stop further polling of this drawer by clearing
        ' bDrawerCloseWait(1). Any other status leaves bDrawer1Closed at its previous value.
        Select Case m_objMicrosComms.DrawerStatus(1)
          Case cMicrosComms.DrawerStatusResult.Closed
            'Drawer is closed 
            bDrawer1Closed = True
            bDrawerCloseWait(1) = False
          Case cMicrosComms.DrawerStatusResult.Error
            'Drawer is closed 
            bDrawer1Closed = True
            bDrawerCloseWait(1) = False
          Case cMicrosComms.DrawerStatusResult.Opened
            'Drawer is not closed (yet) - we need to wait 
            bDrawer1Closed = False
            bWaitForCashDrawer = True
        End Select
      Else
        bDrawer1Closed = True
      End If

      If bDrawerCloseWait(2) Then
        Select Case m_objMicrosComms.DrawerStatus(2)
          Case cMicrosComms.DrawerStatusResult.Closed
            'Drawer is closed 
            bDrawer2Closed = True
            bDrawerCloseWait(2) = False
          Case cMicrosComms.DrawerStatusResult.Error
            'Drawer is closed 
            bDrawer2Closed = True
            bDrawerCloseWait(2) = False
          Case cMicrosComms.DrawerStatusResult.Opened
            'Drawer is not closed (yet) - we need to wait 
            bDrawer2Closed = False
            bWaitForCashDrawer = True
        End Select
      Else
        bDrawer2Closed = True
      End If

      If (bDrawer1Closed And bDrawer2Closed) Then
        bWaitForCashDrawer = False
      Else
        'Drawer is not closed - wait for a drawer timeout
        If iCurrentlyCashDrawerDisconnectCounter = Integer.MaxValue Then
          iCurrentlyCashDrawerDisconnectCounter = 0
        End If
        iCurrentlyCashDrawerDisconnectCounter += 1

        If Me.IgnoreTimeout Then
          If Not Me.TimeoutEventRaised Then
            If Date.Compare(Date.Now, dtWarning) > 0 Then
              If Me.DrawerAlarmTimeOut > 0 Then
                RaiseEvent OnTimeout(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
                Me.TimeoutEventRaised = True
              End If
            End If
          End If
        Else
          If Me.DrawerAlarmTimeOut > 0 AndAlso Date.Compare(Date.Now, dtWarning) > 0 Then
            'Boomsday - Got to die at some point - we are now over the warning...
            bWaitForCashDrawer = False
            Exit While
          End If
        End If
        CheckAlarm(iCurrentlyCashDrawerDisconnectCounter, bCashEventForced, bThreadingSound)

      End If
      'Allow for the cancellation of the drawer timeout
      If (m_bCancelWait) Then
        Exit While
      End If
    End While

    ' The object is closed and released after every wait, so the next wait creates and opens a new
    ' one.
    If m_objMicrosComms IsNot Nothing Then
      m_objMicrosComms.Close()
      m_objMicrosComms = Nothing
    End If

  End Sub

  Private Sub WaitForOtherCashDrawersClosed()

    'Waits for the drawers to close

    Dim bDrawer1Closed As Boolean = True
    Dim bDrawer2Closed As Boolean = True
    Dim bDrawer3Closed As Boolean = True

    Dim iLocalCashDrawerTimeOut As Integer
    Dim dtWarning As Date

    Dim iCurrentlyCashDrawerDisconnectCounter As Integer
    Dim bCashEventForced As Boolean
    Dim bThreadingSound As Boolean

    Dim enumerator As IDictionaryEnumerator
    Dim entry As DictionaryEntry

    Dim objExternalDevicesRec As cExternalDevicesRec

    'Work out the drawer alarm timeout that is in addition to the warning
    iLocalCashDrawerTimeOut = Me.DrawerAlarmTime + Me.DrawerAlarmTimeOut
    dtWarning = Date.Now.AddSeconds(iLocalCashDrawerTimeOut)

    'Set the DeviceStatus To Chose Ports
    Me.TimeoutEventRaised = False

    Dim eCommsMode As cExternalDevicesRec.eCommsMode
    Dim bCheck As Boolean

    enumerator = m_collOtherCashDrawerDLLDrawersFired.GetEnumerator

    While (enumerator.MoveNext())

      entry = enumerator.Current

      Try
        ' A value that is not a device record gives Nothing instead of ending the scan.
        objExternalDevicesRec = CType(entry.Value, EposDatabase.cExternalDevicesRec)

      Catch ex As Exception
        objExternalDevicesRec = Nothing

      End Try

      Try
        ' Keys are comms modes, so the table holds at most one record per mode. A key that cannot
        ' be cast leaves eCommsMode at its default of zero.
        eCommsMode = CType(entry.Key, EposDatabase.cExternalDevicesRec.eCommsMode)

      Catch ex As Exception
        eCommsMode = Nothing

      End Try

      bCheck = False

      Select Case eCommsMode
        Case cExternalDevicesRec.eCommsMode.SAMSUNG_REGISTER_WEB_CASHDRAWER_DLL
          'Currently not used

        Case cExternalDevicesRec.eCommsMode.SAMSUNG_REGISTER_DLL_OTHER_V1
          'Currently not used
          Dim iDLLRet1 As Integer
          Dim iError1 As Integer
          Dim sError1 As String

          If cUtilities.FileExists(m_szAppPath & "i71dll.dll") = False Then
            bCheck = False
          End If

          If bCheck = True Then
            Try
              iDLLRet1 = NativeMethods.Win32.claimCashDrawer()
            Catch ex As Exception
            End Try
          End If

          While bCheck
            iError1 = 0
            sError1 = String.Empty
            Dim iDLLRet2 As Integer
            Try
              'Check Drawer
              iDLLRet2 = NativeMethods.Win32.testCashDrawer(iError1)
            Catch ex As Exception
              iDLLRet2 = 0
            End Try

            If iDLLRet2 > 0 Then
              'Drawer is not closed 
              bCheck = True
              bDrawer1Closed = False
            Else
              bDrawer1Closed = True
            End If
            ' An error code from testCashDrawer overrides an open reading and counts as closed.
            If iError1 > 0 Then
              'We have an error - we need to deal with this one 
              bDrawer1Closed = True
            End If

            If bDrawer1Closed And bDrawer2Closed Then
              bCheck = False
            Else
              'Drawer is not closed - wait for a drawer timeout
              If iCurrentlyCashDrawerDisconnectCounter = Integer.MaxValue Then
                iCurrentlyCashDrawerDisconnectCounter = 0
              End If
              iCurrentlyCashDrawerDisconnectCounter += 1

              If Me.IgnoreTimeout Then
                If Not Me.TimeoutEventRaised Then
                  If Date.Compare(Date.Now, dtWarning) > 0 Then
                    If Me.DrawerAlarmTimeOut > 0 Then
                      RaiseEvent OnTimeout(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
                      Me.TimeoutEventRaised = True
                    End If
                  End If
                End If
              Else
                If Me.DrawerAlarmTimeOut > 0 AndAlso Date.Compare(Date.Now, dtWarning) > 0 Then
                  'Boomsday - Got to die at some point - we are now over the warning...
                  bCheck = False
                  Exit While
                End If
              End If
              CheckAlarm(iCurrentlyCashDrawerDisconnectCounter, bCashEventForced, bThreadingSound)

            End If

            'Allow for the cancellation of the drawer timeout
            If (m_bCancelWait) Then
              Exit While
            End If

          End While

          ' Release is called only when the claim returned a positive value.
          If iDLLRet1 > 0 Then
            Try
              iDLLRet1 = NativeMethods.Win32.releaseCashDrawer()
            Catch ex As Exception
            End Try
          End If

      End Select

    End While

  End Sub

  ''' <summary>
  ''' Polls drawers 1 and 2 through the PT cash drawer DLL by their OPOS port names. It raises
  ''' OnCashDrawClosed or OnCashDrawAlarmTimeOut, then empties the table.
  ''' </summary>
  Private Sub WaitForPTCashDrawerDLLDrawersClosed()

    Dim objExternalDevicesRec As EposDatabase.cExternalDevicesRec
    Dim bIs64BitOperatingSystem As Boolean = NativeMethods.Is64BitOperatingSystem
    Dim bDrawerCloseWait(3) As Boolean
    Dim szDrawerCOMPort(3) As String
    Dim bWaitForCashDrawer As Boolean = False

    Dim iLocalCashDrawerTimeOut As Integer
    Dim dtWarning As Date
    Dim bDrawer1Closed As Boolean = True
    Dim bDrawer2Closed As Boolean = True
    Dim bDrawer3Closed As Boolean = True
    Dim bNoDLL As Boolean = False
    Dim iCurrentlyCashDrawerDisconnectCounter As Integer = 0
    Dim bCashEventForced As Boolean = False
    Dim bThreadingSound As Boolean

    'Turn on the drawers that are used by the DLL 
    Dim enumerator As IDictionaryEnumerator
    Dim entry As DictionaryEntry

    'Work out the drawer alarm timeout that is in addition to the warning
    iLocalCashDrawerTimeOut = Me.DrawerAlarmTime + Me.DrawerAlarmTimeOut
    dtWarning = Date.Now.AddSeconds(iLocalCashDrawerTimeOut)

    'Set the DeviceStatus To Chose Ports
    Me.TimeoutEventRaised = False

    enumerator = m_collPTCashDrawerDLLDrawersFired.GetEnumerator()
    While (enumerator.MoveNext())
      entry = enumerator.Current
      objExternalDevicesRec = CType(entry.Value, EposDatabase.cExternalDevicesRec)
      Select Case objExternalDevicesRec.m_eDeviceType
        Case cExternalDevicesRec.eDeviceType.CashDrawer1
          bDrawerCloseWait(1) = True
          szDrawerCOMPort(1) = objExternalDevicesRec.OPOSPort
          bWaitForCashDrawer = True
        Case cExternalDevicesRec.eDeviceType.CashDrawer2
          bDrawerCloseWait(2) = True
          szDrawerCOMPort(2) = objExternalDevicesRec.OPOSPort
          bWaitForCashDrawer = True
      End Select
    End While

    If bIs64BitOperatingSystem Then
      ' m_szAppPath is joined to the file name with no separator, so it must end with one. If the
      ' DLL for this bitness is missing, nothing is polled and bNoDLL makes the routine raise
      ' OnCashDrawClosed.
      If cUtilities.FileExists(m_szAppPath & "Cash_Drawer_DLL_64.dll") = False Then
        bWaitForCashDrawer = False
        bNoDLL = True
      End If
    Else
      If cUtilities.FileExists(m_szAppPath & "Cash_Drawer_DLL_32.dll") = False Then
        bWaitForCashDrawer = False
        bNoDLL = True
      End If
    End If

    ' Here the flag is not reset at the start of a pass. It clears only when both drawers read
    ' closed or the deadline passes, and a cancel leaves the loop directly.
    While bWaitForCashDrawer
      Dim iDLLRet2 As Integer = 0
      Dim sError1 As String = String.Empty

      If bDrawerCloseWait(1) Then
        If szDrawerCOMPort(1) IsNot Nothing Then
          If szDrawerCOMPort(1).Length > 0 Then

            'Read the drawer status using the OPOSPort

            If bIs64BitOperatingSystem Then
              Try
                ' The port name is passed as a character array. An exception is read as 0, which
                ' means closed.
                iDLLRet2 = NativeMethods.Win64.GetCashStatus(CType(szDrawerCOMPort(1), Char()))
              Catch ex As Exception
                iDLLRet2 = 0
              End Try
            Else
              Try
                iDLLRet2 = NativeMethods.Win32.GetCashStatus(CType(szDrawerCOMPort(1), Char()))
              Catch ex As Exception
                iDLLRet2 = 0
              End Try
            End If

            ' Any positive return means open; zero or less means closed.
            If iDLLRet2 > 0 Then
              'Read the drawer as opened 
              bWaitForCashDrawer = True
              bDrawer1Closed = False
            Else
              '0 returned from the DLL means the drawer is closed
              bDrawer1Closed = True
            End If
          Else
            bDrawer1Closed = True
          End If
        Else
          bDrawer1Closed = True
        End If

      Else
        bDrawer1Closed = True
      End If

      If bDrawerCloseWait(2) Then
        If szDrawerCOMPort(2) IsNot Nothing Then
          If szDrawerCOMPort(2).Length > 0 Then

            If bIs64BitOperatingSystem Then
              Try
                iDLLRet2 = NativeMethods.Win64.GetCashStatus(CType(szDrawerCOMPort(2), Char()))
              Catch ex As Exception
                iDLLRet2 = 0
              End Try
            Else
              Try
                iDLLRet2 = NativeMethods.Win32.GetCashStatus(CType(szDrawerCOMPort(2), Char()))
              Catch ex As Exception
                iDLLRet2 = 0
              End Try
            End If

            If iDLLRet2 > 0 Then
              'Read the drawer as opened 
              bWaitForCashDrawer = True
              bDrawer2Closed = False
            Else
              '0 returned from the DLL means the drawer is closed
              bDrawer2Closed = True
            End If
          Else
            bDrawer2Closed = True
          End If
        Else
          bDrawer2Closed = True
        End If

      Else
        bDrawer2Closed = True
      End If

      If (bDrawer1Closed And bDrawer2Closed) Then
        ' bNoDLL also carries the outcome: True raises OnCashDrawClosed after the loop. A cancel
        ' leaves it unchanged, so with the DLL present a cancelled wait raises
        ' OnCashDrawAlarmTimeOut.
        bNoDLL = True
        bWaitForCashDrawer = False
      Else
        'Drawer is not closed - wait for a drawer timeout
        If iCurrentlyCashDrawerDisconnectCounter = Integer.MaxValue Then
          iCurrentlyCashDrawerDisconnectCounter = 0
        End If
        iCurrentlyCashDrawerDisconnectCounter += 1

        If Me.IgnoreTimeout Then
          If Not Me.TimeoutEventRaised Then
            If Date.Compare(Date.Now, dtWarning) > 0 Then
              If Me.DrawerAlarmTimeOut > 0 Then
                RaiseEvent OnTimeout(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
                Me.TimeoutEventRaised = True
              End If
            End If
          End If
        Else
          If Me.DrawerAlarmTimeOut > 0 AndAlso Date.Compare(Date.Now, dtWarning) > 0 Then
            'Boomsday - Got to die at some point - we are now over the warning...
            bNoDLL = False
            bWaitForCashDrawer = False
            Exit While
          End If
        End If
        CheckAlarm(iCurrentlyCashDrawerDisconnectCounter, bCashEventForced, bThreadingSound)

      End If

      'Allow for the cancellation of the drawer timeout
      If (m_bCancelWait) Then
        Exit While
      End If
    End While


    If bNoDLL Then
      RaiseEvent OnCashDrawClosed(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
    Else
      RaiseEvent OnCashDrawAlarmTimeOut(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
    End If

    'Wipe the collection
    m_collPTCashDrawerDLLDrawersFired.Clear()

  End Sub


  ''' <summary>
  ''' Waits for OPOS drawers 1 and 2 to close. bRet and the three drawer flags carry the results
  ''' back.
  ''' </summary>
  Private Sub DoOPOSCashDrawerProc(ByRef objMainForm As System.Windows.Forms.Form, ByRef bWaitForOposPort() As Boolean, ByRef szOposDeviceNames() As String, _
                                   ByRef bDrawer1Closed As Boolean, ByRef bDrawer2Closed As Boolean, ByRef bDrawer3Closed As Boolean, ByRef bRet As Boolean)
    Dim bNeedUpdate As Boolean = False

    'REENTRANT!
    If objMainForm IsNot Nothing Then
      bNeedUpdate = objMainForm.InvokeRequired
    End If

    ' InvokeRequired is True when the caller is not on the form's thread. The method then
    ' re-enters itself through Invoke so the OPOS work below runs on the form's thread. An
    ' exception from Invoke is discarded and leaves bRet as passed in. With no form given, the
    ' work runs on the calling thread.
    If bNeedUpdate Then
      'This form is running in the thread of the MainForm GUI
      '-----------------------------------------------------
      'Use Invoke
      'REENTRANT!

      Dim DELEGATE_DoOPOSCashDrawerProc As New DelegateDoOPOSCashDrawerProc(AddressOf DoOPOSCashDrawerProc)
      Dim objInvokeArgs() As Object = {objMainForm, bWaitForOposPort, szOposDeviceNames, _
                           bDrawer1Closed, bDrawer2Closed, bDrawer3Closed, bRet}
      Try
        objMainForm.Invoke(DELEGATE_DoOPOSCashDrawerProc, objInvokeArgs)
        bDrawer1Closed = CBool(objInvokeArgs(3))
        bDrawer2Closed = CBool(objInvokeArgs(4))
        bDrawer3Closed = CBool(objInvokeArgs(5))
        bRet = CBool(objInvokeArgs(6))
      Catch ex As Exception
      End Try

    Else
      Dim objOpos1 As cOpos = Nothing ' Use OPOS Device 1 for DRAWER1
      Dim objOpos2 As cOpos = Nothing ' Use OPOS Device 2 for DRAWER2
      Dim objOposResult1 As cOpos.cOPOSResult = Nothing
      Dim objOposResult2 As cOpos.cOPOSResult = Nothing
      Dim objDrawerStatus As cOpos.cOPOSDrawerResult
      Dim bWaitForCashDrawerReconn As Boolean = False
      Dim iCurrentlyCashDrawerDisconnectCounter As Integer = 0
      Dim bCashEventForced As Boolean = False
      Dim bThreadingSound As Boolean
      Dim iLocalCashDrawerTimeOut As Integer
      Dim dtWarning As Date

      'Work out the drawer alarm timeout that is in addition to the warning
      iLocalCashDrawerTimeOut = Me.DrawerAlarmTime + Me.DrawerAlarmTimeOut
      dtWarning = Date.Now.AddSeconds(iLocalCashDrawerTimeOut)

      bWaitForCashDrawerReconn = True

      While bWaitForCashDrawerReconn

        If bWaitForOposPort(1) Then
          ' When bWaitForOposPort(1) is True, szOposDeviceNames(1) must not be Nothing, because
          ' its Length is read directly. An empty name means no device and counts as closed.
          If szOposDeviceNames(1).Length > 0 Then
            'Connected to an OPOS port
            If bDrawer1Closed = False Then
              'Opening a port.
              If objOpos1 Is Nothing Then
                objOpos1 = New cOpos
                objOposResult1 = objOpos1.OpenPort(m_szAppPath, cOpos.cOposDevice.eOposDeviceType.CASHDRAWER, szOposDeviceNames(1))
              End If
              If objOposResult1 IsNot Nothing Then
                If objOposResult1.m_bOK Then
                  'Opened ok - keep checking
                  bWaitForCashDrawerReconn = True
                  If objOpos1 IsNot Nothing Then
                    objDrawerStatus = objOpos1.DrawerOpened
                    ' A failed status read counts as closed, so a device that stops answering
                    ' cannot hold the wait open.
                    If objDrawerStatus.m_bOK Then
                      bDrawer1Closed = Not objDrawerStatus.m_bDrawerOpened
                    Else
                      'Ping
                      bDrawer1Closed = True
                    End If
                  Else
                    'Not created an OPOS object as yet
                    bDrawer1Closed = True
                  End If
                Else
                  'Assume closed
                  bDrawer1Closed = True
                End If
              Else
                'This should never happen - if we get this then we need to just assume that the drawer is closed
                bDrawer1Closed = True
              End If
            End If
          Else
            'Not connected to anything
            bDrawer1Closed = True
          End If
        Else
          bDrawer1Closed = True
        End If

        If bWaitForOposPort(2) Then
          If szOposDeviceNames(2).Length > 0 Then
            'Connected to an OPOS port
            If bDrawer2Closed = False Then
              'Opening a port.
              If objOpos2 Is Nothing Then
                objOpos2 = New cOpos
                objOposResult2 = objOpos2.OpenPort(m_szAppPath, cOpos.cOposDevice.eOposDeviceType.CASHDRAWER, szOposDeviceNames(2))
              End If
              If objOposResult2 IsNot Nothing Then
                If objOposResult2.m_bOK Then
                  'Opened ok - keep checking
                  bWaitForCashDrawerReconn = True
                  If objOpos2 IsNot Nothing Then
                    objDrawerStatus = objOpos2.DrawerOpened
                    If objDrawerStatus.m_bOK Then
                      bDrawer2Closed = Not objDrawerStatus.m_bDrawerOpened
                    Else
                      'Ping
                      bDrawer2Closed = True
                    End If
                  Else
                    'Not created an OPOS object as yet
                    bDrawer2Closed = True
                  End If
                Else
                  'Assume closed
                  bDrawer2Closed = True
                End If
              Else
                'This should never happen - if we get this then we need to just assume that the drawer is closed
                bDrawer2Closed = True
              End If
            End If
          Else
            'Not connected to anything
            bDrawer2Closed = True
          End If
        Else
          bDrawer2Closed = True
        End If

        ' bRet is True only when both drawers read closed, and False when the deadline passes. A
        ' cancel leaves it at the value passed in.
        If (bDrawer1Closed And bDrawer2Closed) Then
          bRet = True
          bWaitForCashDrawerReconn = False
        Else
          'Drawer is not closed

          'Drawer is not closed - wait for a drawer timeout
          If iCurrentlyCashDrawerDisconnectCounter = Integer.MaxValue Then
            iCurrentlyCashDrawerDisconnectCounter = 0
          End If
          iCurrentlyCashDrawerDisconnectCounter += 1

          If Me.IgnoreTimeout Then
            If Not Me.TimeoutEventRaised Then
              If Date.Compare(Date.Now, dtWarning) > 0 Then
                If Me.DrawerAlarmTimeOut > 0 Then
                  RaiseEvent OnTimeout(Me, New cCashDraw2.CashDrawerEventArgs(m_objCurrentClerk, 0, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed))
                  Me.TimeoutEventRaised = True
                End If
              End If
            End If
          Else
            If Me.DrawerAlarmTimeOut > 0 AndAlso Date.Compare(Date.Now, dtWarning) > 0 Then
              'Boomsday - Got to die at some point - we are now over the warning...
              bRet = False
              bWaitForCashDrawerReconn = False
              Exit While
            End If
          End If
          CheckAlarm(iCurrentlyCashDrawerDisconnectCounter, bCashEventForced, bThreadingSound)

        End If

        If m_bCancelWait Then Exit While

      End While

      ' Both ports are closed on every way out of the loop, including cancel and deadline, so the
      ' next call opens them afresh.
      If objOpos1 IsNot Nothing Then
        objOpos1.ClosePort()
        objOpos1 = Nothing
      End If

      If objOpos2 IsNot Nothing Then
        objOpos2.ClosePort()
        objOpos2 = Nothing
      End If

    End If

  End Sub

#End Region

End Class
