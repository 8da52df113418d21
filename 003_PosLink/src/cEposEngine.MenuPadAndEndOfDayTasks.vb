' Builds the main-menu button pad and runs several boot and end-of-day maintenance jobs for the
' engine. The pad builder reads global options, licence, clerk security and terminal flags, and
' places each permitted button at the next free key. The maintenance methods are a Windows update
' check, a disk check that can schedule a boot-time repair and restart, a time sync against a
' configured server, sending stored offline card transactions or a logoff through the chip-and-pin
' form, and uploading or removing themes queued as files. Each maintenance method is independent.
' They share the global options, the journal and the engine's error object.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.IO.Ports
Imports EposDatabase
Imports EposDatabase.EposCloudModule
Imports EposComms
Imports EposWebComms.cMemberSale
Imports EposWebComms.cGuestIDRequest
Imports EposWebComms.cPrepayCard
Imports EposWebComms.cEvoucher
Imports EposWebComms.cChargeNow
Imports EposDatabase.PageElements
Imports EposWebComms
Imports CustomControl
Imports CustomControl.Keypad
Imports CustomControl.Theme
Imports PosLink.cEPOSFileImportRequests
Imports System.Reflection.Emit

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "POS member"

#End Region

    ''' <summary>
    '''   Shows and resets the MenuPad buttons at the main menu and sets the button events for handling mouse clicks.
    ''' </summary>
    Public Sub SafeShowMenuPadButtons()
        ' Nothing is drawn before the menu pad exists.
        If m_objMenuPad Is Nothing Then Return
        ' Calls from a non-UI thread are passed to the pad's thread through the
        ' InvokeSafeShowMenuPadButtons delegate. The else branch then does the work there. If
        ' Invoke throws, the error goes to DoAssert and the pad is left as it was.
        If m_objMenuPad.InvokeRequired Then
            Try
                m_objMenuPad.Invoke(InvokeSafeShowMenuPadButtons)
            Catch exError As Exception
                DoAssert(exError)
            End Try
        Else
            Dim objFuncs As New cFunctions
            Dim objFuncRec As cFunctionsRec
            ' Next free key position in row 1. Every InitKey is followed by an increment, so shown
            ' buttons pack together with no gaps. For example, if the lock, clock and program keys
            ' are all shown, they land at 1, 2 and 3. If the lock key is skipped, clock and
            ' program land at 1 and 2.
            Dim iKeyOffset As Integer = 1             ' key index
            Dim objInterfaces As New cInterfaces
            ' Clearing first lets this method be called again to rebuild the pad without old keys
            ' staying behind.
            m_objMenuPad.ResetButtons()
            Dim eTimeSheetSystem As cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem = CType(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.TimeAttendance, gblOptions.szAppPath), cInterfaces.cTimeAttendanceInterface).TimeAttendanceSystem
            'lock terminal
            If Not gblOptions.objLicenceInfo Is Nothing Then
                ' The lock key needs all four conditions: this licence product, the hide flag off,
                ' a lock-terminal function record, and a non-empty lock code. If any one fails,
                ' the key is skipped and the offset is unchanged.
                If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.XaleExtreme Then   'H1630 ticket#18233 start
                    If Not gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.HideLockTerminal) Then
                        objFuncRec = objFuncs.FindFunctionByType(cFunctions.FunctionKey.frkLockTerminal)
                        If Not objFuncRec Is Nothing Then
                            Dim objLockRec As New FunctionFlags.cLockTerminal(objFuncRec)
                            If objLockRec.LockCode.Length > 0 Then
                                m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Lock Terminal"), m_objcalblank48x48BMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eLockTerminal)
                                iKeyOffset += 1
                            End If
                        End If
                    End If
                End If  'H1630 ticket#18233 end
                ' Under this product the clock key is always added. Under any other product it
                ' needs both terminal flags clear and a time attendance system other than None.
                If (gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.ChargeNow) Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Clock On/Off"), m_objClockBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eClockOn)
                    iKeyOffset += 1
                Else
                    If Not gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.HideTimeSheet) AndAlso Not gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.OnlyTimeSheetOnPrevDay) Then

                        If CType(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.TimeAttendance, gblOptions.szAppPath), cInterfaces.cTimeAttendanceInterface).TimeAttendanceSystem <> cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.None Then
                            m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Clock On/Off"), m_objClockBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eClockOn)
                            iKeyOffset += 1
                        End If
                    End If
                End If
            End If

            ' Set when clerk security has already placed the shutdown key, so the fallback below
            ' does not add a second one.
            Dim bHidingShutDown As Boolean = False

            ' With clerk security loaded, each key is gated by its own permission. Sales and
            ' Reports also need the licence product tested here.
            If (Not gblOptions.objClerkSecurity Is Nothing) Then
                If (gblOptions.objClerkSecurity.m_bAllowedSalesMode AndAlso gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.XaleExtreme) Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Sales Mode"), m_objSalesBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eSalesMode)
                    iKeyOffset += 1
                End If
                If (gblOptions.objClerkSecurity.m_bAllowedReportMode AndAlso gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.XaleExtreme) Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Reports Mode"), m_objReportsBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eReports)
                    iKeyOffset += 1
                End If
                ' Under this product Program Mode is added whatever the clerk's program-mode
                ' permission says.
                If (gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.ChargeNow) Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Program Mode"), m_objPOSBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eProgramming)
                    iKeyOffset += 1
                ElseIf (gblOptions.objClerkSecurity.m_bAllowedProgramMode) Then 'Show program mode so the Exit button can be disabled
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Program Mode"), m_objPOSBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eProgramming)
                    iKeyOffset += 1
                End If
                'Check Device Password Security and allow/disable shut down button
                If gblOptions.objClerkSecurity.m_bAllowedProgramExit Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Exit"), m_objExitAppBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eExit)
                    iKeyOffset += 1
                End If
                If gblOptions.objClerkSecurity.m_bShowShutDownOnMainPage Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Turn Off Terminal"), m_objShutDownBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eShutdown)
                    bHidingShutDown = True
                    iKeyOffset += 1
                End If
            ElseIf (Not gblOptions.objLicenceInfo Is Nothing) Then
                If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.ChargeNow Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Program Mode"), m_objPOSBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eProgramming)
                    iKeyOffset += 1
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Exit"), m_objExitAppBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eExit)
                    iKeyOffset += 1
                End If
            End If
            If Not bHidingShutDown Then
                ' -1 means no clerk is logged on. A missing clerk and an ID below 1 are handled
                ' the same way by the check below.
                Dim lClerkID As Long = -1
                If Not gblOptions.objCurrentClerk Is Nothing Then
                    lClerkID = gblOptions.objCurrentClerk.ClerkID
                End If
                ' Fallback shutdown key: shown only when nobody valid is logged on and device
                ' password security is enabled. For example, a clerk with ID 0 and the flag set
                ' gets the key. A clerk with ID 5 does not.
                If (lClerkID < 1) AndAlso gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.allowdevicepwdsecurity) Then
                    m_objMenuPad.InitKey(1, iKeyOffset, cGlobalOptions.GetOption.m_ButtonColour, True, Keypadkey.enumButtonType.eButtonNormal, cUsrTxt.Txt("Turn Off Terminal"), m_objShutDownBMP, CustomControl.Theme.ImagePosition.ImageAbove, False, 1, String.Empty, EngineEnums.eNumMainMenuOptions.eShutdown)
                    iKeyOffset += 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a display label for a transaction's tracking type. The type name is localised through
    ''' cUsrTxt, and any type outside the three named ones reads "Unknown Type".
    ''' </summary>
    Public Function GetTrackType(ByVal eType As cTransaction.eTrackType, ByVal lOffset As Long) As String
        Dim szTypeText As String = String.Empty
        Select Case eType
            Case cTransaction.eTrackType.Table
                szTypeText = cUsrTxt.Txt("Table")
            Case cTransaction.eTrackType.Tab
                szTypeText = cUsrTxt.Txt("Tab")
            Case cTransaction.eTrackType.Clerk
                szTypeText = cUsrTxt.Txt("Clerk")
            Case cTransaction.eTrackType.None
                szTypeText = String.Empty
            Case Else
                szTypeText = cUsrTxt.Txt("Unknown Type")
        End Select
        ' The number is appended only to a non-empty label and only when it is positive. Table
        ' with 5 gives "Table 5", Tab with 0 gives "Tab", and None gives an empty string whatever
        ' the offset.
        If szTypeText.Length > 0 Then
            If lOffset > 0 Then
                szTypeText &= " " & CStr(lOffset)
            End If
        End If
        Return szTypeText
    End Function

    Private Sub CheckWindowsUpdateAtEOD(ByVal bFromBoot As Boolean, ByRef objcurrentclerk As cClerkRec)
        Dim szError As String = String.Empty
        ' szError receives any error text from the utility, but it is not examined further here.
        cUtilities.CheckWindowsUpdateAtEOD(szError)
    End Sub

    Private Sub RunChkDskAtEOD(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal bFromBoot As Boolean, ByRef objRearForm As frmRearScreen, ByRef objcurrentclerk As cClerkRec)
        Dim bResult As Boolean = False
        'Check if a chkdisk is wanted
        'If bfromBoot = false than check for boot execute to remove the chkdisk
        'If bfromBoot = true - then look for disk errors and reboot
        Dim szErrorInfos As String = String.Empty
        ' CheckForChkDsk runs first. Then Chkdsk reports whether the disk is clean, and a False
        ' result is recorded in the journal as a disk error before the user is asked.
        CheckForChkDsk()
        If Not cUtilities.Chkdsk(szErrorInfos) Then
            cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Disk Error Detected", cTransaction.eManualJournalTypes.CheckDiskRunAtEOD, gblOptions.cThisECR, Nothing, Nothing, , , , m_objPosError, GetCurrentSession)
            ' Only the first button (OK) sets bResult. Cancel leaves the machine running
            ' unchanged.
            If SafeShowMsgBox("Disk Errors", "ChkDisk HAS REPORTED ERRORS - Reboot And Fix ?", 30, cUsrTxt.Txt("OK"), cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton1 Then
                bResult = True
            End If
            If bResult Then
                ' The repair is scheduled only when not called from boot. The Session Manager
                ' BootExecute value is set so Windows runs autochk with /r on drive C at the next
                ' start. The restart happens only if that registry write succeeded.
                If bFromBoot = False Then
                    If cUtilities.SetRegValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Session Manager\", "BootExecute", "autocheck autochk /r \??\C:") Then
                        RestartPC_Function(objJournal, objTrans, Nothing, False, New PosLinkKeyEventArgs, objRearForm, objcurrentclerk, True, , , , gblOptions.cThisECR)
                    End If
                End If
            End If
        End If
    End Sub

    Private Function SyncTime(ByVal bLogJournal As Boolean) As Boolean
        Dim objTimeSync As New InternetTime.SntpClient
        Dim objResult As InternetTime.SntpClient.SyncTimeResult = Nothing
        Dim objInterfaces As New cInterfaces
        ' The time server settings come from the interfaces configuration. With no interface or an
        ' empty URL no sync is tried, and the function returns False.
        Dim objData As cInterfaces.cTimeServerInterface = CType(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.TimeSync), cInterfaces.cTimeServerInterface)
        If Not objData Is Nothing Then
            If objData.URL.Length > 0 Then
                objResult = objTimeSync.SyncTime(gblOptions.szAppPath, "SyncTime", True, objData.URL, objData.TimeOut)
                Dim lthreadid As Integer
                lthreadid = GetCurrentSession
                If objResult.m_bError = False Then
                    ' Only corrections of more than 2 minutes are recorded. A 1.5-minute
                    ' correction writes no journal or log lines but still returns True, because
                    ' the sync itself succeeded.
                    If objResult.m_dTotalMinutes > 2 Then
                        ' Journal entries for the URL and the old and new times are written only
                        ' when requested. The cLog entries below are written in either case.
                        If bLogJournal Then
                            cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Time Adjust: " & objData.URL, cTransaction.eManualJournalTypes.TimeServerTimeAdjustment, gblOptions.cThisECR, Nothing, Nothing, , , , m_objPosError, lthreadid)
                            cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Old Time: " & cUtilities.FormatDateTime(objResult.m_dtCurrentTime), cTransaction.eManualJournalTypes.TimeServerTimeAdjustment, gblOptions.cThisECR, Nothing, Nothing, , , , m_objPosError, lthreadid)
                            cJournalFile.AddJournalEntry(gblOptions.szAppPath, "New Time: " & cUtilities.FormatDateTime(objResult.m_dtNewTime), cTransaction.eManualJournalTypes.TimeServerTimeAdjustment, gblOptions.cThisECR, Nothing, Nothing, , , , m_objPosError, lthreadid)
                        End If
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.TimeDateAdjust, "Time Adjust: " & objData.URL & " Old Time: " & cUtilities.FormatDateTime(objResult.m_dtCurrentTime) & " New Time: " & cUtilities.FormatDateTime(objResult.m_dtNewTime))
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.TimeDateAdjust, objTimeSync.ToString)
                    End If
                Else
                    ' A failed sync is journaled only when requested, but it is always written to
                    ' the time adjust log with the error text.
                    If bLogJournal Then
                        cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Time Adjust Failed: " & objData.URL, cTransaction.eManualJournalTypes.TimeServerTimeAdjustment, gblOptions.cThisECR, Nothing, Nothing, , , , m_objPosError, lthreadid)
                        cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Time Adjust Error: " & objResult.m_szError, cTransaction.eManualJournalTypes.TimeServerTimeAdjustment, gblOptions.cThisECR, Nothing, Nothing, , , , m_objPosError, lthreadid)
                    End If
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.TimeDateAdjust, "Time Adjust Failed: " & objData.URL & " Time Adjust Error " & objResult.m_szError)
                End If
            End If
        End If
        ' True only when a sync was attempted and reported no error. A skipped sync leaves
        ' objResult as Nothing and gives False.
        If Not objResult Is Nothing Then
            Return objResult.m_bError = False
        End If
        Return False
    End Function

    ''' <summary>
    ''' send EFT logoff
    ''' </summary>
    Private Function SendEFTLogoff(ByVal bUnattended As Boolean, ByRef objLabel As System.Windows.Forms.Label, ByVal bFromKeyPress As Boolean, ByVal objSelectedDevice As cEFTDeviceRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        ' Starts from the structure's default values. The return code is set explicitly only on
        ' the failure paths below.
        Dim sRet As KEYRETURN_STRUCT = Nothing
        ' A missing device fails at once, before any form is built.
        If objSelectedDevice Is Nothing Then
            sRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            Return sRet
        End If
        UpdateControlText(objLabel, "Sending OffLine EFT Transactions " & objSelectedDevice.Description)
        Dim objForm As frmChipAndPinProcess
        Try
            ' The form is built in None chip-and-pin mode with no report viewer. If the
            ' constructor throws, the call returns an error carrying the exception message.
            objForm = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.None, FunctionFlags.cOciusReport.eOciusReports.EIS, Nothing, objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
        Catch exError As Exception
            DoAssert(exError)
            objForm = Nothing
            sRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            sRet.szText = exError.Message
            Return sRet
        End Try
        If Not objForm Is Nothing Then
            objForm.UnattendedMode = bUnattended
            ' Unattended runs send the logout straight away without showing anything. Attended
            ' runs show the form modally over the base form, with its auto-close timeout set to
            ' zero.
            If bUnattended Then
                objForm.SendLogout()
            Else
                objForm.AutoCloseTimeOut = 0
                objForm.ShowDialog(m_ObjBaseForm)
            End If
            Dim objResults As cChipPinResult = objForm.Result
            If Not objResults Is Nothing Then
                sRet.szText = objResults.ErrorText
                ' The error text is always copied. Any gateway code other than RC_OK turns the
                ' return into ResultError, and a missing result is reported as "No Result".
                If objResults.m_eErrorCode <> cUtilities.ePaymentGatewayResultCode.RC_OK Then
                    sRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            Else
                sRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                sRet.szText = "No Result"
            End If
            ' The form is disposed only after its result has been read.
            objForm.Dispose()
            objForm = Nothing
        End If
        Return sRet
    End Function

    Public Function SendOffLineTransactions(ByVal bUnattended As Boolean, ByRef objLabel As System.Windows.Forms.Label, ByVal bFromKeyPress As Boolean, ByVal objSelectedDevice As cEFTDeviceRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bLogout As Boolean) As KEYRETURN_STRUCT
        Dim sRet As KEYRETURN_STRUCT = Nothing
        If objSelectedDevice Is Nothing Then
            sRet.iRetCode = EngineEnums.eNumRetCode.ResultError
            Return sRet
        End If
        ' A key press always sends. At boot or end of day, the device's own setting decides. When
        ' that setting is off, the call returns ResultError with the localised "OffLine Sending
        ' Disabled" text.
        Dim bSendForReal As Boolean
        If bFromKeyPress Then
            bSendForReal = True
        Else
            bSendForReal = objSelectedDevice.SendOffLineTransactionsAtBootEOD
        End If
        If bSendForReal Then
            UpdateControlText(objLabel, "Sending OffLine EFT Transactions " & objSelectedDevice.Description)
            Dim objForm As frmChipAndPinProcess
            Try
                ' Unlike the logoff form, this one starts in Idle mode and is given the engine's
                ' report viewer.
                objForm = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.Idle, FunctionFlags.cOciusReport.eOciusReports.EIS, m_objReportViewer, objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
            Catch exError As Exception
                DoAssert(exError)
                objForm = Nothing
                sRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                sRet.szText = exError.Message
                Return sRet
            End Try
            If Not objForm Is Nothing Then
                objForm.UnattendedMode = bUnattended
                ' Unattended runs send the stored transactions and then log off only if bLogout is
                ' set. Attended runs leave both to the user in the dialog.
                If bUnattended Then
                    objForm.SendOffLineTransactions()
                    If bLogout Then
                        'send logoff
                        objForm.SendLogout()
                    End If
                Else
                    objForm.AutoCloseTimeOut = 0
                    objForm.ShowDialog(m_ObjBaseForm)
                End If
                ' Only the error text is taken from the result. The return code stays as
                ' initialised, so a gateway error code does not change iRetCode here.
                Dim objResults As cChipPinResult = objForm.Result
                If Not objResults Is Nothing Then
                    sRet.szText = objResults.ErrorText
                End If
                objForm.Dispose()
                objForm = Nothing
            End If
        Else
            sRet.szText = cUsrTxt.Txt("OffLine Sending Disabled")
            sRet.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        Return sRet
    End Function


    Private Sub SendThemes()
        ' The lock is held for both folder passes, including every web call.
        SyncLock Me ' only one send/receive thread at any time
            ' One request object serves both the upload pass and the delete pass, and it is
            ' disposed at the end.
            Dim objRequest As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)

            ' Each .txt file in Themes\ToSend is one theme waiting to be uploaded.
            Dim arrFiles As ArrayList = cUtilities.GetFiles(gblOptions.szAppPath & "Themes\ToSend", "*.txt")

            If Not arrFiles Is Nothing AndAlso arrFiles.Count > 0 Then
                Dim objThemes As New cThemes
                For Each szFile As String In arrFiles
                    ' A file that cannot be loaded as a theme is deleted without being sent, so it
                    ' is not tried again.
                    Dim objTheme As cThemes.cThemeRec = objThemes.Load(szFile)
                    If Not objTheme Is Nothing Then
                        Dim objWebTemplate As New cEPOSFileImportRequests.WebTemplate
                        objWebTemplate.m_szGUID = objTheme.GUID
                        Dim iLineCount As Integer = 0
                        For Each szLine As String In objTheme.m_arrLines
                            ' The array grows by one slot per theme line and keeps the lines in
                            ' order. A three-line theme gives lengths 1, 2 and 3. A theme with no
                            ' lines leaves m_szTemplateLine as Nothing.
                            If objWebTemplate.m_szTemplateLine Is Nothing Then
                                iLineCount = 0
                            Else
                                iLineCount = objWebTemplate.m_szTemplateLine.Length
                            End If
                            ReDim Preserve objWebTemplate.m_szTemplateLine(iLineCount)
                            objWebTemplate.m_szTemplateLine(iLineCount) = szLine
                        Next
                        ' False asks the service to add the template. The file is deleted only
                        ' when a result came back without an error. Otherwise it stays in the
                        ' folder and is sent again on the next call.
                        Dim objResult As cEPOSFileImportRequests.SendFileResult = objRequest.AddTemplates(cGlobalOptions.GetOption.CompanyCode, objWebTemplate, False, szFile)
                        If (Not objResult Is Nothing) AndAlso Not objResult.IsError Then
                            cUtilities.DeleteFile(szFile)
                        End If
                    Else
                        cUtilities.DeleteFile(szFile)
                    End If
                Next
            End If

            ' Themes\ToDelete goes through the same load, copy and delete steps, but asks the
            ' service to remove each template.
            arrFiles = cUtilities.GetFiles(gblOptions.szAppPath & "Themes\ToDelete", "*.txt")
            If Not arrFiles Is Nothing AndAlso arrFiles.Count > 0 Then

                Dim objThemes As New cThemes
                For Each szFile As String In arrFiles
                    Dim objTheme As cThemes.cThemeRec = objThemes.Load(szFile)
                    If Not objTheme Is Nothing Then
                        Dim objWebTemplate As New cEPOSFileImportRequests.WebTemplate
                        objWebTemplate.m_szGUID = objTheme.GUID
                        Dim iLineCount As Integer = 0
                        For Each szLine As String In objTheme.m_arrLines
                            If objWebTemplate.m_szTemplateLine Is Nothing Then
                                iLineCount = 0
                            Else
                                iLineCount = objWebTemplate.m_szTemplateLine.Length
                            End If
                            ReDim Preserve objWebTemplate.m_szTemplateLine(iLineCount)
                            objWebTemplate.m_szTemplateLine(iLineCount) = szLine
                        Next
                        ' True marks this template for removal. As in the upload pass, the file is
                        ' kept when the request fails.
                        Dim objResult As cEPOSFileImportRequests.SendFileResult = objRequest.AddTemplates(cGlobalOptions.GetOption.CompanyCode, objWebTemplate, True, szFile)
                        If (Not objResult Is Nothing) AndAlso Not objResult.IsError Then
                            cUtilities.DeleteFile(szFile)
                        End If
                    Else
                        cUtilities.DeleteFile(szFile)
                    End If
                Next
            End If

            ' Disposed only after both passes have finished using it.
            objRequest.Dispose()
            objRequest = Nothing
        End SyncLock
    End Sub

End Class
