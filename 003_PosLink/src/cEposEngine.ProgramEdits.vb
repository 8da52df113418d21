' Handles what follows a change made on the till's programming screens. When a program form
' closes, its handler reads the edited program and record offset from m_objCurrentProgram. It may
' send the data or offer a send form, then passes the edit to CheckAfterProgramEdit, which
' reinitialises only the parts tied to that program number. Afterwards it reopens program key
' handling unless the program asked to close after exit. Company.txt and LastPLUEdit.txt in the
' application folder persist state between runs, and most settings are read from and written back
' to the shared gblOptions and cGlobalOptions objects.
Imports EposDatabase
Imports System.IO
Imports EposComms.cUDPSender
Imports EposComms
Imports CustomControl
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports System.Threading
Imports System.Threading.Thread
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.Odbc
Imports BioMetricsV2.cReadFingerFrm
Imports SoapClients
Imports EposDatabase.cClerk
Imports HoneywellDriver
Imports CustomControl.KeyboardControl
Imports Newtonsoft.Json
Imports System.Collections
Imports Newtonsoft.Json.Linq
Imports Org.BouncyCastle.Asn1.Ocsp
Imports BioMetricsV2.BioEngine
Imports EposWebComms

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Declares"

#Region "Private Variables"
#End Region

#End Region

