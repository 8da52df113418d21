' Handles engine shutdown and starts or stops the background monitors, with shared state held in
' gblOptions and the engine's member fields. StoreTrackOnExit saves any open transaction through
' StoreTrack. When there is no open transaction it writes a shutdown journal entry and the clerk
' status instead. CloseEngine(True) closes sockets, peripherals, senders and worker threads one
' after another, while CloseEngine(False) only leaves the payment screen. Battery and sync-time
' threads are stopped by clearing their running flag and then aborting the thread; the WiFi thread
' is only aborted. InitNETCoreApis asks a service whether to use the new API and caches the answer
' in a file, which it reads back when the service call fails.
Imports PosLink
Imports System.Threading
Imports EposDatabase
Imports EposComms
Imports CustomControl

Namespace Global.PosLink
Partial Public Class cEposEngine
  Inherits cEngineBase


#Region "Enums And Variables - Part"

#Region "Private Variables - Part"




#End Region

#Region "WIFI/Battery Monitor - Part"


  ' Battery
#End Region

#Region "Sync Time Thread - Part"

#End Region

  ' WIFI




#End Region

  ''' <summary>
  ''' Runs at exit, before or apart from CloseEngine. Any exception is only logged, and it also
  ''' skips objTrack.Disconnect.
  ''' </summary>
  Public Sub StoreTrackOnExit()
    Try
      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "Stage StoreTrackOnExit")
      Dim objTrack As New cTracking

      ' With an open transaction, the transaction is stored. Without one, only the shutdown
      ' journal entry and the clerk status are written.
      If gblOptions.objCurrentTransaction IsNot Nothing Then

        ' If in payment screen , cancel it !!
        If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
          ' Leaves the payment screen before anything is stored, so the stored transaction is no
          ' longer in payment mode.
          Call ExitCurrentMode(gblOptions.objCurrentTransaction)
        End If

        If gblOptions.objCurrentClerk IsNot Nothing Then

          ' If in Condiment mode abort it
          If gblOptions.objCurrentTransaction.ActiveCondiment IsNot Nothing Then ' We are in condiment mode
            ' Condiment mode is only ended when a main PLU key is set. An empty key leaves
            ' ActiveCondiment untouched.
            If gblOptions.objCurrentTransaction.ActiveCondiment.MainPluKey <> String.Empty Then
              Dim objArgs As New PosLinkKeyEventArgs
              Try
                ' Exceptions here are sent to DoAssert so that StoreTrack below still runs.
                EndCondimentMode(gblOptions.objCurrentTransaction, Nothing, gblOptions.objCurrentClerk, m_objRearForm, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, objArgs, False, gblOptions.cThisECR.EcrLocation, Nothing)
              Catch ex As Exception
                cEngineBase.DoAssert(ex)
              End Try
            End If
          End If

          ' Stores the transaction with the reason "ExitApp" for the current clerk. Most
          ' Nothing/False arguments switch off UI and device side effects for this call.
          Call StoreTrack(objTrack, Nothing, gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk.ClerkID, False, False, True, False, False, True, False, False, False, Nothing, m_ObjBaseForm, False, gblOptions.objCurrentClerk, Nothing, False, False, Nothing, gblOptions.cThisECR, Nothing, "ExitApp", True, Nothing, gblOptions.szAppPath, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, GetCurrentSession)
        End If
        ' Cleared whether or not a clerk was set. If there is no clerk, the transaction is dropped
        ' without going through StoreTrack.
        gblOptions.objCurrentTransaction = Nothing
      Else
        ' The journal entry is only written when an application path is known, because that path
        ' is passed as its location.
        If gblOptions.szAppPath IsNot Nothing AndAlso gblOptions.szAppPath.Length > 0 Then
          cJournalFile.AddJournalEntry(gblOptions.szAppPath, cUsrTxt.Txt("PosLink ShutDown") & " " & Date.Now.ToShortTimeString, cTransaction.eManualJournalTypes.eFullEcho, gblOptions.cThisECR, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, False, 0, 0, Nothing, GetCurrentSession, 0)
        End If
        ' ClerkID 0 or below counts as no signed-in clerk, so no clerk status is written.
        If gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID > 0 Then
          Call objTrack.ClerkStatus(False, Nothing, gblOptions.cThisECR, True, gblOptions.szAppPath)
        End If
      End If
      ' Reached on both branches unless an earlier step threw.
      objTrack.Disconnect()
      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "Stage Out StoreTrackOnExit")
    Catch ex As Exception
      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "EX2 Ex: " & ex.Message, cLog.SeverityLevel.Severe)
    End Try
  End Sub

  ''' <summary>
  ''' With bFinalStage True, this tears down every subsystem in sequence and ends with Running =
  ''' False. With False, it only leaves the payment screen. Most steps have their own Try, so one
  ''' failing close does not stop the rest. Steps without one, such as CloseWebOrderSocket,
  ''' StopDrinksExchange and StopFiscalEngine, let an exception escape and skip every later step.
  ''' </summary>
  Public Sub CloseEngine(ByVal bFinalStage As Boolean)

    If bFinalStage Then

      ' Brightness set 100 on close
      If m_iBrightnessLevel <> 0 Then
        cUtilities.SetBrightness(100)
        m_iBrightnessLevel = 0
      End If

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 1a")
      ' The numbered "In CloseEngine" log lines mark progress, so the last one written shows where
      ' a hang or crash happened.
      Try
        CloseWebSocketConnection()
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 1a ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      SetLastActiveDateTime()

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine")

      Try
        ' Saves the user text files. A failure is sent to DoAssert and does not stop shutdown.
        cUsrTxt.SaveFiles()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      CloseWebOrderSocket()

      StopDrinksExchange()

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 1")

      Try
        CloseKeyboards()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 2")

      ' The service is disposed and the field cleared, so a second CloseEngine call skips it.
      If m_objFishBowlService IsNot Nothing Then
        m_objFishBowlService.Dispose()
        m_objFishBowlService = Nothing
      End If

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine Acrelec Kiosk")
      Try
        CloseAcrelecKiosk()
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 3 ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine CloseAdvancedPLUStock")
      Try
        CloseAdvancedPLUStock()
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseAdvancedPLUStock ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine Generic Kiosk")
      Try
        CloseGenericKiosk()
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 3 ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      Try
        ' Each sender is closed and then set to Nothing, which makes this block harmless to
        ' repeat.
        If m_objXMLSender_1 IsNot Nothing Then
          m_objXMLSender_1.Close()
          m_objXMLSender_1 = Nothing
        End If
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 3a ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      Try
        If m_objMenuManagerSender IsNot Nothing Then
          ' The menu manager sender only has its timer stopped before the reference is dropped.
          m_objMenuManagerSender.StopTimer()
          m_objMenuManagerSender = Nothing
        End If
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 3aa ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      Try
        If m_objXMLSender_2 IsNot Nothing Then
          m_objXMLSender_2.Close()
          m_objXMLSender_2 = Nothing
        End If
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 3a ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 4")

      Try
        CloseSteltronic()
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 4 ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 5")

      Try
        CloseStockNetConnection()
      Catch ex As Exception
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 5 ex: " & ex.Message, cLog.SeverityLevel.Severe)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 5a")

      Try
        ' The rear form is shut down before CloseRearScreen below.
        If m_objRearForm IsNot Nothing Then
          m_objRearForm.ShutDown(True)
        End If
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try


      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 6")

      Try
        CloseRearScreen()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 7")
      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 8")

      Try
        Me.StopWatchingPrinterErrors()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 9")

      Try
        StopFilePrintWatcher(True)
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      ' Called outside a Try, so an exception here skips everything after it. The monitor is
      ' stopped before CloseBioMetrics closes the device and its ports.
      cBioMetric.StopMonitor()

      Try
        CloseBioMetrics()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      Try
        StopBatteryMonitor()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      Try
        StopSyncTimeThread()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 10")

      Try
        CloseCCTV()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      Try
        StopFailedTrackDataThread()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      Try
        StopUDPServer()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      Try
        StopBillManager()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 11")
      ' Called without a Try, so a failure here leaves the posting and live-store threads below
      ' running.
      Call StopFiscalEngine()

      Try
        StopPostingThread1()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      Try
        StopLiveStoreThread()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      Try
        StopPostingThread2()
      Catch ex As Exception
        cEngineBase.DoAssert(ex)
      End Try

      StopSendFailedVouchersThread()
      StopSendFailedHTTPThread()

      Me.StopFileSendThreads()

      ' The failed-send thread is stopped, then the reference is cleared.
      If m_objSendPassControlInfo IsNot Nothing Then
        m_objSendPassControlInfo.StopFailedThread()
        m_objSendPassControlInfo = Nothing
      End If

      ' The field is kept after aborting, unlike the objects cleared above.
      If m_objLiveStoreService IsNot Nothing Then
        m_objLiveStoreService.AbortRequests()
      End If

      If m_objResInterface IsNot Nothing Then
        m_objResInterface.CloseInterface()
      End If

      If m_objBillLodege IsNot Nothing Then
        m_objBillLodege.Close()
      End If

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 12")
      ' Marks the engine as stopped, after every subsystem close above has run.
      Running = False

      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In CloseEngine 13")
      ' The web-order poll thread is stopped last, after Running is False.
      StopPollWebOrdersThread()
      cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "Out CloseEngine")
    Else
      ' Non-final stage: only a payment screen in progress is exited, and nothing is closed.
      If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
        Try
          ExitCurrentMode(gblOptions.objCurrentTransaction)
        Catch ex As Exception
          cEngineBase.DoAssert(ex)
        End Try
      End If
    End If
  End Sub

  ''' <summary>
  ''' ClosePorts sits outside the Try, so the ports are closed even when Close throws.
  ''' </summary>
  Public Sub CloseBioMetrics()
    Try
      cBioMetric.Close()
    Catch ex As Exception
      cEngineBase.DoAssert(ex)
    End Try

    cBioMetric.ClosePorts()

  End Sub

#Region "UDP Server - Code"
  ''' <summary>
  ''' The UDP server is stopped but its reference is kept. The TCP server is stopped and cleared.
  ''' </summary>
  Public Sub StopUDPServer()
    If m_UDPServer IsNot Nothing Then
      m_UDPServer.StopServer()
    End If

    If m_TCPServer IsNot Nothing Then
      m_TCPServer.StopServer()
      m_TCPServer = Nothing
    End If
  End Sub
