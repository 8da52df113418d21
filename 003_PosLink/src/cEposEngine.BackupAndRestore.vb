' Handles terminal maintenance actions: promoting a backup terminal to master, making program and
' database backups that are saved to a folder or e-mailed, restoring a program and rebuilding
' state afterwards, and showing the suspended-terminal screen. Each function builds a
' KEYRETURN_STRUCT that starts as ResultOK and is switched to ResultError when a step fails. Later
' steps check iRetCode before running, so a failure carries through to the caller. RestoreProgram
' and SafeShowSuspended can be called from other threads, so they re-enter themselves on the base
' form's thread through Invoke before showing a dialog. Shared state lives in gblOptions,
' cTracking.MasterTerminal, RestoringProgram and m_objSuspendTerminal.
Imports EposDatabase
Imports EposComms
Imports HoneywellDriver

Imports zxing.WriterException
Imports zxing
Imports zxing.Common
Imports System.Net.Mail
Imports EposDatabase.FunctionFlags
Imports SoapApis

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Make Backup A Master"
    ''' <summary>
    ''' Promotes this terminal to master in several steps. It polls the network, confirms any backup
    ''' tracks, sets IsMaster in the stored config and in memory, and re-initialises the local
    ''' server. It then makes the backup tracks live, announces itself and optionally e-mails the
    ''' change. Most steps run only while iRetCode is still ResultOK. The message text for a failure
    ''' is set by the first step that fails.
    ''' </summary>
    Private Function MakeBackupAMaster_Function(ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec) As KEYRETURN_STRUCT
        Dim objResult As New KEYRETURN_STRUCT
        objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objResult.szText = String.Empty

        Dim bOK As Boolean = True

        Dim objFn As New EposDatabase.FunctionFlags.cMakeBackupAMaster(objRec)

        ' A terminal that is already master is refused at once, and none of the network or config
        ' steps below run.
        If bOK = True AndAlso gblOptions.cThisECR.IsMaster = True Then
            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
            objResult.szText = EposDatabase.cUsrTxt.Txt("Operation Cannot Be Performed On The Master Terminal")
            bOK = False
        End If

        Dim szPrevMaster As Integer = 0I
        szPrevMaster = cTracking.MasterTerminal.EcrNo

        If bOK = True Then

            objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK

            ' Sends a RequestIsNewMaster job and waits in a modal dialog; each reply comes back as
            ' a cECRRec in Replays.
            Dim objJob As New frmTCPJob(Nothing, gblOptions.szAppPath, gblOptions.cThisECR, EposComms.cTCPServer2.IRCJobTypes.RequestIsNewMaster, String.Empty, 10, 30, frmTCPJob.eMethod.eTCP, gblOptions.cThisECR.IPAddress)
            Dim arrIPs As ArrayList = Nothing

            objJob.AutoCloseTimeOut = 0

            objJob.ShowDialog(m_ObjBaseForm)

            If objJob.DialogResult = System.Windows.Forms.DialogResult.OK Then
                arrIPs = objJob.Replays
            Else
                ' A cancelled or failed poll ends the promotion with an error and empty text, so
                ' no message is shown.
                objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                objResult.szMsgBoxTitleText = String.Empty
                objResult.szText = String.Empty
            End If

            objJob.Dispose()
            objJob = Nothing

            If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                If Not arrIPs Is Nothing Then
                    Dim iCount As Integer = 0I
                    Dim iMasters As Integer = 0I
                    ' Only replies from the same VLAN count, and this terminal's own reply is
                    ' skipped. For example, with this VLAN 2 and replies {ECR 1, VLAN 2, master}
                    ' and {ECR 3, VLAN 2}, iCount is 2 and iMasters is 1, so the promotion is
                    ' refused.
                    For Each objHE As EposDatabase.cECRRec In arrIPs
                        If objHE.VLan = gblOptions.cThisECR.VLan AndAlso objHE.EcrNo <> gblOptions.cThisECR.EcrNo Then
                            iCount += 1I
                            If objHE.IsMaster = True Then
                                iMasters += 1I
                            End If
                        End If
                    Next

                    ' Success needs at least one peer in the VLAN and no master among them. If
                    ' replies came back but none were in this VLAN, the message names the VLAN so
                    ' the user can tell the two cases apart.
                    If iCount > 0I Then
                        If iMasters > 0I Then
                            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.szMsgBoxTitleText = String.Empty
                            objResult.szText = "Cant Complete As Current Master On Network"
                        End If
                    Else
                        objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objResult.szMsgBoxTitleText = String.Empty
                        If arrIPs.Count > 0I Then
                            objResult.szText = "No Other Terminals On Network In VLAN " & gblOptions.cThisECR.VLan
                        Else
                            objResult.szText = "No Other Terminals On Network"
                        End If
                    End If
                Else
                    ' A null Replays list is treated separately from an empty one, which is
                    ' handled above.
                    objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objResult.szMsgBoxTitleText = String.Empty
                    objResult.szText = "No Response From Network"
                End If
            End If
            If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

                Dim objTrackMaster As New EposDatabase.cTrackingMaster

                ' If stored backup tracks exist, the user reviews them in frmShowBackupTracks. If
                ' none exist, the user gets a plain confirmation that defaults to Cancel. Any
                ' answer other than OK stops the promotion.
                Dim objFindTrks As EposDatabase.cTrackingMaster.cFindTrackResult = objTrackMaster.FindBackupTracks(0)

                If objFindTrks.m_bError = False Then
                    If objFindTrks.m_bFound = True Then
                        Dim objFrmShow As New frmShowBackupTracks(objTrackMaster)
                        objFrmShow.AutoCloseTimeOut = 0

                        objFrmShow.ShowDialog(m_ObjBaseForm)

                        If objFrmShow.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.szText = String.Empty
                        End If

                        objFrmShow.Dispose()

                    Else

                        Dim eRes As frmPopupBase.eButtonSelected
                        eRes = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Tracking"), EposDatabase.cUsrTxt.Txt("Make This Master Terminal") & " ?", 10, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)

                        If eRes <> frmPopupBase.eButtonSelected.eButton1 Then
                            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.szText = String.Empty
                        End If
                    End If
                    objTrackMaster.Close()
                Else
                    ' A lookup error stops the promotion and shows the tracking master's own error
                    ' text.
                    objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objResult.szText = objFindTrks.m_szError
                End If

                If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    ' The IsMaster flag is written to the stored terminal config before anything
                    ' in memory changes, so a failed save leaves the terminal as it was.
                    Dim objConfig As New EposDatabase.cTerminalConfig
                    If objConfig.Find(String.Empty, False) = True Then
                        objConfig.Edit()
                        objConfig.SetFields("IsMaster", True)
                        If objConfig.Update() = False Then
                            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.szText = "Failed To Update Configuration"
                        End If
                    Else
                        objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objResult.szText = "Failed To Load Configuration"
                    End If
                    objConfig.Close()
                    objConfig = Nothing

                    If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        'Update On Local
                        gblOptions.cThisECR.IsMaster = True
                        Dim objCTCPConnect As New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                        If objCTCPConnect.Connect(gblOptions.cThisECR, 16000) = True Then
                            If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                Dim objRes As EposComms.cTCPClient2.cInitTerminalResult = objCTCPConnect.InitThisTerminal()
                                If objRes.m_bError Then
                                    objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    objResult.szText = objRes.m_szError
                                End If
                            End If
                        Else
                            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.szText = "Failed To Connect To Local Terminal"
                        End If
                        objCTCPConnect.Disconnect()
                        objCTCPConnect = Nothing

                        If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                            ' The server application is told to reload its configuration. If that
                            ' fails, the steps that publish the new master are skipped.
                            If cSendMessage.RefreshConfig(cSendMessage.eApplication.ServerAPP) = False Then
                                objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objResult.szText = "Failed To Refresh Server App"
                            End If
                        End If
                    End If

                    If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                        'Need to tell all stations I am back up
                        ChangeTrackingMaster(gblOptions.cThisECR, False, True, False)

                        ' The in-memory tracking master is rebuilt from this terminal's record,
                        ' and IsMaster is forced on because InitFromEcrRec copies a record that
                        ' may predate the change.
                        cTracking.MasterTerminal.InitFromEcrRec(gblOptions.cThisECR)
                        cTracking.MasterTerminal.IsMaster = True

                        Call cLastMaster.UpdateLastMaster(gblOptions.cThisECR)

                        ' Clears the connected-to-master flag so later code does not assume an old
                        ' link to the previous master is still valid.
                        gblOptions.bHaveConnectedToMaster = False

                        ' Makes the backup tracks live. The result of this step decides the final
                        ' code for the steps above.
                        Dim objDMStatusResult As EposDatabase.cTrackingMaster.cMakeBackupTracksLiveResult = objTrackMaster.MakeBackupTracksLive(gblOptions.szAppPath)
                        If objDMStatusResult.m_bError = True Then
                            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objResult.szText = objDMStatusResult.m_szError
                        Else
                            objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK
                        End If
                    End If
                End If

                ' Announces this terminal as on-line over UDP. A cancelled or failed announcement
                ' sets the error code, but the status bar, journal, e-mail and broadcast below
                ' still run because they sit in the same block.
                If objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    Dim objJob2 As New frmTCPJob(gblOptions.szAppPath, gblOptions.cThisECR, EposComms.cUDPSender.eIRCJobTypes.OLIR, gblOptions.cThisECR.TCPSendString, 10, 30, frmTCPJob.eMethod.eUDP, gblOptions.cThisECR.IPAddress)

                    objJob2.AutoCloseTimeOut = 0

                    objJob2.ShowDialog(m_ObjBaseForm)

                    If objJob2.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        arrIPs = objJob2.Replays
                    Else
                        objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objResult.szMsgBoxTitleText = String.Empty
                        objResult.szText = String.Empty
                    End If

                    objJob2.Dispose()
                    objJob2 = Nothing

                    ' An EcrNo below 1 in the tracking master is shown as Local Mode; otherwise
                    ' the status bar shows the master's number.
                    If cTracking.MasterTerminal.EcrNo < 1 Then
                        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.NormalText, EposDatabase.cUsrTxt.Txt("Local Mode"))
                    Else
                        StatusBarBottomText(CustomControl.StatusBarControl.eStatusTypes.NormalText, EposDatabase.cUsrTxt.Txt("Master") & " " & cTracking.MasterTerminal.EcrNo)
                    End If

                    ' Records the swap in the journal against the current clerk and transaction.
                    EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, EposDatabase.cUsrTxt.Txt("Master Swap To") & " " & gblOptions.cThisECR.EcrNo, EposDatabase.cTransaction.eManualJournalTypes.FunctionKey, gblOptions.cThisECR, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)

                    If Not objFn Is Nothing Then
                        ' The e-mail is sent only when the function record carries a To address.
                        ' Mail server, port, TLS and credentials come from the mail interface
                        ' settings.
                        If Not objFn.m_szEmailTo Is Nothing AndAlso objFn.m_szEmailTo.Length > 0 Then

                            Dim objInterface_Mail As cInterfaces.ceMailInterface
                            objInterface_Mail = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eMailOption), cInterfaces.ceMailInterface)

                            Dim objMail As New cEMail(objInterface_Mail.FromAddress, objInterface_Mail.SMTPServer, objInterface_Mail.Port, objInterface_Mail.Flag1(cInterfaces.ceMailInterface.eEmailFlags.eTLS))

                            objMail.SetToAddress(objFn.m_szEmailTo)

                            objMail.MailServerUserName = objInterface_Mail.UserName
                            objMail.MailServerPassword = objInterface_Mail.Password

                            objMail.Subject = "Master Terminal Change"

                            ' The location code is added to the subject only when one is set,
                            ' giving "Master Terminal Change @ Location X".
                            If cGlobalOptions.GetOption.LocationCode.Length > 0 Then
                                objMail.Subject &= " @ " & EposDatabase.cUsrTxt.Txt("Location") & " " & EposDatabase.cGlobalOptions.GetOption.LocationCode
                            End If

                            Dim szMessage As String = String.Empty
                            ' The clerk line is left out when there is no clerk or ClerkID is 0 or
                            ' below.
                            If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                                szMessage &= EposDatabase.cUsrTxt.Txt("Performed By Clerk") & " " & objCurrentClerk.ClerkNumberAndName & vbNewLine
                            End If
                            szMessage &= EposDatabase.cUsrTxt.Txt("From Master") & " " & szPrevMaster & vbNewLine
                            szMessage &= EposDatabase.cUsrTxt.Txt("To Master") & " " & gblOptions.cThisECR.EcrNo & vbNewLine
                            objMail.Message = szMessage
                            objMail.SendMail(True)
                        End If
                    End If

                    BroadCastOnLine(Nothing)

                    ' In program mode the program report is run again, after the master change.
                    If CurrentMode = EngineEnums.eMode.eProgramMode Then
                        ProgramReport()
                    End If
                End If

            End If
        End If

        Return objResult
    End Function
#End Region

#Region "Backup Program"
    ''' <summary>
    ''' Backs up the whole program through cMakeBackup. A normal call asks OK / Save As / Cancel.
    ''' With bSendasEmail the dialog is skipped, the call behaves as OK, and the resulting .SQL file
    ''' is mailed.
    ''' </summary>
    Private Function BackUpProgram(ByVal bSendasEmail As Boolean, ByVal szFolderToBackupTo As String, ByVal szMailAddressToUse As String, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim szQuestion As String = String.Empty

        Dim objResult As New KEYRETURN_STRUCT
        objResult.szText = String.Empty
        objResult.szJournalText = String.Empty
        objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objResult.bShowTextIfOKResult = True
        objResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("Backup Program")

        ' A null folder becomes empty so the Length checks below cannot fail. An empty folder is
        ' passed on to cMakeBackup, except on the Save As path, which fills in a default.
        If szFolderToBackupTo Is Nothing Then szFolderToBackupTo = String.Empty
        EposDatabase.cUtilities.CheckForLastSlash(szFolderToBackupTo)

        szQuestion &= EposDatabase.cUsrTxt.Txt("Backup Full Program")
        If szFolderToBackupTo.Length > 0 Then
            szQuestion &= vbNewLine & szFolderToBackupTo
        End If

        Dim eResp As frmPopupBase.eButtonSelected
        If bSendasEmail = False Then
            eResp = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Backup"), szQuestion, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Save As"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, frmPopupBase.eButtonSelected.eButton3)
        Else
            eResp = frmPopupBase.eButtonSelected.eButton1
        End If

        ' Cancel returns ResultOK with empty text, so nothing is reported.
        If eResp = frmPopupBase.eButtonSelected.eButton3 Then
            Return objResult
        End If

        Dim year As String = System.DateTime.Now.Year
        ' Month and day are padded to two digits, so month 3 becomes "03" and the default name
        ' ends in an eight-digit yyyyMMdd stamp.
        Dim month As String = System.DateTime.Now.Month.ToString.PadLeft(2, "0"c)
        Dim day As String = System.DateTime.Now.Day.ToString.PadLeft(2, "0"c)

        Dim szName As String = EposDatabase.cUsrTxt.Txt("Full Backup") & " " & year & month & day

        Dim bUserCancelled As Boolean = False

        ' Save As opens a picker that starts in the chosen folder or in ProgramBackup under the
        ' app path. Closing the picker without OK, or returning an empty name, counts as a cancel.
        If eResp = frmPopupBase.eButtonSelected.eButton2 Then

            If szFolderToBackupTo.Length = 0 Then
                szFolderToBackupTo = gblOptions.szAppPath & "ProgramBackup\"
            End If

            Dim objSave As New frmSaveAs(String.Empty, szFolderToBackupTo, szName)

            objSave.ShowDialog(m_ObjBaseForm)

            If objSave.DialogResult = Windows.Forms.DialogResult.OK Then
                szName = objSave.SelectedFileName
                szFolderToBackupTo = objSave.SelectedFolder

                If szName.Length = 0 Then
                    bUserCancelled = True
                End If
            Else
                bUserCancelled = True
            End If
            objSave.Dispose()
            objSave = Nothing
            ' The choice is changed to OK so the backup branch below runs with the name and folder
            ' taken from the picker.
            eResp = frmPopupBase.eButtonSelected.eButton1
        End If

        If bUserCancelled = False Then

            EposDatabase.cUtilities.CheckForLastSlash(szFolderToBackupTo)

            If eResp = frmPopupBase.eButtonSelected.eButton1 Then

                If szName Is Nothing Then szName = String.Empty

                Dim szError As String = String.Empty

                Dim objBack As New cMakeBackup(gblOptions.szAppPath, False)
                ' Start writes the backup and reports the folder and file name it used through
                ' BackUpPath and FileNameUsed. Those two values are used for the message and the
                ' attachment, not the requested name.
                If objBack.Start(szName, False, True, szFolderToBackupTo) = True Then
                    If bSendasEmail = True Then

                        Dim szFullFileName As String = objBack.BackUpPath & objBack.FileNameUsed & ".SQL"

                        Dim mSettings As EposDatabase.cMailSettings = EposDatabase.cUtilities.ReadSettingsFile(gblOptions.szAppPath)

                        ' An empty address falls back to the recipient in the mail settings file.
                        If szMailAddressToUse.Length = 0 Then
                            szMailAddressToUse = mSettings.m_szTo
                        End If

                        Dim objRet As EposDatabase.cErrorSending.cSendErrorResult = EposDatabase.cErrorSending.SendError(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.LicenceNo, EposDatabase.cUsrTxt.Txt("Program Backup From Site"), EposDatabase.cUsrTxt.Txt("Attached Is Email Backup"), szFullFileName, gblOptions.szVersionString, szMailAddressToUse, True)

                        ' bUserCancelled is reused here as a "sent" flag. A successful send sets
                        ' it to True, which selects the E-Mailed message below; otherwise the
                        ' error text is kept for the failure message.
                        If objRet.m_bError = False Then
                            bUserCancelled = True
                        Else
                            szError = objRet.m_szError
                        End If
                    End If
                    ' Three outcomes: saved locally, e-mail failed (ResultError with the send
                    ' error), or e-mailed (ResultOK naming the recipient).
                    If bSendasEmail = False Then
                        objResult.szText = EposDatabase.cUsrTxt.Txt("Program Backup Saved As #1", objBack.BackUpPath & objBack.FileNameUsed)
                    ElseIf bUserCancelled = False Then
                        objResult.szText = EposDatabase.cUsrTxt.Txt("Failed To Email Program Backup #1", szError)
                        objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Else
                        objResult.szText = EposDatabase.cUsrTxt.Txt("Program Backup Has Been E-Mailed To #1", szMailAddressToUse)
                        objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK
                    End If


                Else
                    ' If Start fails, the message names the requested folder and name, because no
                    ' file name was produced.
                    objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objResult.szText = EposDatabase.cUsrTxt.Txt("Failed To Create Backup #1", szFolderToBackupTo & szName)
                End If
            End If
        End If

        Return objResult
    End Function