#Region "Program Edits"
    '--------------------------------------------------------------------------------
    '   CheckCompanyCodeChanged
    '--------------------------------------------------------------------------------
    Public Sub CheckCompanyCodeChanged(ByVal bJustSet As Boolean)
        Dim objFileStream As StreamWriter = Nothing
        Dim objStreamReader As StreamReader = Nothing
        Dim szFilename As String
        Dim szCompanyCode As String

        ' Company.txt holds the last accepted company code on its first line and is compared with
        ' the code currently held in the global options.
        szFilename = gblOptions.szAppPath & "Company.txt"

        ' When bJustSet is True the file is deleted first, so the final Else branch runs and the
        ' current option value is written without any prompt. CheckAfterProgramEdit calls it this
        ' way after a global flag details edit.
        If bJustSet = True Then
            EposDatabase.cUtilities.DeleteFile(szFilename)
        End If

        If EposDatabase.cUtilities.FileExists(szFilename) Then

            objStreamReader = EposDatabase.cUtilities.OpenFileStreamReader(szFilename)
            If objStreamReader IsNot Nothing Then

                ' Starts empty so that a failed read still compares as an empty code. At end of
                ' file ReadLine returns Nothing, and VB string comparison treats Nothing as an
                ' empty string, so an empty file also counts as "".
                szCompanyCode = String.Empty
                Try
                    szCompanyCode = objStreamReader.ReadLine
                Catch ex As Exception
                    DoAssert(ex)
                End Try

                EposDatabase.cUtilities.CloseStreamReader(objStreamReader)
                ' When the stored code matches the option value, nothing is written or asked.
                If szCompanyCode <> cGlobalOptions.GetOption.CompanyCode Then
                    ' A prompt appears only when the new option value is non-empty. If the option
                    ' has become empty, the Else branch overwrites the file with that empty value
                    ' without asking.
                    If cGlobalOptions.GetOption.CompanyCode.Length > 0 Then

                        Dim szMsg As String = String.Empty
                        szMsg = szMsg & cUsrTxt.Txt("The Company Code Has Changed Are You Sure You Want To Use Company Code") & " " & cGlobalOptions.GetOption.CompanyCode

                        ' Button 1 is OK and is also the default selection passed in, so accepting
                        ' the default keeps the new code.
                        Dim eRes As frmPopupBase.eButtonSelected = _
                            SafeShowMsgBox(cUsrTxt.Txt("Warning"), _
                                           szMsg, _
                                           CustomControl.MethodToInvoke.eNumButtons.eTwoButton, _
                                           cUsrTxt.Txt("OK"), _
                                           cUsrTxt.Txt("Cancel"), _
                                           String.Empty, String.Empty, _
                                           frmPopupBase.eButtonSelected.eButton1)

                        ' Example: the file holds "A1" and the options hold "B2". OK rewrites the
                        ' file to "B2". Cancel puts "A1" back into the options and saves them, so
                        ' the file and the options agree either way.
                        If eRes = frmPopupBase.eButtonSelected.eButton1 Then
                            objFileStream = EposDatabase.cUtilities.OpenStreamWriter(szFilename, False, False)
                            If objFileStream IsNot Nothing Then
                                objFileStream.WriteLine(cGlobalOptions.GetOption.CompanyCode)
                                EposDatabase.cUtilities.CloseStreamWriter(objFileStream)
                            End If
                        Else
                            cGlobalOptions.GetOption.CompanyCode = szCompanyCode
                            cGlobalOptions.SaveOptions()
                        End If

                    Else
                        objFileStream = EposDatabase.cUtilities.OpenStreamWriter(szFilename, False, False)
                        If objFileStream IsNot Nothing Then
                            objFileStream.WriteLine(cGlobalOptions.GetOption.CompanyCode)
                            EposDatabase.cUtilities.CloseStreamWriter(objFileStream)
                        End If
                    End If
                End If
            End If
        Else
            ' No file yet, for example on first run or just after the bJustSet delete: the file is
            ' created holding the current option value.
            objFileStream = EposDatabase.cUtilities.OpenStreamWriter(szFilename, False, False)
            If objFileStream IsNot Nothing Then
                objFileStream.WriteLine(cGlobalOptions.GetOption.CompanyCode)
                EposDatabase.cUtilities.CloseStreamWriter(objFileStream)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the wireless interface client and passes each non-null interface to
    ''' cTracking.CheckBestAccessPoint. Called only for the company config program edit.
    ''' </summary>
    Private Sub ConnectAccessPoint()
        Dim objWlanClient As New WlanClient
        Dim bRet As Boolean

        bRet = objWlanClient.OpenInterFace()

        ' AndAlso short-circuits, so GetInterfaces is queried only after OpenInterFace reports
        ' success.
        If bRet AndAlso Not objWlanClient.GetInterfaces.m_bError Then
            If objWlanClient.InterfaceArray IsNot Nothing Then
                For Each objInterface In objWlanClient.InterfaceArray
                    If objInterface IsNot Nothing Then
                        cTracking.CheckBestAccessPoint(objInterface)
                    End If
                Next
            End If
        End If
        ' Runs whether or not the open succeeded, so the client is closed on every path.
        objWlanClient.CloseInterFace()
    End Sub

    '--------------------------------------------------------------------------------
    '  CheckAfterProgramEdit
    '--------------------------------------------------------------------------------
    Private Sub CheckAfterProgramEdit(ByVal eProg As cProgramItems.enumProgramOptions, ByVal lOffset As Long, ByVal bDelete As Boolean, ByRef objCurrentClerk As cClerkRec, _
            ByVal bFromStockLink As Boolean, ByVal objRearDisplay As cRearDisplay, ByVal objCCTVDevice As cCCTVDevice, objSalesBroadcast As cSalesBroadcast)
        ' Dispatches on the edited program number. lOffset means something different per case: a
        ' PLU offset, a clerk ID, a stock PLU number, an interface type, a global setting type or
        ' a device type. Program numbers with no matching Case do nothing. bFromStockLink cuts
        ' short the PLU, stock and theme-refresh branches.
        Select Case eProg
            Case cProgramItems.enumProgramOptions.eProgramAfterTermEdit
                InitAfterTermConfig(Nothing, objCurrentClerk, objRearDisplay, objCCTVDevice, objSalesBroadcast)
            Case cProgramItems.enumProgramOptions.eProgramGlobalFlagDetails
                ReInitGlobalFlagDetails()
                ' Passes True, so Company.txt is rewritten from the new options without the change
                ' prompt.
                CheckCompanyCodeChanged(True)
                ' The program report runs only while the till is still in program mode.
                If CurrentMode = eMode.eProgramMode Then
                    ProgramReport()
                End If
            Case cProgramItems.enumProgramOptions.eProgramPassword
                If CurrentMode = eMode.eProgramMode Then
                    SafeInitProgramKeyboard(True)
                End If

            Case cProgramItems.enumProgramOptions.eProgramCurrencyDetails
                UpdatePriceLevelStatus(m_ObjJournal, gblOptions.objCurrentTransaction, False, objCurrentClerk, m_objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)

            Case cProgramItems.enumProgramOptions.eProgramIRCLocation
                UpdateIRCLocation()

            Case cProgramItems.enumProgramOptions.eProgramTablePlanDetails
                ' The table plan data is sent with offset 0. The ReInitTablePan flag is raised
                ' before SafeInitPlan is called.
                SendData(0, cProgramItems.enumProgramOptions.eProgramTablePlanDetails)

                ReInitTablePan = True
                SafeInitPlan(Nothing)

            Case cProgramItems.enumProgramOptions.eProgramPLUEntry
                'PLU has been edited

                'Write to file that Last Plu Edit is different from Last CheckEngine Edit
                Dim szLastPLUEditFile As String
                Dim dateNow As Date

                ' Stores the current time as ticks (100-nanosecond intervals since 1 January
                ' 0001). This happens before the bFromStockLink check, so the timestamp is
                ' recorded for stock-link edits too.
                szLastPLUEditFile = gblOptions.szAppPath & "LastPLUEdit.txt"
                dateNow = Date.Now

                EposDatabase.cUtilities.WriteToFile(szLastPLUEditFile, CStr(dateNow.Ticks), False)

                If bFromStockLink = True Then
                    Exit Sub
                End If

                Dim objPluStock As New cPluStock
                Dim objPlu As cPluRec
                Dim objStock As cPluStockRec = Nothing

                ' lOffset is looked up in the PLU cache. If no record is found, no key or stock
                ' refresh happens.
                objPlu = New cPlu().FindCache(lOffset)

                If objPlu Is Nothing Then
                    Exit Sub
                End If

                Dim lPluOffset As Long
                Dim eCntDwn As cPluStockRec.eNumCountDownType

                ' Key and stock lookups use the PLU number taken from the record, not lOffset.
                lPluOffset = objPlu.m_lPluNo
                eCntDwn = cPluStockRec.eNumCountDownType.ePlu

                ' objStock stays Nothing when the cache has no PLU stock record for this number,
                ' and it is passed as is to SetKeyboardStockQtys below.
                objStock = objPluStock.FindCache(cPluStockRec.eNumCountDownType.ePlu, objPlu.m_lPluNo)

                Dim eMode As EnumPluSelectMode
                Dim eJobType As eIRCJobTypes
                Dim szData As String = String.Empty
                Dim lCount As Integer = 0

                ' The disabled flag chooses DisableItem or EnableItem and the True or False fourth
                ' argument to InitDisabledKeyboardKeys. Both branches use the same job type.
                If objPlu.m_bDisabled = True Then
                    eMode = EnumPluSelectMode.DisableItem
                    eJobType = eIRCJobTypes.ePluDisabled
                    lCount = InitDisabledKeyboardKeys(eCntDwn, lPluOffset, False, True, cLog.eLogType.eDLL, "CheckAfterProgramEdit")

                Else
                    eMode = EnumPluSelectMode.EnableItem
                    eJobType = eIRCJobTypes.ePluDisabled
                    lCount = InitDisabledKeyboardKeys(eCntDwn, lPluOffset, False, False, cLog.eLogType.eDLL, "CheckAfterProgramEdit")

                End If

                ' The UDP job is sent only when InitDisabledKeyboardKeys reports at least one key.
                ' The payload is the mode as a number, the PLU number and the empty szData, joined
                ' by line feeds; for PLU 1234 that is the mode number, LF, "1234", LF, then
                ' nothing.
                If lCount > 0 Then
                    RunUDPJob(gblOptions.szAppPath, _
                             eJobType, _
                             CStr(eMode) & vbLf & CStr(objPlu.m_lPluNo) & vbLf & szData, _
                             gblOptions.cThisECR, _
                             cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRandomiseUDPMulticast), False, True, cLog.eLogType.eIRC)
                End If

                SetKeyboardStockQtys(gblOptions.szAppPath, cLog.eLogType.eDLL, objStock, False)

            Case cProgramItems.enumProgramOptions.eProgramClerks
                ' On delete, the clerk's biometric templates are removed, a template sender is
                ' started with -1 and True, consent is logged with a fixed 1 January 1900 date,
                ' and the deletion is sent with the clerk ID.
                If bDelete = True Then
                    cBioMetric.DeleteBioTemplates(lOffset)
                    Dim oS = New cSendBioMetricTemplate(lOffset, -1, True)
                    oS.Start()

                    Dim objBioConsent As New cBioConsent
                    objBioConsent.LogConsent(lOffset, EposDatabase.cUtilities.MakeDate(1, 1, 1900))

                    SendData(lOffset, cProgramItems.enumProgramOptions.eProgramClerks)
                Else
                    ' A plain edit matters only if it is the signed-in clerk. That clerk is
                    ' replaced by a clone of the freshly cached record, so the session picks up
                    ' the edited values.
                    If gblOptions.objCurrentClerk IsNot Nothing AndAlso gblOptions.objCurrentClerk.ClerkID = lOffset Then
                        Dim objC As cClerkRec = Nothing
                        objC = New cClerk().FindCache(lOffset)
                        If objC IsNot Nothing Then
                            gblOptions.objCurrentClerk = objC.Clone
                        End If
                    End If
                End If

            Case cProgramItems.enumProgramOptions.eProgramClerkPrivs
                ' Uses the ByRef clerk argument. With no clerk there is no security level to
                ' reload.
                If objCurrentClerk Is Nothing Then
                    Exit Sub
                End If

                Dim lSecurityLevel As Long
                Dim objClerkSecurity As New cClerkSecurity

                ' The clerk's security level for this ECR selects which cached security record
                ' becomes the global one.
                lSecurityLevel = objCurrentClerk.SecurityLevel(gblOptions.cThisECR)
                gblOptions.objClerkSecurity = objClerkSecurity.FindCache(lSecurityLevel)
                objClerkSecurity.Close()

            Case cProgramItems.enumProgramOptions.eProgramEFTDevices
                ' The file print watcher and the ILink server (if one exists) are reinitialised.
                ' The InitEftDevices event then lets subscribers reload their EFT devices.
                StartFilePrintWatcher()
                If m_objILinkServer IsNot Nothing Then
                    m_objILinkServer.InitEFTDevices()
                End If
                RaiseEvent InitEftDevices(Me, EventArgs.Empty)

            Case cProgramItems.enumProgramOptions.eProgramStock
                If bFromStockLink = True Then
                    Exit Sub
                End If

                ' On delete, InitDisabledKeyboardKeys runs with True as its third argument for
                ' this PLU before the stock record is removed from the keyboard.
                If bDelete = True Then
                    InitDisabledKeyboardKeys(KeyboardControl.eNumCountDownType.ePlu, lOffset, True, False, cLog.eLogType.eDLL, "CheckAfterProgramEdit")
                    RemoveStockRec(lOffset, KeyboardControl.eNumCountDownType.ePlu, False)
                Else
                    '   Stock - need to update to reflect current state
                    Dim objStockRec As New cPluStockRec
                    Dim objStock As cPluStock

                    ' Type and offset are set first, so a PLU with no PluStock row still yields a
                    ' record carrying just those two values.
                    objStockRec.m_eType = cPluStockRec.eNumCountDownType.ePlu
                    objStockRec.m_lOffset = lOffset

                    objStock = New cPluStock

                    ' Loads the matching PluStock row by PLU number and countdown type. The record
                    ' is filled only when the query opens and returns a row.
                    If objStock.Open("Select * From PluStock Where PluNo=" & lOffset & _
                                     " AND CountDownType=" & cPluStockRec.eNumCountDownType.ePlu, False) = True Then
                        If objStock.EOF = False Then
                            objStockRec.InitFromDatabase(objStock)
                        End If
                    End If

                    objStock.Close()

                    ' Key quantities are refreshed from the record built above, whether it was
                    ' loaded from the database or left at its defaults.
                    SetKeyboardStockQtys(gblOptions.szAppPath, cLog.eLogType.eDLL, objStockRec, False)

                End If

            Case cProgramItems.enumProgramOptions.eProgramGlobalServers
                ' lOffset holds the interface type that was edited. Listed types with an empty
                ' body, and unlisted types, cause no action.
                Select Case CType(lOffset, cInterfaces.eInterfaceType)
                    Case cInterfaces.eInterfaceType.eIBWebServer  'IB Web signup Image - not in db so just in app path
                        'Download Image
                        Dim szLogoPath As String = cImages.GetImagePath(gblOptions.szAppPath, cImages.eImageType.eWhiteZapper)
                        ' The image path for this image type is resolved in the application folder
                        ' and refreshed from the server folder named in the call.
                        GetServerFiles("ZapperImages", szLogoPath, False)
                    Case cInterfaces.eInterfaceType.eXMLSender
                        InitXMLSender()
                    Case cInterfaces.eInterfaceType.eGiveXEx
                        InitGiveEx()
                    Case cInterfaces.eInterfaceType.eScotlandDG,
                         cInterfaces.eInterfaceType.eICMEmail,
                         cInterfaces.eInterfaceType.eIConnectSMS,
                         cInterfaces.eInterfaceType.eEpos
                    Case cInterfaces.eInterfaceType.eProxy
                        InitProxy()
                    Case cInterfaces.eInterfaceType.eTechnicolour_Telecom
                    Case cInterfaces.eInterfaceType.eRezlink
                        InitResInterface()
                    Case cInterfaces.eInterfaceType.eDrinksExchange
                        InitDrinksExchange(Nothing)
                    Case cInterfaces.eInterfaceType.eStockNet
                        InitStockNetConnection()
                    ' Both this type and the one above restart the same connection.
                    Case cInterfaces.eInterfaceType.eResLink
                        InitStockNetConnection()
                    Case cInterfaces.eInterfaceType.eAcrelecKiosk
                        InitAcrelecKiosk()
                    Case cInterfaces.eInterfaceType.eGenericKioskType
                        InitGenericKiosk()
                    Case cInterfaces.eInterfaceType.eSteltronicKiosk
                        InitSteltronic()
                    Case cInterfaces.eInterfaceType.eSemiAtmKioskType
                        StartBillManager(Nothing, False)
                    ' Both kiosk types restart the bill manager the same way.
                    Case cInterfaces.eInterfaceType.eSemiAtmKioskPostPayTopUpType
                        StartBillManager(Nothing, False)
                    Case cInterfaces.eInterfaceType.eWebSocketServer
                        InitWebSocketConnection(Nothing)
                    Case cInterfaces.eInterfaceType.eGreeceFIIB
                        StartFiscalEngine(Nothing)
                End Select

            Case cProgramItems.enumProgramOptions.eProgramScreenConfig
                InitRearScreenProperties()
            Case cProgramItems.enumProgramOptions.eCompanyConfig
                Call ConnectAccessPoint()

            Case cProgramItems.enumProgramOptions.eProgramPoleDisplay

            ' Global options are re-cached before the menu pads, fonts, status bars and table plan
            ' fonts are rebuilt from them.
            Case cProgramItems.enumProgramOptions.eProgramReCacheGlobals
                Dim objCache As New cGlobalOptions
                objCache.Cache()

                'Cache and SendThemes
                InitNewMenuPad()
                InitMenuPad()    'used for colour override depending on theme
                InitNewMenuPad()
                InitLayoutFonts()
                InitStatusBars(False, True)
                SafeInitTablePlanKeyLayoutFonts()
                SafeInitTablePlanLayoutFonts()
                ' Stock-link edits still get the local layout refresh but skip sending themes.
                If bFromStockLink = True Then
                    Exit Sub
                End If

                ' Themes are sent on a new thread that is not joined, so this method returns
                ' without waiting for the send.
                Dim objThread As New Threading.Thread(AddressOf SendThemes)
                objThread.Start()

            Case cProgramItems.enumProgramOptions.eProgramGlobalSettings
                ' lOffset holds the edited global setting type. Only rear screen width and journal
                ' currency trigger work here.
                Select Case CType(lOffset, cGlobalSettings.eGlobalSettingsType)
                    Case cGlobalSettings.eGlobalSettingsType.eRearScreenWidth
                        InitRearScreenProperties()

                    Case cGlobalSettings.eGlobalSettingsType.eTouchScreen

                    Case cGlobalSettings.eGlobalSettingsType.eAuditRoll

                    Case cGlobalSettings.eGlobalSettingsType.eJournalCurency
                        InitJournalCurrency(0)
                End Select

            Case cProgramItems.enumProgramOptions.eProgramKitchenVideo
                Dim objKV As New cKitchenVideo
                Dim szFilename As String

                ' KVConnect.exe is started only if a kitchen video entry of the model type checked
                ' here exists, its window is not already open, and the exe is present in the
                ' application folder.
                If objKV.GetKVForType(cKitchenVideo.eNumKVModels.eMarotroneModel) Is Nothing Then
                    Exit Sub
                End If

                If cSendMessage.WindowOpen(cSendMessage.eApplication.KVConnect, 1) = True Then
                    Exit Sub
                End If

                szFilename = gblOptions.szAppPath & "KVConnect.exe"

                If EposDatabase.cUtilities.FileExists(szFilename) = False Then
                    Exit Sub
                End If

                Dim objRun As New cRunProgram
                Dim szCurDir As String = gblOptions.szAppPath

                ' The program is launched minimised, with the application folder as its working
                ' directory.
                objRun.RunProgram(szCurDir, szFilename, String.Empty, Nothing, cRunProgram.eWindowStyle.Minimized, String.Empty, False, False)

            Case cProgramItems.enumProgramOptions.eProgramExtDevices
                ' lOffset holds the edited device type. Keyboard-style devices reopen the keyboard
                ' device, and the last listed type closes it before reopening it.
                Select Case CType(lOffset, cExternalDevicesRec.eDeviceType)
                    Case cExternalDevicesRec.eDeviceType.eNone
                    Case cExternalDevicesRec.eDeviceType.eCentaCCTV
                        InitCCTVDevice(Me.m_ObjBaseForm)
                    Case cExternalDevicesRec.eDeviceType.eCompriseKeyboard

                        OpenKeyboardDevice()
                    Case cExternalDevicesRec.eDeviceType.eScale
                        InitScaleDevice()
                    Case cExternalDevicesRec.eDeviceType.eScanner
                        OpenKeyboardDevice()
                    Case cExternalDevicesRec.eDeviceType.eWavetec
                        OpenKeyboardDevice()
                    Case cExternalDevicesRec.eDeviceType.eRearDisplay
                        InitRearDisplay(Nothing, Me.m_ObjBaseForm, False)
                    Case cExternalDevicesRec.eDeviceType.eRearPoleDisplay
                    Case cExternalDevicesRec.eDeviceType.eTill
                    Case cExternalDevicesRec.eDeviceType.eBackPrinter
                    Case cExternalDevicesRec.eDeviceType.eHMFD
                    Case cExternalDevicesRec.eDeviceType.eTouchScreen
                    Case cExternalDevicesRec.eDeviceType.eRFIDScanner
                        ' Biometrics are closed before reopening so the new RFID settings are
                        ' picked up.
                        CloseBioMetrics()
                        OpenBioMetrics(True, Nothing)
                    Case cExternalDevicesRec.eDeviceType.eWebCams
                    Case cExternalDevicesRec.eDeviceType.eSnappy
                    Case cExternalDevicesRec.eDeviceType.ePinPad
                        OpenKeyboardDevice()
                    Case cExternalDevicesRec.eDeviceType.eHoneyWell
                        CloseKeyboardDevice()
                        OpenKeyboardDevice()

                End Select
        End Select
    End Sub

    Private Sub ReInitGlobalFlagDetails()
        ' Rebuilds layout resources first, then restarts the network, licence, API and stock
        ' services that depend on global flags.
        InitMenuPad()
        InitNewMenuPad()
        InitLayoutFonts()
        InitStatusBars(False, True)
        SafeInitTablePlanKeyLayoutFonts()
        SafeInitTablePlanLayoutFonts()

        CheckSalesBroadCastSocket()
        ' The next heartbeat is scheduled 10 seconds from now. m_bBreakWait1 and m_bBreakWait2 are
        ' then raised.
        m_dtNextHeartbeatDue = Date.Now.AddSeconds(10)
        m_bBreakWait1 = True
        m_bBreakWait2 = True
        HandleHTTPSCert()
        InitStockNetConnection()
        InitWebSocketConnection(Nothing)
        CheckLicenceFile(True)
        InitNETCoreApis(Nothing, Nothing)
        InitPLUStockAdvanced()
        StartFiscalEngine(Nothing)
        ' The cached flag is compared with the current option, so disabled and stock keys are
        ' rebuilt only when the advanced SKU countdown setting actually changes, for example from
        ' off to on.
        If m_bAdvancedStockCountDown <> cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAdvancedSKUCountdown) Then
            m_bAdvancedStockCountDown = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eAdvancedSKUCountdown)
            InitDisabledAndStockKeys(gblOptions.szAppPath, False, Nothing)
        End If
        ' The exception manager needs the licence number, so it is re-initialised only when
        ' licence info is loaded.
        If gblOptions.objLicenceInfo IsNot Nothing Then
            UnhandledExceptionManager.Init(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.objLicenceInfo.m_lLicenceNo, gblOptions.szVersionString) 'handle all un handled exceptions
        End If
    End Sub

    ''' <summary>
    ''' Shared, so it can be called without an engine instance. Two flags each choose between
    ''' applying and not applying certificate handling and TLS handling.
    ''' </summary>
    Public Shared Sub HandleHTTPSCert()

        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eIgnoreSSLErrors) = True Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eHTTPS, "HTTPS IgnoreSSLErrors")
            cHttpsCerts.HandleCert()
        Else
            cHttpsCerts.DontHandleCerts()
        End If

        ' The security protocols are logged before and after HandleTLS. A TLS error is only
        ' logged, and the method carries on.
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.ePutConnectionInSecureMode) = True Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eHTTPS, "HTTPS Before Protocols: " & cHttpsCerts.SecurityProtocol())
            Dim oTLSResult = cHttpsCerts.HandleTLS()

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.eHTTPS, "HTTPS After Protocols: " & oTLSResult.NewProtocols)
            If oTLSResult.IsError Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.eHTTPS, "HTTPS Error: " & oTLSResult.ErrorMessage)
            End If
        Else
            cHttpsCerts.DontHandleTLS()
        End If

    End Sub

    Private Sub m_objCurrentProgForm_ProgramFormClosed(sender As Object, e As frmProgramBase.ProgramFormClosedEventArgs) Handles m_objCurrentProgForm.ProgramFormClosed

        ' The closed form is disposed and the field cleared before any follow-up work runs.
        If m_objCurrentProgForm IsNot Nothing Then
            m_objCurrentProgForm.Dispose()
            m_objCurrentProgForm = Nothing
        End If

        Dim eProg As cProgramItems.enumProgramOptions
        Dim lOffset As Long
        Dim bCanSend As Boolean
        Dim bCloseAfterExit As Boolean
        Dim bHasOffSets As Boolean

        Dim bDelete As Boolean = False
        ' A delete status becomes bDelete, which CheckAfterProgramEdit uses to choose its delete
        ' branches.
        If e.FormClosedStatus = frmProgramBase.enumFormClosedStatus.eNumDelete Then
            bDelete = True
        End If

        ' Program number, offset and flags are captured here because the offset is reset to -1
        ' further down.
        If m_objCurrentProgram.m_objCurrentProg IsNot Nothing Then
            eProg = m_objCurrentProgram.m_objCurrentProg.ProgramNo
            lOffset = m_objCurrentProgram.m_lOffset
            bCanSend = m_objCurrentProgram.m_objCurrentProg.CanSend
            bCloseAfterExit = m_objCurrentProgram.m_bCloseAfterExit
            bHasOffSets = m_objCurrentProgram.m_objCurrentProg.HasOffsets

            ' A cancelled form skips sending and the post-edit checks, but the offset and item
            ' data are still reset below.
            If e.FormClosedStatus <> frmProgramBase.enumFormClosedStatus.eNumCancelled Then

                If bCanSend = True Then
                    SendData(lOffset, eProg)
                End If

                'If this program can go to Stocknet - then check the flag and pass it up
                If e.SendToStockNet = True Then
                    ' Builds a one-item list holding the program number, its description and the
                    ' program object as item data, then starts and disposes the send form in turn.
                    Dim objListViewItem As New RoundedListview.RoundedListViewItem
                    objListViewItem.SetItem(1, 1, m_objCurrentProgram.m_objCurrentProg.ProgramNo)
                    objListViewItem.SetItem(2, 1, m_objCurrentProgram.m_objCurrentProg.Description)
                    objListViewItem.ItemData = m_objCurrentProgram.m_objCurrentProg

                    Dim objAl As New ArrayList
                    objAl.Add(objListViewItem)

                    Dim frm As New frmSendToStockNet(lOffset, False, objAl, frmSendToStockNet.eNumMode.eSend)
                    frm.Start(True)
                    frm.Dispose()

                End If

                ' Called with bFromStockLink False and no rear display, CCTV device or sales
                ' broadcast, so those branches receive Nothing.
                CheckAfterProgramEdit(eProg, lOffset, bDelete, gblOptions.objCurrentClerk, _
                                        False, Nothing, Nothing, Nothing)

            End If

            ' Clears the selected record so the next program key action starts without a stale
            ' offset.
            m_objCurrentProgram.m_lOffset = -1
            m_objCurrentProgram.m_szItemData = String.Empty
        End If

        m_objProgPanel.Visible = False

        'Check if we want to process the next key press
        If bCloseAfterExit = False AndAlso m_objCurrentProgram.m_objCurrentProg IsNot Nothing Then
            ' Programs with offsets reopen the same program number; others reopen program key
            ' handling with program 0.
            If bHasOffSets Then
                Program_Keyaction(m_ObjJournal, gblOptions.objCurrentTransaction, _
                                   eProg, _
                                  Nothing, False, m_objRearForm, False, gblOptions.objRearDisplay, _
                                   gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, _
                                   gblOptions.objCurrentClerk, gblOptions.cThisECR)
            Else
                Program_Keyaction(m_ObjJournal, gblOptions.objCurrentTransaction, _
                                   0, _
                                  Nothing, False, m_objRearForm, False, gblOptions.objRearDisplay, _
                                   gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, _
                                   gblOptions.objCurrentClerk, gblOptions.cThisECR)
            End If
        End If

    End Sub
#End Region

#Region "Sales Screen"
    Private Sub m_objCurrentSplitBillForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles m_objCurrentSplitBillForm.FormClosed
        ' The split bill close is handled with False and empty key event arguments, for the
        ' signed-in clerk.
        SplitBillFormClosed(False, gblOptions.objCurrentClerk, New PosLinkKeyEventArgs)
    End Sub

    ''' <summary>
    ''' Switches to sales mode and passes the mode being left to SafeDoLayout along with the
    ''' transaction.
    ''' </summary>
    Private Sub ShowSalesScreen(ByRef objTrans As cTransaction)
        Dim eOldMode As eMode

        eOldMode = CurrentMode

        CurrentMode = eMode.eSalesMode

        SafeDoLayout(eOldMode, objTrans)

    End Sub

#End Region

End Class