#End Region

#Region "Battery/Wifi Monitor - Code"
  ''' <summary>
  ''' Clamps to 100. For example, the 255 written by StartBatteryMonitor reads back as 100.
  ''' </summary>
  Private ReadOnly Property GetBatteryPercent() As Byte
    Get
      Dim bBatteryLife As Byte = m_objBattStat.BatteryLifePercent
      If bBatteryLife > 100 Then bBatteryLife = 100
      Return bBatteryLife
    End Get
  End Property

  Private ReadOnly Property WiFiSignal() As String
    Get
      ' Returns the enum member name of the current strength.
      Return m_eStrength.ToString
    End Get
  End Property

  Public Sub StartBatteryMonitor(ByVal objThreadPriority As ThreadPriority)

    ' Set nothing so the we know wether it is supported
    ' 255 indcates System_BatteryPercent not supported on WinCE
    m_objBattStat.BatteryLifePercent = &HFF
    ShowBatteryIcon = True

    m_objBatteryMonitorThread = New Thread(New ThreadStart(AddressOf BattMonitorThread))
    m_objBatteryMonitorThread.Priority = objThreadPriority
    m_objBatteryMonitorThread.Name = "StartBatteryMonitorThread"
    Try
      ' The flag is set before Start so that the thread's loop sees True from its first pass.
      ' StopBatteryMonitor clears it.
      m_bBattMonitorThreadRunning = True
      m_objBatteryMonitorThread.Start()
    Catch ex As Exception
      ' A start failure is shown to the user in a popup and is not rethrown. The flag stays True.
      SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start Battery Monitor Thread") & vbCrLf & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
    End Try
  End Sub

  Public Sub StartSyncTimeThread(ByVal objThreadPriority As ThreadPriority)

    m_objSyncTimeThread = New Thread(New ThreadStart(AddressOf SyncTimeThread))
    m_objSyncTimeThread.Priority = objThreadPriority
    m_objSyncTimeThread.Name = "StartSyncTimeThread"
    Try
      ' Same pattern as the battery monitor: the flag is raised before Start and cleared by
      ' StopSyncTimeThread.
      m_bSyncTimeThreadRunning = True
      m_objSyncTimeThread.Start()
    Catch ex As Exception
      SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start SyncTime Thread") & vbCrLf & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
    End Try
  End Sub

  Private Sub StopSyncTimeThread()

    ' The flag is cleared before the abort so that the thread's loop can also end by itself.
    m_bSyncTimeThreadRunning = False
    Call cUtilities.AbortThread(m_objSyncTimeThread)

  End Sub

  Private Sub StopBatteryMonitor()

    ' The flag is cleared first, then the thread is aborted through cUtilities.AbortThread.
    m_bBattMonitorThreadRunning = False
    Call cUtilities.AbortThread(m_objBatteryMonitorThread)

  End Sub

#End Region

  ''' <summary>
  ''' Two independent steps. First, Newtonsoft.Json.dll may be refreshed. Then the API check decides
  ''' gblOptions.bUseNetCoreApi. The label and splash progress are updated for the user.
  ''' </summary>
  Public Sub InitNETCoreApis(ByRef objlabel As Label, ByRef objSplashScreen As EposSplashScreen)
    UpdateControlText(objlabel, "Checking New APIs")
    If objSplashScreen IsNot Nothing Then objSplashScreen.IncrementProgress()
    Const szFileToUpdate As String = "Newtonsoft.Json.dll"
    If cUtilities.FileExists(gblOptions.szAppPath & szFileToUpdate) Then
      Dim szFileVersion As String = cUtilities.FileVersionString(gblOptions.szAppPath & szFileToUpdate)
      ' For example, "12.0.3" triggers the download and "13.0.1" does not. A Nothing version, or a
      ' missing file, skips the check.
      If szFileVersion IsNot Nothing AndAlso Not szFileVersion.StartsWith("13") Then
        ' Proxy settings for the update download are taken from the live-support interface.
        Dim objInterface As cInterfaces.cProxyInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePosLinkLiveSupport), cInterfaces.cProxyInterface)

        Dim objVersionCheck As cCheckForUpdates = New cCheckForUpdates(gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.NoVersionUpdatesCheck), objInterface.Address, objInterface.UserName, objInterface.Password,
                                                                       objInterface.Domain, objInterface.Port, gblOptions.szVersionString, objInterface.Flag1(cInterfaces.cProxyInterface.eProxyFlags.DisableProxy),
                                                                         objInterface.Flag1(cInterfaces.cProxyInterface.eProxyFlags.SOCKSAddress), objInterface.Flag1(cInterfaces.cProxyInterface.eProxyFlags.SOCKSVersion5), False)

        Dim szDir As String = gblOptions.szAppPath
        ' A trailing backslash is added so the target directory joins correctly with the file
        ' name.
        If Not szDir.EndsWith("\"c) Then szDir &= "\"c
        ' The file is fetched from the updates domain into the application folder, under the same
        ' file name.
        objVersionCheck.GetFile("net20\1.0.4.38\Newtonsoft.Json.dll", "",
                                szDir, Nothing, "Newtonsoft.Json.dll",
                                String.Empty, Nothing, gblOptions.szPosUpdatesDomain, 0, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)

      End If
    End If

    Dim objFileImports As cEPOSFileImportRequests = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode,
                                                                                cGlobalOptions.GetOption.LocationCode,
                                                                                cGlobalOptions.GetOption.WebServiceUserName,
                                                                                cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)

    Dim objResult As CoreAPI.ApiCheckResult = Nothing
    Try
      ' Any exception leaves objResult as Nothing, so the cached file below is used.
      objResult = objFileImports.ApiCheck()
    Catch ex As Exception

    End Try


    ' A successful answer is applied and also saved to ApiCheckResult.dat, to be used when a later
    ' check fails.
    If objResult IsNot Nothing AndAlso Not objResult.IsError Then
      gblOptions.bUseNetCoreApi = objResult.UseNewAPI
      cUtilities.WriteToFile(gblOptions.szAppPath & "ApiCheckResult.dat", cSimpleJSONRead.SerializeJsonObject(objResult), False, True)

      If Not String.IsNullOrEmpty(objResult.ApplicationInsightsConnectionString) Then
        InitAppInsights(objResult.ApplicationInsightsConnectionString)
      End If
    Else
      ' Read from file
      Dim szData As String = cUtilities.ReadFile(gblOptions.szAppPath & "ApiCheckResult.dat", True)
      If Not String.IsNullOrEmpty(szData) Then
        objResult = cSimpleJSONRead.DeserializeJsonObject(Of CoreAPI.ApiCheckResult)(szData)
        If objResult IsNot Nothing Then
          gblOptions.bUseNetCoreApi = objResult.UseNewAPI
          If Not String.IsNullOrEmpty(objResult.ApplicationInsightsConnectionString) Then
            InitAppInsights(objResult.ApplicationInsightsConnectionString)
          End If
        End If
      End If
    End If

    If gblOptions.bUseNetCoreApi Then
      UpdateControlText(objlabel, "New ePos API Active")
    End If

    ' Disposed only on the normal path. An exception thrown earlier in this method, outside the
    ' ApiCheck Try, skips it.
    objFileImports.Dispose()

  End Sub

  Private Sub InitAppInsights(ConnectionString As String)

  End Sub

  Public Sub StartWIFIMonitor(ByVal objThreadPriority As ThreadPriority)
    Try
      ' Index 0 is the cancel image and 1 is the no-comms image. Indexes 2 to 5 hold WiFi3 to
      ' WiFi6. A load failure is ignored, leaving the remaining entries unset.
      m_arrWiFiBitmaps(0) = cImageCache.LoadResource(My.Resources.CancelBMP) ' Ensure we diplay no "Active" if we have a failed frame load
      m_arrWiFiBitmaps(1) = cImageCache.LoadResource(My.Resources.ImgNoComms)
      m_arrWiFiBitmaps(2) = cImageCache.LoadResource(My.Resources.WiFi3) ' Intentionally left out WiFi1 and WiFi 2 files, as we now wrap into 1 and 2 bars of same images
      m_arrWiFiBitmaps(3) = cImageCache.LoadResource(My.Resources.WiFi4)
      m_arrWiFiBitmaps(4) = cImageCache.LoadResource(My.Resources.WiFi5)
      m_arrWiFiBitmaps(5) = cImageCache.LoadResource(My.Resources.WiFi6)
    Catch ex As Exception

    End Try

    ' Unlike the battery and sync-time threads, no running flag is set, so this thread can only be
    ' ended by StopWIFIMonitor's abort.
    m_objWIFIMonitorThread = New Thread(New ThreadStart(AddressOf WIFIMonitorThread))
    m_objWIFIMonitorThread.Priority = objThreadPriority
    m_objWIFIMonitorThread.Name = "StartWIFIMonitor"
    Try
      m_objWIFIMonitorThread.Start()
    Catch ex As Exception
      SafeShowMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("Cannot Start WIFI Monitor Thread") & vbCrLf & ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
    End Try
  End Sub

  Public Sub StopWIFIMonitor()
    If m_objWIFIMonitorThread IsNot Nothing Then
      ' The thread is aborted and the field cleared, so calling this again does nothing.
      cUtilities.ThreadAbort(m_objWIFIMonitorThread)
      m_objWIFIMonitorThread = Nothing
    End If
  End Sub

End Class
End Namespace