#End Region

#Region "After Restore"
    ''' <summary>
    ''' Raised by frmRestoreProgram after a restore, to rebuild terminal state from the restored
    ''' data. An empty file name in program mode reloads the program keyboard first. The start
    ''' runs it too, before LoadComplete, to take up the terminal's settings at boot.
    ''' </summary>
    Friend Sub OnAfterRestore(ByVal sender As Object, ByVal szFileName As String, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef lblMessage As System.Windows.Forms.Label)

        ' Rebuilds terminal state in a fixed order and writes each stage's name to lblMessage as
        ' progress.
        If szFileName.Length = 0 AndAlso CurrentMode = EngineEnums.eMode.eProgramMode Then
            SafeInitProgramKeyboard(True)
        End If

        UpdateControlText(lblMessage, "Checking Global Flags")
        ' Global flags are re-read first so the initialisation steps after it see the restored
        ' values.
        Call ReInitGlobalFlagDetails()

        Call InitDisabledAndStockKeys(gblOptions.szAppPath, False, lblMessage)

        UpdateControlText(lblMessage, "Initialize IRC")
        InitIRC(False, False, False, False, objCurrentClerk, Nothing)

        ' These three flags only mark the table pan, keyboard and function bar for rebuilding;
        ' nothing is rebuilt here.
        ReInitTablePan = True
        ReInitKeybaord = True
        ReInitFunctionBar = True

        SafeInitPlan(lblMessage)

        StartFilePrintWatcher()

        UpdateControlText(lblMessage, "Checking Company Code")
        CheckCompanyCodeChanged(False)

        UpdateControlText(lblMessage, "Checking Terminal")
        ' Terminal-level initialisation runs against the current transaction and clerk; the three
        ' Nothing arguments are passed as they stand.
        InitAfterTermConfig(objTrans, objCurrentClerk, Nothing, Nothing, Nothing, lblMessage)

        UpdateControlText(lblMessage, "Checking Interfaces")
        ' Interface start-ups run last, after the terminal configuration is loaded, ending with
        ' the fiscal engine.
        InitResInterface()
        InitGiveEx()
        InitProxy()
        InitDrinksExchange(lblMessage)
        StartFiscalEngine(lblMessage)
        UpdateControlText(lblMessage, "Complete")

    End Sub
#End Region

#Region "Init Proxy"
    ''' <summary>
    ''' Creates an empty proxy result if none exists, then replaces it with the result of SoapApis
    ''' InitProxy. That call is built from the proxy interface settings (address, port, credentials,
    ''' domain and its three flags), this terminal's proxy TCP-test flag and three global flag
    ''' options.
    ''' </summary>
    Private Sub InitProxy()
        If gblOptions.objProxyDetails Is Nothing Then
            gblOptions.objProxyDetails = New SoapApis.SoapApis.cProxy.cGetProxyResult
        End If
        Dim objProxy As EposDatabase.cInterfaces.cProxyInterface = CType(New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eProxy), EposDatabase.cInterfaces.cProxyInterface)
        gblOptions.objProxyDetails = SoapApis.SoapApis.cProxy.InitProxy(gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.eProxyServerTCPTest),
                                                                        objProxy.Address, objProxy.Port, objProxy.UserName, objProxy.Password, objProxy.Domain,
                                                                        objProxy.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eBypassLocal),
                                                                        objProxy.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUseCustom),
                                                                        objProxy.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUseDefault),
                                                                        EposDatabase.cGlobalFlags.GetOption(164),
                                                                        EposDatabase.cGlobalFlags.GetOption(127),
                                                                        EposDatabase.cGlobalFlags.GetOption(131)
                                                                        )

    End Sub
#End Region

#Region "Restore Programs"
    ''' <summary>
    ''' Runs the restore dialog on the base form's thread and holds RestoringProgram True while it
    ''' is open.
    ''' </summary>
    Public Sub RestoreProgram(ByVal szFileName As String, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs)

        ' From another thread the arguments are packed into an array and the method calls itself
        ' through Invoke. Only objTrans is copied back afterwards, so changes to objCurrentClerk
        ' or objKeyEventArgs made in the invoked call do not reach this caller. Invoke exceptions
        ' go to DoAssert and the method returns normally.
        If InvokeRequired Then
            Dim objArgs(3) As Object
            objArgs(0) = szFileName
            objArgs(1) = objTrans
            objArgs(2) = objCurrentClerk
            objArgs(3) = objKeyEventArgs

            Try
                m_ObjBaseForm.Invoke(InvokeRestoreProgram, objArgs)
            Catch e As Exception
                DoAssert(e)
            End Try

            objTrans = CType(objArgs(1), EposDatabase.cTransaction)
            Return
        End If

        RestoringProgram = True

        Dim objFrm As New frmRestoreProgram(szFileName, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, objTrans, objCurrentClerk)

        ' OnAfterRestore is attached only for the life of the dialog and removed before disposal,
        ' so the form's event is wired to the engine only while the restore runs.
        AddHandler objFrm.OnAfterRestore, AddressOf OnAfterRestore

        objFrm.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
        objFrm.ShowDialog(m_ObjBaseForm)

        RemoveHandler objFrm.OnAfterRestore, AddressOf OnAfterRestore

        objFrm.Dispose()

        RestoringProgram = False
    End Sub
#End Region

#Region "Suspend Screen"

    ''' <summary>
    ''' Shows the modal suspended-terminal screen, unless a transaction is open, the engine is in
    ''' startup mode, or there is no base form. A screen that is already open makes this call return
    ''' at once.
    ''' </summary>
    Public Sub SafeShowSuspended()

        If gblOptions.objCurrentTransaction IsNot Nothing Then
            Return
        End If

        If CurrentMode = EngineEnums.eMode.eStartUp Then
            'Crash was caused by previous error that threw us back to startup mode
            'Showing suspended screen was firing shortly before restart was happening
            'And then it would show after the restore was run
            Return
        End If

        If m_ObjBaseForm Is Nothing Then
            'Crashed sometimes
            Return
        End If

        ' The base-form check must come before this, because Invoke needs m_ObjBaseForm.
        If InvokeRequired Then
            Try
                m_ObjBaseForm.Invoke(InvokeShowSuspended)
            Catch e As Exception
                DoAssert(e)
            End Try
            Return
        End If

        ' Re-entry guard: the field is set while the dialog is shown and cleared after it closes.
        If m_objSuspendTerminal IsNot Nothing Then
            Return
        End If

        ' Calls ExitCurrentMode until the engine reaches menu mode, at most three times. For
        ' example, if menu mode is reached after the first exit, the next pass finds eMenu and
        ' stops with one call made. If it never arrives, iCount reaches 3 after the third call and
        ' the loop ends anyway.
        Dim iCount As Integer = 1I
        Do While True
            If Me.CurrentMode = EngineEnums.eMode.eMenu Then
                Exit Do
            End If
            Call ExitCurrentMode(gblOptions.objCurrentTransaction)

            If iCount >= 3I Then
                Exit Do
            End If

            iCount += 1I
        Loop

        ' Exceptions from creating or showing the screen are swallowed. The field is cleared
        ' afterwards in every case so a later call can show the screen again.
        Try
            m_objSuspendTerminal = New frmTerminalSuspended(gblOptions.cThisECR, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath)
            m_objSuspendTerminal.AutoCloseTimeOut = 0
            m_objSuspendTerminal.ShowDialog(m_ObjBaseForm)
            m_objSuspendTerminal.Dispose()
        Catch ex As Exception

        End Try
        m_objSuspendTerminal = Nothing
    End Sub

    ''' <summary>
    ''' Does not close the form itself; it sets CheckServerRunning to False on the open suspended
    ''' screen and does nothing when none is showing.
    ''' </summary>
    Public Sub CloseSuspendedScreen()
        If m_objSuspendTerminal IsNot Nothing Then
            m_objSuspendTerminal.CheckServerRunning = False
        End If
    End Sub

#End Region


    ''' <summary>
    ''' After the clerk confirms, copies the till's database file into szFolderToBackupTo (the
    ''' DatabaseBackup folder when empty) under a dated name, and with bSendasEmail e-mails the
    ''' copy to szMailAddressToUse (the mail settings' recipient when empty).
    ''' </summary>
    Private Function BackUpSQLDatabase(ByVal bSendasEmail As Boolean, ByVal szFolderToBackupTo As String, ByVal szMailAddressToUse As String, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim objResult As New KEYRETURN_STRUCT
        objResult.szText = String.Empty
        objResult.szJournalText = String.Empty
        objResult.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objResult.bShowTextIfOKResult = True
        objResult.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("Backup Database")

        ' A null or empty folder defaults to DatabaseBackup under the app path.
        If szFolderToBackupTo Is Nothing OrElse szFolderToBackupTo.Length = 0 Then szFolderToBackupTo = gblOptions.szAppPath & "DatabaseBackup\"
        EposDatabase.cUtilities.CheckForLastSlash(szFolderToBackupTo)

        If bSendasEmail = False Then
            ' A cancelled confirmation returns ResultOK with bShowTextIfOKResult False, so nothing
            ' is displayed.
            If SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Backup"), EposDatabase.cUsrTxt.Txt("Backup Database") & vbNewLine & szFolderToBackupTo, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) <> frmPopupBase.eButtonSelected.eButton1 Then
                objResult.bShowTextIfOKResult = False
                Return objResult
            End If
        End If

        Dim szSource As String = gblOptions.szAppPath & EposDatabase.cRecordset.DatabaseName & ".db"
        ' The copy is named after the database with a "yyyyMMdd HHmmss" stamp. Two backups in the
        ' same second produce the same name, and the second overwrites the first because Copy is
        ' called with overwrite True.
        Dim szDest As String = szFolderToBackupTo & EposDatabase.cRecordset.DatabaseName & " " & Date.Now.ToString("yyyyMMdd HHmmss") & ".db"
        Try
            EposDatabase.cUtilities.CreateFolder(szFolderToBackupTo)
            ' The rows still in the write-ahead log go into the file first, so the copy holds them.
            Dim objDatabase As New EposDatabase.cRecordset
            objDatabase.ShrinkLog()
            objDatabase.Close()
            System.IO.File.Copy(szSource, szDest, True)
        Catch ex As Exception
            objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
            objResult.szText = EposDatabase.cUsrTxt.Txt("Failed To Create Backup #1", szDest) & vbNewLine & ex.Message
            Return objResult
        End Try

        ' Mailing attaches the copy just written. An empty or null address falls back to the mail
        ' settings recipient, and a failed send reports its error with ResultError.
        If bSendasEmail Then
            Dim mSettings As EposDatabase.cMailSettings = EposDatabase.cUtilities.ReadSettingsFile(gblOptions.szAppPath)
            If szMailAddressToUse Is Nothing OrElse szMailAddressToUse.Length = 0 Then szMailAddressToUse = mSettings.m_szTo
            Dim objRet As EposDatabase.cErrorSending.cSendErrorResult = EposDatabase.cErrorSending.SendError(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.LicenceNo, EposDatabase.cUsrTxt.Txt("Database Backup From Site"), EposDatabase.cUsrTxt.Txt("Attached Is Email Backup"), szDest, gblOptions.szVersionString, szMailAddressToUse, True)
            If objRet.m_bError Then
                objResult.iRetCode = EngineEnums.eNumRetCode.ResultError
                objResult.szText = EposDatabase.cUsrTxt.Txt("Failed To Email Database Backup #1", objRet.m_szError)
            Else
                objResult.szText = EposDatabase.cUsrTxt.Txt("Database Backup Has Been E-Mailed To #1", szMailAddressToUse)
            End If
        Else
            objResult.szText = EposDatabase.cUsrTxt.Txt("Database Backup Saved As #1", szDest)
        End If
        Return objResult
    End Function
End Class
