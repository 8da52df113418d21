' Runs the engine's startup and shutdown work: checking, creating and caching the database tables,
' then starting or stopping the bill manager server, the fiscal engine, the biometric reader and a
' receipt file or socket watcher, and closing keyboards and the web order socket. CheckAllTables
' handles the four core recordsets first and then every type in gblOptions.arrDataBaseTypes. Each
' one goes through CheckObject, and a shared list of already handled recordset names makes sure
' each is processed only once. Methods that show popups or touch the biometric reader re-invoke
' themselves on m_ObjBaseForm's thread when InvokeRequired is true. Service objects live in member
' fields: the stop methods clear them, and StartBillManager and StartFilePrintWatcher stop any
' running instance before building a new one.
Option Strict On
Imports PluginMenuSystem
Imports PoslinkCommon
Imports BioMetrics2
Imports CloudPOS
Imports EposDatabase
Imports EposDatabase.cStockItemDeptRec
Imports EposDatabase.cOptionsRec
Imports EposDatabase.cCustomerRec
Imports CustomControl
Imports System.Threading

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region " Attributes "

    '---------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------

    '----------------------------------------------------------------------------------------------

#End Region

#Region " Methods "


    '---------------------------------------------------------------------------------------
    Public Function CheckAllTables(ByVal bCheckTables As Boolean, ByRef objSplashScreen As EposSplashScreen) As Boolean

        ' The first line of the version file holds the version string from the last full run. It
        ' is rewritten only at the very end, so any earlier Return False leaves the old value in
        ' place.
        Dim szVersionFile As String = cRecordset.LastVerisonFile(gblOptions.szAppPath)

        Dim szSavedVersion As String = String.Empty

        ' Starts as True, so a missing, empty or unreadable version file counts as a changed
        ' version.
        Dim bChanged As Boolean = True
        Dim arrDataBaseTypesChecked As ArrayList

        Dim objRecordSet As cRecordset

        Dim sw As IO.StreamWriter

        ' The file does not exist on a first run, and szSavedVersion then stays empty.
        If cUtilities.FileExists(szVersionFile) Then

            Dim sr As IO.StreamReader = cUtilities.OpenFileStreamReader(szVersionFile)

            ' The reader is checked for Nothing before use, and it is closed either way. ReadLine
            ' returns Nothing for an empty file, which the check below handles.
            If sr IsNot Nothing Then

                szSavedVersion = sr.ReadLine()

            End If

            cUtilities.CloseStreamReader(sr)

        End If

        ' Both strings must be non-null and exactly equal for bChanged to drop to False. Any
        ' difference, even in case, keeps it True.
        If szSavedVersion IsNot Nothing Then
            If gblOptions.szVersionString IsNot Nothing Then
                If szSavedVersion = gblOptions.szVersionString Then

                    bChanged = False

                End If
            End If
        End If

        bChanged = True

        ' Holds the ToString() text of each recordset already handled and is passed by reference
        ' into every CheckObject call. A type that appears both among the core recordsets and in
        ' arrDataBaseTypes is therefore checked and cached only on its first appearance.
        arrDataBaseTypesChecked = New ArrayList()

        ' A plain base recordset resets the first-time state and loads the tables list before any
        ' specific table is checked. It is closed and released straight away.
        objRecordSet = New cRecordset()
        objRecordSet.ResetFirstTime()
        objRecordSet.GetTablesList()
        objRecordSet.Close()
        objRecordSet = Nothing


        ' The options, global options, flags and external devices recordsets are checked before
        ' the configurable list. If CheckObject returns False, the user chose Exit on a table
        ' error, and startup stops without writing the version file.
        objRecordSet = New cOptionsDet()

        If Not CheckObject(objRecordSet, bCheckTables, objSplashScreen, bChanged, arrDataBaseTypesChecked) Then Return False

        objRecordSet.Close()

        objRecordSet = Nothing

        objRecordSet = New cGlobalOptions()

        If Not CheckObject(objRecordSet, bCheckTables, objSplashScreen, bChanged, arrDataBaseTypesChecked) Then Return False

        objRecordSet.Close()

        objRecordSet = Nothing

        objRecordSet = New cGlobalFlags()

        If Not CheckObject(objRecordSet, bCheckTables, objSplashScreen, bChanged, arrDataBaseTypesChecked) Then Return False

        objRecordSet.Close()

        objRecordSet = Nothing

        objRecordSet = New cExternalDevices()

        If Not CheckObject(objRecordSet, bCheckTables, objSplashScreen, bChanged, arrDataBaseTypesChecked) Then Return False

        objRecordSet.Close()

        objRecordSet = Nothing

        ' Memory is flushed after each pass over the recordsets: after the core ones, after the
        ' check loop and after the clean-up loop.
        MemoryManagement.FlushAllMemory()

        ' Each registered type is built with its parameterless constructor. If construction fails,
        ' or the object is not a cRecordset, the cast exception is caught, the variable stays
        ' Nothing, and that type is skipped without ending the loop.
        For Each objDataType As Type In gblOptions.arrDataBaseTypes

            Try

                objRecordSet = CType(Activator.CreateInstance(objDataType.UnderlyingSystemType), cRecordset)

            Catch ex As Exception

                objRecordSet = Nothing

            End Try

            If objRecordSet IsNot Nothing Then

                If Not CheckObject(objRecordSet, bCheckTables, objSplashScreen, bChanged, arrDataBaseTypesChecked) Then Return False

                objRecordSet.Close()
                objRecordSet = Nothing

            End If

        Next

        MemoryManagement.FlushAllMemory()

        Dim objLabel As Label

        If objSplashScreen Is Nothing Then
            objLabel = Nothing
        Else
            objLabel = objSplashScreen.lblStatus
        End If

        ' This second pass runs only after every table has been created and cached. It calls
        ' CleanUpRecords against the app path for each type, whatever the value of bCheckTables.
        If objSplashScreen IsNot Nothing Then objSplashScreen.UpdateText(cUsrTxt.Txt("Checking Database Tables"))

        For Each objDataType As Type In gblOptions.arrDataBaseTypes

            Try

                objRecordSet = CType(Activator.CreateInstance(objDataType.UnderlyingSystemType), cRecordset)

            Catch ex As Exception

                objRecordSet = Nothing

            End Try

            If objRecordSet IsNot Nothing Then

                objRecordSet.CleanUpRecords(gblOptions.szAppPath)

                objRecordSet.Close()
                objRecordSet = Nothing

            End If

        Next

        If objSplashScreen IsNot Nothing Then objSplashScreen.UpdateText(cUsrTxt.Txt("Complete"))

        ' The checked list is only valid for this run, so it is emptied and released here.
        arrDataBaseTypesChecked.Clear()
        arrDataBaseTypesChecked = Nothing

        MemoryManagement.FlushAllMemory()

        ' Writing the current version string records that the tables were fully checked under this
        ' version. The next run compares against this value.
        sw = cUtilities.OpenStreamWriter(szVersionFile, False, False)

        If sw IsNot Nothing Then

            sw.WriteLine(gblOptions.szVersionString)

        End If

        cUtilities.CloseStreamWriter(sw)

        Return True

    End Function

    '----------------------------------------------------------------------------------------------
    Private Function SafeShowDataBaseError(ByVal szError As String) As frmPopupBase.eButtonSelected

        ' Button 1 (Continue) is the default result. If the cross-thread Invoke throws, the error
        ' is asserted and the caller continues as though Continue had been pressed.
        Dim eRet As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1

        ' On a worker thread the method calls itself again through m_ObjBaseForm.Invoke, so the
        ' popup is shown on the form's own thread. That second call takes the Else branch and
        ' returns the button the user pressed.
        If InvokeRequired Then

            Dim del As New DelegateSafeShowDataBaseError(AddressOf SafeShowDataBaseError)

            Try

                eRet = CType((m_ObjBaseForm.Invoke(del, szError)), frmPopupBase.eButtonSelected)

            Catch ex As Exception

                DoAssert(ex)

            End Try

        Else

            ' Button 1 is Continue and button 2 is Exit. CheckObject treats eButton2 as a request
            ' to abort the whole table check.
            eRet = SafeShowMsgBox(cUsrTxt.Txt("Create Table Error"), szError, 30, cUsrTxt.Txt("Continue"), cUsrTxt.Txt("Exit"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)

        End If

        Return eRet

    End Function

    ''---------------------------------------------------------------------------------------
    Private Function CheckObject(ByRef objRecordSet As cRecordset, ByVal bCheckTables As Boolean, ByRef objSplashScreen As EposSplashScreen, _
    ByVal bChanged As Boolean, ByRef arrDataBaseTypesChecked As ArrayList) As Boolean

        ' The splash screen's status label is used for column checks and caching text. Without a
        ' splash screen it stays Nothing.
        Dim objLabel As Label = Nothing

        If objSplashScreen Is Nothing Then
            objLabel = Nothing
        Else
            objLabel = objSplashScreen.lblStatus
        End If

        ' The key is the recordset's ToString() text. If the key is already in the list, the
        ' recordset is skipped entirely, caching included, and the method still returns True.
        If Not arrDataBaseTypesChecked.Contains(objRecordSet.ToString()) Then

            ' The progress bar advances once for each distinct recordset, not once per call.
            If objSplashScreen IsNot Nothing Then objSplashScreen.IncrementProgress()

            If bCheckTables Then

                ' A recordset with an empty TableName has no table to create or check, but it
                ' still reaches Cache below.
                If objRecordSet.TableName.Length > 0 Then

                    ' When the version is unchanged, creating tables and checking columns is
                    ' skipped, and only the caching label is shown.
                    If bChanged Then

                        If objSplashScreen IsNot Nothing Then objSplashScreen.UpdateText((cUsrTxt.Txt("Checking") + " ") + objRecordSet.TableName)

                        ' The CreateTable result picks one of three paths. An error may lead to a
                        ' recovery call and a user prompt. A newly created table gets its
                        ' first-time setup. An existing table has its columns checked.
                        Select Case objRecordSet.CreateTable()

                            Case cRecordset.eCreateTableResult.eTableError

                                If Not objRecordSet.ErrorDescription = String.Empty Then

                                    ' The error text is lower-cased before the bypass recovery
                                    ' phrase is searched for, so the match ignores case. On a
                                    ' match, CheckDB runs before the user sees the error.
                                    If objRecordSet.ErrorDescription.ToLower().IndexOf("because the database is in bypass recovery mode") > -1 Then

                                        objRecordSet.CheckDB()

                                    End If

                                    ' Only Exit returns False. Continue, or an error with an empty
                                    ' description, falls through to caching the recordset.
                                    If SafeShowDataBaseError(objRecordSet.ErrorDescription) = frmPopupBase.eButtonSelected.eButton2 Then

                                        Return False

                                    End If

                                End If
                            Case cRecordset.eCreateTableResult.eTableCreated

                                ' NewTableCreated runs before InitStaticEntrys, so the static
                                ' entries are added only after the table has been set up as new.
                                objRecordSet.NewTableCreated()
                                objRecordSet.InitStaticEntrys()

                            Case cRecordset.eCreateTableResult.eTableExists

                                ' CheckColumns gets the splash label, or Nothing when no splash
                                ' screen is shown.
                                objRecordSet.CheckColumns(objLabel)

                        End Select

                    Else

                        If objRecordSet.TableName.Length > 0 Then

                            UpdateControlText(objLabel, cUsrTxt.Txt("Caching") + " " + objRecordSet.TableName)

                        End If

                    End If

                End If

            Else

                If objRecordSet.TableName.Length > 0 Then

                    UpdateControlText(objLabel, cUsrTxt.Txt("Caching") + " " + objRecordSet.TableName)

                End If

            End If

            ' Every newly seen recordset is cached and closed here, even when bCheckTables is
            ' False or the user continued past a table error. Only after that is its key added to
            ' the checked list.
            objRecordSet.Cache()

            objRecordSet.Close()

            Dim oRecSet As Object = objRecordSet.OpenTables

            arrDataBaseTypesChecked.Add(objRecordSet.ToString())

        End If

        Return True

    End Function

    ''---------------------------------------------------------------------------------------
    Public Property MoveFromTable() As TablePlanDetRec
        Set(ByVal value As TablePlanDetRec)

            ' Setting Nothing also removes the pending transfer from the table plan. Setting a
            ' record only stores it.
            m_objTransferFromTable = value

            If m_objTransferFromTable Is Nothing Then

                m_objTablePlan.RemoveTableTransfer()

            End If

        End Set
        Get

            Return m_objTransferFromTable

        End Get
    End Property

    '---------------------------------------------------------------------------------------
    Public Sub StartBillManager(ByRef objLabel As Label, ByVal bFromBoot As Boolean)

        ' A bill manager EFT media number above zero turns the service on. Zero or below stops any
        ' running server instead.
        If gblOptions.cThisECR.BillManagerEFTMediaNo > 0 Then

            UpdateControlText(objLabel, "Starting Bill Manager")

            ' Any existing server is stopped and its field cleared first, so the server is rebuilt
            ' from the current ECR record, currency, receipt setting and location code.
            If m_objILinkServer IsNot Nothing Then

                StopBillManager()

            End If

            If m_objILinkServer Is Nothing Then

                ' Test to stop bill manager on startup
                If bFromBoot AndAlso gblOptions.cThisECR.BillManagerEFTSystem = cECRRec.eEFTBillSystem.ieMiFare AndAlso gblOptions.IsPreProd Then

                    ' Only applies at boot, in pre-production, with that one bill system. Choosing
                    ' button 2 sets the media number to 0 and saves the ECR record through
                    ' cTerminalConfig, so later calls stop the service rather than start it.
                    If SafeShowMsgBox("Warning", "Bill Manager Active", 30, "Continue", "Disable Bill Manager", "", "", frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then

                        gblOptions.cThisECR.BillManagerEFTMediaNo = 0

                        Dim ef As New cTerminalConfig

                        ef.SaveEcrRec(gblOptions.cThisECR)

                        Exit Sub

                    End If

                End If

                m_objILinkServer = New cBillManager

                m_objILinkServer.Init(Me, gblOptions.cThisECR, gblOptions.szAppPath, BaseCurrency, RecieptOn, cGlobalOptions.GetOption.LocationCode, True)

                ' An error result with empty text gets a generic popup that includes PortNO when
                ' it is above zero, and the empty text is then written to the label. An error
                ' result with text shows that text in the popup.
                Dim objResult As cBillManager.cStartServerResult = m_objILinkServer.StartServer(True)

                If objResult.m_bError Then

                    If objResult.m_szError.Length = 0 Then

                        If m_objILinkServer.PortNO > 0 Then

                            SafeShowMsgBox(cUsrTxt.Txt("Cannot Start Bill Manager"), "Failed To Start Bill Manager On Port " & m_objILinkServer.PortNO, 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                        Else

                            SafeShowMsgBox(cUsrTxt.Txt("Cannot Start Bill Manager"), "Failed To Start Bill Manager", 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                        End If

                        UpdateControlText(objLabel, objResult.m_szError)

                    Else

                        SafeShowMsgBox(cUsrTxt.Txt("Cannot Start Bill Manager"), objResult.m_szError, 20, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                    End If

                End If

            Else

                m_objILinkServer.Init(Me, gblOptions.cThisECR, gblOptions.szAppPath, BaseCurrency, RecieptOn, cGlobalOptions.GetOption.LocationCode, True)

            End If


        Else

            StopBillManager()

        End If

    End Sub

    ''---------------------------------------------------------------------------------------
    Private Sub StopFiscalEngine()
        ' Stops the service and drops the instance, so the next StartFiscalEngine builds a new
        ' engine.
        If m_objFiscalEngine IsNot Nothing Then
            m_objFiscalEngine.StopService()
            m_objFiscalEngine = Nothing
        End If
    End Sub

    ''---------------------------------------------------------------------------------------
    Public Function StartFiscalEngine(ByRef objLabel As Label) As cFiscalEngine.cResult
        Dim objInterface As cInterfaces.cRetailForceInterface
        Dim objResult As cFiscalEngine.cResult

        ' Whether the interface record is valid decides the path. If valid, the engine is started
        ' or reused. If not, any running engine is stopped and a fresh empty result is returned.
        objInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ieRetailForce), cInterfaces.cRetailForceInterface)

        If objInterface.InterfaceValid Then
            ' An existing engine instance is reused across calls, and one is created only when the
            ' field is empty.
            If m_objFiscalEngine Is Nothing Then
                m_objFiscalEngine = New cFiscalEngine
            End If

            ' The engine is started with this terminal's ECR record, the app path, and the
            ' location and company codes from the global options.
            UpdateControlText(objLabel, "Starting Retail Force")

            objResult = m_objFiscalEngine.Start(cFiscalEngine.eEngineType.eRetailForce, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode)


            ' The single error text goes to the label only when a label was given. The list of
            ' errors below is shown whether or not there is a label.
            If objResult.m_bError AndAlso objLabel IsNot Nothing Then
                UpdateControlText(objLabel, objResult.m_szError)
            End If

            ' The entries are joined with a newline added only before the second and later items.
            ' For example, entries "A" and "B" become "A", newline, "B", shown in one popup.
            If objResult.m_arrErrors.Count > 0 Then
                Dim szError As String = ""

                For Each Item As String In objResult.m_arrErrors
                    If szError.Length > 0 Then
                        szError &= vbNewLine
                    End If
                    szError &= Item
                Next

                SafeShowMsgBox("Retail Force Error", szError, 30, "OK", "", "", "", frmPopupBase.eButtonSelected.eButton1)
            End If

        Else
            If m_objFiscalEngine IsNot Nothing Then
                m_objFiscalEngine.StopService()
                m_objFiscalEngine = Nothing
            End If

            ' Callers therefore always receive a result object, even when the interface is not
            ' valid and nothing was started.
            objResult = New cFiscalEngine.cResult
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Errors from StopServer are swallowed, so the field is always cleared. A later
    ''' StartBillManager then builds a new server.
    ''' </summary>
    Public Sub StopBillManager()

        If m_objILinkServer IsNot Nothing Then
            Try
                m_objILinkServer.StopServer()

            Catch ex As Exception

            End Try
            m_objILinkServer = Nothing

        End If

    End Sub

    '---------------------------------------------------------------------------------------
    Public Function RestartBioMetrics(ByVal bCheckForOldFiles As Boolean, ByRef objLabel As Label) As cBioMetric.cBioMetricResult

        Dim objResult As cBioMetric.cBioMetricResult = Nothing

        ' Same marshalling pattern as the popups. If the Invoke fails, the error is asserted and
        ' Nothing is returned to the worker thread.
        If InvokeRequired Then

            Dim del As New DelegateRestartBioMetrics(AddressOf RestartBioMetrics)

            Try

                objResult = CType(m_ObjBaseForm.Invoke(del, bCheckForOldFiles, objLabel), cBioMetric.cBioMetricResult)

            Catch ex As Exception

                DoAssert(ex)

            End Try

            Return objResult

        Else

            ' The restart runs in this order: stop the monitor, close the current session, restart
            ' the service, then reopen. The reopen passes no label and no template clean-up, so
            ' OpenBioMetrics skips its own service restart, which it performs only when a label is
            ' supplied.
            cBioMetric.StopMonitor()

            Try

                CloseBioMetrics()

            Catch ex As Exception

                DoAssert(ex)

            End Try

            cBioMetric.RestartService(gblOptions.szAppPath, 40)

            objResult = OpenBioMetrics(False, Nothing)

            Return objResult

        End If

    End Function


    '---------------------------------------------------------------------------------------
    Public Function OpenBioMetrics(ByVal bCheckForOldFiles As Boolean, ByRef objLabel As Label) As cBioMetric.cBioMetricResult
        Dim objResult As cBioMetric.cBioMetricResult = Nothing
        If InvokeRequired Then
            Dim del As New DelegateOpenBioMetrics(AddressOf OpenBioMetrics)
            Try
                objResult = CType(m_ObjBaseForm.Invoke(del, bCheckForOldFiles, objLabel), cBioMetric.cBioMetricResult)
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Return objResult
        Else

            ' The comms mode stored on the biometric device record picks the branch. The first
            ' mode opens with eV1. The next two both open with eV2 and differ only in the comms
            ' mode stamped on the result.
            Dim objBioMetricDevice As cExternalDevicesRec = New cExternalDevices().GetDeviceRec(cExternalDevicesRec.eDeviceType.eBioMetrics)
            Select Case objBioMetricDevice.m_eCommsMode
                Case cExternalDevicesRec.eCommsMode.eBioMetricV1
                    UpdateControlText(objLabel, "Starting BioMetrics")

                    ' A failure while removing old templates is shown to the user but does not
                    ' stop the reader from opening.
                    If bCheckForOldFiles Then
                        Try
                            cBioMetric.RemoveOldBioTemplates(gblOptions.szAppPath)
                        Catch ex As Exception
                            SafeShowMsgBox(cUsrTxt.Txt("Error"), ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End Try
                    End If

                    Try
                        ' Beeping is the inverse of the disable flag. A failure reading or setting
                        ' it is ignored, leaving the current setting in place.
                        cBioMetric.BeepEnabled = Not gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ieBioMetricsBeepDisable)
                    Catch ex As Exception
                    End Try

                    Try
                        objResult = cBioMetric.Open(cBioMetric.eOpenMode.eOpenReader, gblOptions.szAppPath, cBioMetric.eBioVersion.eV1)
                        objResult.m_eCommsMode = cExternalDevicesRec.eCommsMode.eBioMetricV1
                        ' On success the reader instance is bound to the ECR record and base form
                        ' through m_objBioMetricInstance, and m_iAttempt is shown as the level.
                        If objResult.m_bOK Then
                            cBioMetric.OpenInstance(gblOptions.cThisECR, m_ObjBaseForm, m_objBioMetricInstance)
                            UpdateControlText(objLabel, ("BioMetrics OK Level: " & objResult.m_iAttempt))
                        Else
                            UpdateControlText(objLabel, ("BioMetrics Error " + objResult.m_szError))
                        End If
                    Catch ex As Exception
                        UpdateControlText(objLabel, ex.Message)
                        ' If Open throws, the device record is set to eNone and saved. In this
                        ' call that makes the monitor stop below, and later calls take the Case
                        ' Else path.
                        objBioMetricDevice.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNone
                        objBioMetricDevice.UpdateDatabase()
                    End Try

                    ' A score is applied only when one above zero is configured. Otherwise the
                    ' reader's current score is left unchanged.
                    If cGlobalOptions.GetOption.BiometricScore > 0 Then cBioMetric.SetScore(cGlobalOptions.GetOption.BiometricScore)
                Case cExternalDevicesRec.eCommsMode.eBioMetricV2
                    UpdateControlText(objLabel, "Starting BioMetrics V3")
                    ' RestartBioMetrics calls with no label because it has already restarted the
                    ' service, so the restart here happens only for calls made with a label.
                    If objLabel IsNot Nothing Then
                        cBioMetric.RestartService(gblOptions.szAppPath, 30)
                    End If
                    If bCheckForOldFiles Then
                        Try
                            cBioMetric.RemoveOldBioTemplates(gblOptions.szAppPath)
                        Catch ex As Exception
                            SafeShowMsgBox(cUsrTxt.Txt("Error"), ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                        End Try
                    End If
                    Try
                        cBioMetric.BeepEnabled = Not gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ieBioMetricsBeepDisable)
                    Catch ex As Exception

                    End Try
                    Try
                        objResult = cBioMetric.Open(cBioMetric.eOpenMode.eOpenReader, gblOptions.szAppPath, cBioMetric.eBioVersion.eV2)
                        objResult.m_eCommsMode = cExternalDevicesRec.eCommsMode.eBioMetricV2
                        If objResult.m_bOK Then
                            cBioMetric.OpenInstance(gblOptions.cThisECR, m_ObjBaseForm, m_objBioMetricInstance)
                            UpdateControlText(objLabel, ("BioMetrics OK Level: " & objResult.m_iAttempt))
                        Else
                            UpdateControlText(objLabel, ("BioMetrics Error " + objResult.m_szError))
                        End If
                    Catch ex As Exception
                        UpdateControlText(objLabel, ex.Message)
                        objBioMetricDevice.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNone
                        objBioMetricDevice.UpdateDatabase()
                    End Try

                    If cGlobalOptions.GetOption.BiometricScore > 0 Then cBioMetric.SetScore(cGlobalOptions.GetOption.BiometricScore)
                Case cExternalDevicesRec.eCommsMode.eSagem
                    UpdateControlText(objLabel, "Starting BioMetrics")

                    If bCheckForOldFiles Then

                        Try

                            cBioMetric.RemoveOldBioTemplates(gblOptions.szAppPath)

                        Catch ex As Exception

                            SafeShowMsgBox(cUsrTxt.Txt("Error"), ex.Message, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                        End Try


                    End If

                    Try

                        cBioMetric.BeepEnabled = Not gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ieBioMetricsBeepDisable)

                    Catch ex As Exception

                    End Try

                    Try

                        ' Opens the same eV2 reader as the branch above but stamps this device's
                        ' own comms mode on the result.
                        objResult = cBioMetric.Open(cBioMetric.eOpenMode.eOpenReader, gblOptions.szAppPath, cBioMetric.eBioVersion.eV2)

                        objResult.m_eCommsMode = cExternalDevicesRec.eCommsMode.eSagem

                        If objResult.m_bOK Then

                            cBioMetric.OpenInstance(gblOptions.cThisECR, m_ObjBaseForm, m_objBioMetricInstance)

                            UpdateControlText(objLabel, "BioMetrics OK Level: " & objResult.m_iAttempt)

                        Else

                            UpdateControlText(objLabel, "BioMetrics Error " & objResult.m_szError)

                        End If


                    Catch ex As Exception

                        UpdateControlText(objLabel, ex.Message)
                        objBioMetricDevice.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNone
                        objBioMetricDevice.UpdateDatabase()

                    End Try

                    If cGlobalOptions.GetOption.BiometricScore > 0 Then

                        cBioMetric.SetScore(cGlobalOptions.GetOption.BiometricScore)

                    End If
                Case Else

                    ' Any other comms mode closes the reader. Errors from Close are only asserted.
                    UpdateControlText(objLabel, "BioMetrics Not Enabled")

                    Try

                        cBioMetric.Close()

                    Catch ex As Exception

                        DoAssert(ex)

                    End Try


            End Select

            ' Reads the device record after the Select, so a fallback to eNone after a failed Open
            ' stops the monitor rather than starting it.
            If objBioMetricDevice.m_eCommsMode <> cExternalDevicesRec.eCommsMode.eNone Then

                cBioMetric.StartMonitor()

            Else

                cBioMetric.StopMonitor()

            End If

            ' When no branch produced a result (Case Else, or Open threw before returning), a
            ' failure result with empty error text is returned. Callers on this thread therefore
            ' never get Nothing.
            If objResult Is Nothing Then


                objResult = New cBioMetric.cBioMetricResult
                objResult.m_bOK = False
                objResult.m_szError = String.Empty

            End If

            Return objResult

        End If

    End Function

    '----------------------------------------------------------------------------------------------------
    Public Sub StopFilePrintWatcher(ByVal bAppShutDown As Boolean)

        ' A StopMonitor error is asserted and does not prevent Close and the clearing of the
        ' field.
        If m_objOciusFileMonitor IsNot Nothing Then

            Try

                m_objOciusFileMonitor.StopMonitor(bAppShutDown)

            Catch ex As Exception

                DoAssert(ex)

            End Try

            m_objOciusFileMonitor.Close()
            m_objOciusFileMonitor = Nothing

        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    Public Sub StartFilePrintWatcher()

        ' Start file monitor if applicable

        StopFilePrintWatcher(False)

        ' Nothing restarts unless the engine is Running. In that case the stop above leaves no
        ' watcher active.
        If Running Then

            ' The stop above has just cleared the field, so a new watcher is built for the app
            ' path.
            If m_objOciusFileMonitor Is Nothing Then

                m_objOciusFileMonitor = New cPrintFileWatcher(gblOptions.szAppPath)

            End If

            ' Only software EFT devices are considered. StartMonitor runs whenever that list is
            ' non-empty, even if no device added a path or socket.
            Dim arrDevices As ArrayList = New cEFTDevices().GetAllSoftwareDevices()

            If arrDevices.Count > 0 Then


                For Each objDevice As cEFTDeviceRec In arrDevices


                    If objDevice.NeedsFilePrintMonitor Then

                        Dim bMonitor As Boolean = True

                        ' Chip-and-pin devices are not monitored by default. They are watched only
                        ' when the device has an instance number above zero, does its own printing
                        ' set to none, and the instance config is found.
                        If objDevice.m_eEftSystem = cEFTDevices.eEFTSystem.ieChipAndPin Then

                            bMonitor = False

                            If objDevice.WorldPayInstanceNo > 0 AndAlso objDevice.m_eEftPrinting = cEFTDeviceRec.eEFTPrinting.ieNone Then

                                Dim objWpConfig As cChipAndPin.cWorldPayConfig.cWorldPaySettingsRec = cChipAndPin.GetWorldPayConfig("C").GetInstanceRec(objDevice.WorldPayInstanceNo)

                                If objWpConfig.m_bFound Then


                                    ' A configured receipt directory, with forward slashes turned
                                    ' into backslashes, replaces the device's pickup folder and
                                    ' enables folder monitoring.
                                    If objWpConfig.m_szReceiptDir.Length > 0 Then

                                        objWpConfig.m_szReceiptDir = objWpConfig.m_szReceiptDir.Replace("/", "\")
                                        objDevice.PrinterPickupFolder = (objWpConfig.m_szReceiptDir)
                                        bMonitor = True

                                    End If


                                    ' A receipt port above zero with sending enabled adds a socket
                                    ' monitor on the device IP and turns the folder monitor off
                                    ' again. For example, directory set with port 0 gives a
                                    ' watched folder, while directory set with port above zero and
                                    ' sending on gives a socket only.
                                    If objWpConfig.m_lReceiptPort > 0 AndAlso objWpConfig.m_bSendReceipt Then

                                        m_objOciusFileMonitor.AddMonitorSocket(objDevice.IP, CInt(objWpConfig.m_lReceiptPort), objDevice.LogID, "99=0", objWpConfig.m_iInstanceNo)
                                        bMonitor = False

                                    End If


                                End If

                            End If

                        End If

                        ' Devices that need monitoring and are not chip-and-pin always reach this
                        ' point with bMonitor still True.
                        If bMonitor Then

                            m_objOciusFileMonitor.AddMonitorPath(objDevice.PrinterPickupFolder, objDevice.LogID, objDevice.WorldPayInstanceNo)

                        End If

                    End If

                Next

                m_objOciusFileMonitor.StartMonitor()

            End If

        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Sub CloseWebOrderSocket()

        ' The field is cleared only after Close returns. If Close throws, the exception is
        ' swallowed and the reference is kept.
        If m_objWebOrdersSocket IsNot Nothing Then

            Try

                m_objWebOrdersSocket.Close()
                m_objWebOrdersSocket = Nothing

            Catch ex As Exception

            End Try

        End If

    End Sub

    '----------------------------------------------------------------------------------------------------
    Private Sub CloseKeyboards()

        ' The main keyboard, quick service keyboard and function bar each close their video only
        ' if they have been created.
        If m_objMainKeyboard IsNot Nothing Then

            m_objMainKeyboard.CloseAllVideo()

        End If

        If m_ObjQuickServiceKeyboard IsNot Nothing Then

            m_ObjQuickServiceKeyboard.CloseAllVideo()

        End If

        If m_objFunctionBar IsNot Nothing Then

            m_objFunctionBar.CloseAllVideo()

        End If

    End Sub

#End Region

End Class
