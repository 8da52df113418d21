' Licence enforcement for the till engine: it shows the licence error and payment-code dialogs,
' checks pay codes and the grace code typed in, and asks the file import service for licence data.
' Each code that is accepted, and licence data the server sends, is written to Licence.Lic under
' the application path and then read back through UpdateSerial, so the shared licence object in
' gblOptions is refreshed from the file. SafeShowLicencePopup and EnterPaymentCode both test an
' entry against CreateKey of the PC serial and against ExtraCode, the grace code being accepted
' once through m_bExtraCodeEntered. CheckLicenceFile can also reset the service URLs from an
' auto-discovered base address, and CheckForChkDsk fetches chkdsk.exe from the update server when
' the system folder lacks it.
Imports System.Data.SqlClient
Imports Speech
Imports EposDatabase
Imports EposDatabase.cEposException
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports EposComms
Imports EposComms.cComms
Imports EposWebComms.cWebApi

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Shows the dialog for licence state lMode (cases 1 to 6) and returns True on the paths that
    ''' end with a Quit button or a disabled licence; a mode outside 1 to 6 shows nothing and
    ''' returns False. Without a base form there is nothing to own a dialog, so True is returned at
    ''' once.
    ''' </summary>
    Function SafeShowLicencePopup(lMode As Integer, lExpireDays As Long) As Boolean
        Dim bRetVal As Boolean = False

        If (m_ObjBaseForm Is Nothing) Then
            Return True
        End If

        ' Called off the UI thread, the same call is marshalled through the base form's Invoke
        ' with both arguments; if Invoke throws, the exception goes to DoAssert and False is
        ' returned.
        If InvokeRequired Then
            Dim bReturn As Boolean = False
            Try
                bReturn = CBool(m_ObjBaseForm.Invoke(InvokeShowLicencePopup, lMode, lExpireDays))
            Catch ex As Exception
                DoAssert(ex)
            End Try

            Return bReturn
        Else

            Select Case lMode
                Case 1
                    ' Every mode logs the PC serial and how it was generated, the serial and
                    ' method stored in the file, the DLL and 64-bit flags and the licence number,
                    ' so the machine and file serials can be compared in the log.
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ErrorMsg, "Error 1, PCSer " & gblOptions.objLicenceInfo.PcSerialNo &
                        " PCGen: " & gblOptions.objLicenceInfo.PCSerialNoGenMethod &
                        " FileSer: " & gblOptions.objLicenceInfo.SerialNoInFile &
                        " FileGen: " & gblOptions.objLicenceInfo.SerialNoInFileGenMethod &
                        " NewDll: " & gblOptions.objLicenceInfo.NewDLL &
                        " 64: " & gblOptions.objLicenceInfo.IS64Bit &
                        " Lic: " & gblOptions.objLicenceInfo.m_lLicenceNo
                        )
                    Dim popup As New frmMsgBox(cUsrTxt.Txt("Licence Error"), cUsrTxt.Txt("Invalid Licence For This Machine"))
                    popup.ButtonText(1, cUsrTxt.Txt("Quit"))
                    ' Auto-closes after a timeout of 20 choosing button 1, so an unattended till
                    ' still ends on the Quit outcome.
                    popup.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                    popup.TopMost = True
                    popup.ShowDialog(m_ObjBaseForm)
                    popup.Dispose()
                    bRetVal = True

                Case 2
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ErrorMsg, "Error 2, PCSer: " & gblOptions.objLicenceInfo.PcSerialNo &
                        " PCGen: " & gblOptions.objLicenceInfo.PCSerialNoGenMethod &
                        " FileSer: " & gblOptions.objLicenceInfo.SerialNoInFile &
                        " FileGen: " & gblOptions.objLicenceInfo.SerialNoInFileGenMethod &
                        " NewDll: " & gblOptions.objLicenceInfo.NewDLL &
                        " 64: " & gblOptions.objLicenceInfo.IS64Bit &
                        " Lic: " & gblOptions.objLicenceInfo.m_lLicenceNo
                        )
                    Dim bOk As Boolean = False
                    If bOk = False Then
                        ' With no days left (lExpireDays 0 or below) the code entry box opens
                        ' straight away; with days left the user is first warned and may choose to
                        ' enter a code.
                        If lExpireDays < 1 Then
                            Dim box As New frmPaymentCodeEntry(gblOptions.objLicenceInfo.PcSerialNo, gblOptions.objLicenceInfo.m_lLicenceNo)
                            Dim szCode As String = String.Empty
                            Dim bUpdateLicence As Boolean = False
                            box.ShowDialog(m_ObjBaseForm)
                            ' The entry box can ask for the licence file to be reread; if that
                            ' leaves RemainingDays at 0 or more, the method returns False once the
                            ' box is disposed and no code is checked.
                            If box.UpdateSerial Then
                                UpdateSerial()
                                If gblOptions.objLicenceInfo.RemainingDays >= 0 Then
                                    bUpdateLicence = True
                                End If
                            End If

                            If box.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                szCode = box.ReturnString
                            End If
                            ' A licence the box reports as disabled makes the result True and
                            ' skips the code checks below.
                            If box.LicenceDisabled Then
                                bRetVal = True
                            End If
                            box.Dispose()
                            If bUpdateLicence Then
                                Return False
                            End If
                            If bRetVal = False Then
                                ' A pay code matches when the upper-cased entry equals CreateKey
                                ' of this PC's serial; it is then tied to this machine by copying
                                ' the PC serial and its generation method into the file fields,
                                ' stored upper-cased, written to Licence.Lic and read back.
                                If szCode.ToUpper = gblOptions.objLicenceInfo.CreateKey(gblOptions.objLicenceInfo.PcSerialNo) Then

                                    bOk = True
                                    gblOptions.objLicenceInfo.m_bPayCodeEntered = True
                                    gblOptions.objLicenceInfo.SerialNoInFile = gblOptions.objLicenceInfo.PcSerialNo
                                    gblOptions.objLicenceInfo.SerialNoInFileGenMethod = gblOptions.objLicenceInfo.PCSerialNoGenMethod
                                    gblOptions.objLicenceInfo.Paycode = szCode.ToUpper
                                    gblOptions.objLicenceInfo.UpdateFile(gblOptions.szAppPath & "Licence.Lic")
                                    UpdateSerial()
                                End If
                                ' The grace code counts once: if m_bExtraCodeEntered is already
                                ' set the user is told so, yet bOk still becomes True so no error
                                ' popup follows; the first time, the flag is saved to the file and
                                ' reread.
                                If szCode.ToUpper = gblOptions.objLicenceInfo.ExtraCode Then
                                    If gblOptions.objLicenceInfo.m_bExtraCodeEntered Then
                                        SafeShowMsgBox(cUsrTxt.Txt("Payment Code") & " " & gblOptions.objLicenceInfo.m_lLicenceNo, cUsrTxt.Txt("28 Days Grace Code Already Entered"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                        bOk = True
                                    Else
                                        bOk = True
                                        gblOptions.objLicenceInfo.m_bExtraCodeEntered = True
                                        gblOptions.objLicenceInfo.UpdateFile(gblOptions.szAppPath & "Licence.Lic")
                                        UpdateSerial()
                                    End If
                                End If


                                ' An entry matching neither code shows the rejected text with a
                                ' Quit button and returns True.
                                If bOk = False Then
                                    Dim popup As New frmMsgBox(cUsrTxt.Txt("Licence") & " " & gblOptions.objLicenceInfo.m_lLicenceNo,
                                                   cUsrTxt.Txt("Invalid Payment Code") & vbNewLine & szCode)
                                    popup.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton1)
                                    popup.ButtonText(1, cUsrTxt.Txt("Quit"))
                                    popup.TopMost = True
                                    popup.ShowDialog(m_ObjBaseForm)
                                    popup.Dispose()
                                    bRetVal = True
                                End If
                            End If
                        Else
                            ' In this branch lExpireDays is at least 1: a value of 1 gives "Day",
                            ' 2 or more gives "Days".
                            Dim szAdd As String = " " & cUsrTxt.Txt("Days")
                            If lExpireDays < 2 Then
                                szAdd = " " & cUsrTxt.Txt("Day")
                            End If
                            ' The day count is joined into the text before it reaches cUsrTxt.Txt,
                            ' so the whole sentence, number included, is what gets looked up.
                            Dim popup As New frmMsgBox(cUsrTxt.Txt("License") & " " & gblOptions.objLicenceInfo.m_lLicenceNo,
                                                         cUsrTxt.Txt("Payment Code Required In The Next " & lExpireDays & szAdd) & vbNewLine &
                                                           cUsrTxt.Txt("If Not Entered System Will Become Unusable"))
                            popup.ButtonText(1, cUsrTxt.Txt("OK"))
                            popup.ButtonText(2, cUsrTxt.Txt("Enter Code"))
                            ' No auto-close here, so the warning waits for the user.
                            popup.AutoCloseTimeOut = 0
                            popup.TopMost = True
                            popup.ShowDialog(m_ObjBaseForm)
                            ' Button 2 opens the entry box; button 1 just closes the warning and
                            ' the method returns False.
                            If popup.ButtonSelected = frmPopupBase.eButtonSelected.eButton2 Then
                                Dim box As New frmPaymentCodeEntry(gblOptions.objLicenceInfo.PcSerialNo, gblOptions.objLicenceInfo.m_lLicenceNo)
                                Dim szCode As String = String.Empty
                                box.AutoCloseTimeOut = 0
                                box.ShowDialog(m_ObjBaseForm)
                                If box.UpdateSerial Then
                                    UpdateSerial()
                                End If

                                If box.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                    szCode = box.ReturnString
                                End If
                                ' A disabled licence makes the result True and clears the code, so
                                ' the checks below are skipped.
                                If box.LicenceDisabled Then
                                    bRetVal = True
                                    szCode = String.Empty
                                End If
                                box.Dispose()
                                If bRetVal = False Then
                                    ' An empty entry, as from a cancelled box, counts as a failed
                                    ' code.
                                    If szCode.Length > 0 Then
                                        If szCode.ToUpper = gblOptions.objLicenceInfo.CreateKey(gblOptions.objLicenceInfo.PcSerialNo) Then

                                            bOk = True
                                            gblOptions.objLicenceInfo.m_bPayCodeEntered = True
                                            gblOptions.objLicenceInfo.SerialNoInFile = gblOptions.objLicenceInfo.PcSerialNo
                                            gblOptions.objLicenceInfo.SerialNoInFileGenMethod = gblOptions.objLicenceInfo.PCSerialNoGenMethod
                                            gblOptions.objLicenceInfo.Paycode = szCode.ToUpper
                                            gblOptions.objLicenceInfo.UpdateFile(gblOptions.szAppPath & "Licence.Lic")
                                            UpdateSerial()
                                        End If
                                        If szCode.ToUpper = gblOptions.objLicenceInfo.ExtraCode Then
                                            If gblOptions.objLicenceInfo.m_bExtraCodeEntered Then
                                                SafeShowMsgBox(cUsrTxt.Txt("Payment Code") & " " & gblOptions.objLicenceInfo.m_lLicenceNo, cUsrTxt.Txt("28 Days Grace Code Already Entered"), 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                                bOk = True
                                            Else
                                                bOk = True
                                                gblOptions.objLicenceInfo.m_bExtraCodeEntered = True
                                                gblOptions.objLicenceInfo.UpdateFile(gblOptions.szAppPath & "Licence.Lic")
                                                UpdateSerial()
                                            End If
                                        End If
                                    Else
                                        bOk = False
                                    End If ' length>0

                                    ' A failed code during the warning period only shows an OK
                                    ' message; bRetVal stays False, so the till keeps running
                                    ' until the days run out.
                                    If bOk = False Then
                                        Dim popup2 As New frmMsgBox(cUsrTxt.Txt("License") & " " & gblOptions.objLicenceInfo.m_lLicenceNo,
                                                                     cUsrTxt.Txt("Invalid Payment Code"))
                                        popup2.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton1)
                                        popup2.initOK()
                                        popup2.TopMost = True
                                        popup2.ShowDialog(m_ObjBaseForm)
                                        popup2.Dispose()
                                    End If 'ok=false
                                End If
                            End If

                            ' The warning is disposed only after the entry flow, since its
                            ' ButtonSelected was read above.
                            popup.Dispose()

                        End If
                    End If 'bok=false

                Case 3
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ErrorMsg, "Error 3, PCSer: " & gblOptions.objLicenceInfo.PcSerialNo &
                        " PCGen: " & gblOptions.objLicenceInfo.PCSerialNoGenMethod &
                        " FileSer: " & gblOptions.objLicenceInfo.SerialNoInFile &
                        " FileGen: " & gblOptions.objLicenceInfo.SerialNoInFileGenMethod &
                        " NewDll: " & gblOptions.objLicenceInfo.NewDLL &
                        " 64: " & gblOptions.objLicenceInfo.IS64Bit &
                        " Lic: " & gblOptions.objLicenceInfo.m_lLicenceNo
                        )
                    Dim popup As New frmMsgBox(cUsrTxt.Txt("License Error") & " " & gblOptions.objLicenceInfo.m_lLicenceNo,
                                                 cUsrTxt.Txt("Invalid License"))
                    popup.ButtonText(1, cUsrTxt.Txt("Quit"))
                    popup.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                    popup.TopMost = True
                    popup.ShowDialog(m_ObjBaseForm)
                    popup.Dispose()
                    bRetVal = True

                Case 4
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ErrorMsg, "Error 4, PCSer: " & gblOptions.objLicenceInfo.PcSerialNo &
                       " PCGen: " & gblOptions.objLicenceInfo.PCSerialNoGenMethod &
                       " FileSer: " & gblOptions.objLicenceInfo.SerialNoInFile &
                       " FileGen: " & gblOptions.objLicenceInfo.SerialNoInFileGenMethod &
                       " NewDll: " & gblOptions.objLicenceInfo.NewDLL &
                       " 64: " & gblOptions.objLicenceInfo.IS64Bit &
                       " Lic: " & gblOptions.objLicenceInfo.m_lLicenceNo
                       )
                    Dim szReason As String
                    ' A clock earlier than the licence start date shows the date the licence
                    ' becomes active; otherwise the message says the date has been adjusted.
                    If DateTime.Now < gblOptions.objLicenceInfo.m_dtStartDate Then
                        szReason = cUsrTxt.Txt("License Active From #1", {cUtilities.MakeDate(gblOptions.objLicenceInfo.m_dtStartDate)})
                    Else
                        szReason = cUsrTxt.Txt("Date Has Been Adjusted")
                    End If
                    Dim popup As New frmMsgBox(cUsrTxt.Txt("License Error") & " " & gblOptions.objLicenceInfo.m_lLicenceNo, szReason)
                    popup.ButtonText(1, cUsrTxt.Txt("Quit"))
                    popup.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                    popup.TopMost = True
                    popup.ShowDialog(m_ObjBaseForm)
                    popup.Dispose()
                    bRetVal = True

                Case 5
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ErrorMsg, "Error 5, PCSer: " & gblOptions.objLicenceInfo.PcSerialNo &
                       " PCGen: " & gblOptions.objLicenceInfo.PCSerialNoGenMethod &
                       " FileSer: " & gblOptions.objLicenceInfo.SerialNoInFile &
                       " FileGen: " & gblOptions.objLicenceInfo.SerialNoInFileGenMethod &
                       " NewDll: " & gblOptions.objLicenceInfo.NewDLL &
                       " 64: " & gblOptions.objLicenceInfo.IS64Bit &
                       " Lic: " & gblOptions.objLicenceInfo.m_lLicenceNo
                       )
                    Dim popup As New frmMsgBox(cUsrTxt.Txt("Licence Error") & " " & gblOptions.objLicenceInfo.m_lLicenceNo, cUsrTxt.Txt("Invalid Product Licence For This Machine"))
                    popup.ButtonText(1, cUsrTxt.Txt("Quit"))
                    popup.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                    popup.TopMost = True
                    popup.ShowDialog(m_ObjBaseForm)
                    popup.Dispose()
                    bRetVal = True

                Case 6
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ErrorMsg, "Error 6, PCSer: " & gblOptions.objLicenceInfo.PcSerialNo &
                       " PCGen: " & gblOptions.objLicenceInfo.PCSerialNoGenMethod &
                       " FileSer: " & gblOptions.objLicenceInfo.SerialNoInFile &
                       " FileGen: " & gblOptions.objLicenceInfo.SerialNoInFileGenMethod &
                       " NewDll: " & gblOptions.objLicenceInfo.NewDLL &
                       " 64: " & gblOptions.objLicenceInfo.IS64Bit &
                       " Lic: " & gblOptions.objLicenceInfo.m_lLicenceNo
                       )
                    ' The licence number fills the #1 placeholder of the title text.
                    Dim popup As New frmMsgBox(cUsrTxt.Txt("License #1", {CStr(gblOptions.objLicenceInfo.m_lLicenceNo)}), cUsrTxt.Txt("License Has Been Disabled Please Contact Support"))
                    popup.ButtonText(1, cUsrTxt.Txt("Quit"))
                    popup.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                    popup.TopMost = True
                    popup.ShowDialog(m_ObjBaseForm)
                    popup.Dispose()
                    bRetVal = True
            End Select

            Return bRetVal
        End If
    End Function

    ''' <summary>
    ''' Runs the payment code entry on request and reports the outcome in a KEYRETURN_STRUCT:
    ''' ResultOK by default, ResultError with title and message when already registered or when the
    ''' grace code is reused, AppKill when the licence is disabled.
    ''' </summary>
    Private Function EnterPaymentCode() As KEYRETURN_STRUCT
        Dim bCodeEntered As Boolean = False
        Dim udtKeyData As New KEYRETURN_STRUCT
        udtKeyData.iRetCode = EngineEnums.eNumRetCode.ResultOK
        udtKeyData.szText = String.Empty

        ' Registered means a pay code was entered and the serial saved in the file still equals
        ' this PC's serial; a pay code bound to another machine serial does not count.
        If gblOptions.objLicenceInfo.m_bPayCodeEntered Then
            If gblOptions.objLicenceInfo.PcSerialNo = gblOptions.objLicenceInfo.SerialNoInFile Then
                bCodeEntered = True
            End If
        End If

        If bCodeEntered = False Then
            Dim bOk As Boolean = False
            Dim box As New frmPaymentCodeEntry(gblOptions.objLicenceInfo.PcSerialNo, gblOptions.objLicenceInfo.m_lLicenceNo)
            Dim szCode As String = String.Empty

            ' Auto-close is switched off so the box waits for the user.
            box.AutoCloseTimeOut = 0
            box.ShowDialog(m_ObjBaseForm)
            If box.UpdateSerial Then
                UpdateSerial()
            End If

            If box.DialogResult = System.Windows.Forms.DialogResult.OK Then
                szCode = box.ReturnString
            End If
            ' A disabled licence clears the entry and asks the caller to close the application.
            If box.LicenceDisabled Then
                szCode = String.Empty
                udtKeyData.iRetCode = EngineEnums.eNumRetCode.AppKill
            End If
            box.Dispose()
            box = Nothing

            If szCode.Length > 0 Then
                ' The pay code is compared and stored as typed, without upper-casing, while the
                ' grace code below is compared upper-cased.
                If szCode = gblOptions.objLicenceInfo.CreateKey(gblOptions.objLicenceInfo.PcSerialNo) Then

                    bOk = True
                    gblOptions.objLicenceInfo.m_bPayCodeEntered = True
                    gblOptions.objLicenceInfo.SerialNoInFile = gblOptions.objLicenceInfo.PcSerialNo
                    gblOptions.objLicenceInfo.SerialNoInFileGenMethod = gblOptions.objLicenceInfo.PCSerialNoGenMethod
                    gblOptions.objLicenceInfo.Paycode = szCode
                    gblOptions.objLicenceInfo.UpdateFile(gblOptions.szAppPath & "Licence.Lic")
                    UpdateSerial()
                End If
                If szCode.ToUpper = gblOptions.objLicenceInfo.ExtraCode Then
                    ' A repeated grace code is reported back as ResultError with a message for the
                    ' caller to show, instead of a popup here.
                    If gblOptions.objLicenceInfo.m_bExtraCodeEntered Then
                        udtKeyData.iRetCode = EngineEnums.eNumRetCode.ResultError
                        udtKeyData.szText = cUsrTxt.Txt("28 Days Grace Code Already Entered")
                        udtKeyData.szMsgBoxTitleText = cUsrTxt.Txt("Payment Code")
                        bOk = True
                    Else
                        bOk = True
                        gblOptions.objLicenceInfo.m_bExtraCodeEntered = True
                        gblOptions.objLicenceInfo.UpdateFile(gblOptions.szAppPath & "Licence.Lic")
                        UpdateSerial()
                    End If
                End If

                ' An unmatched code shows a popup with no auto-close, and the returned code stays
                ' ResultOK with empty text.
                If bOk = False Then
                    Dim popup As New frmMsgBox(cUsrTxt.Txt("License") & " " & gblOptions.objLicenceInfo.m_lLicenceNo, cUsrTxt.Txt("Invalid Payment Code"))
                    popup.ButtonText(1, cUsrTxt.Txt("Quit"))
                    popup.TopMost = True
                    popup.ShowDialog(m_ObjBaseForm)
                    popup.Dispose()
                End If
            End If
        Else
            udtKeyData.iRetCode = EngineEnums.eNumRetCode.ResultError
            udtKeyData.szText = cUsrTxt.Txt("Software Is Already Registered")
            udtKeyData.szMsgBoxTitleText = cUsrTxt.Txt("Payment Code")
        End If

        Return udtKeyData
    End Function

    ''' <summary>
    ''' Downloads chkdsk.exe into the Windows System32 folder through the update checker when the
    ''' file is not there.
    ''' </summary>
    Private Sub CheckForChkDsk()

        ' The proxy interface settings supply the address, login, port and proxy flags the update
        ' checker connects with.
        Dim udtPrxInterface As EposDatabase.cInterfaces.cProxyInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eProxyInterface)

        Dim objUpdatesChecker As cCheckForUpdates = New cCheckForUpdates(gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.ConnectionToUpdateServerUsesSSL),
                                                                         udtPrxInterface.Address,
                                                                         udtPrxInterface.UserName,
                                                                         udtPrxInterface.Password,
                                                                         udtPrxInterface.Domain,
                                                                         udtPrxInterface.Port,
                                                                         gblOptions.szVersionString,
                                                                         udtPrxInterface.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUsesSocks5),
                                                                         udtPrxInterface.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUseSystemWideProxy),
                                                                         udtPrxInterface.Flag1(EposDatabase.cInterfaces.cProxyInterface.eProxyFlags.eUseSysLoginDetails),
                                                                         False)

        ' The folder comes from the SystemRoot environment variable, so it follows wherever
        ' Windows is installed.
        Dim szChkDskFileLocation = Environment.GetEnvironmentVariable("SystemRoot") & "\System32"
        Dim bCheckForChkDskExe = EposDatabase.cUtilities.FileExists(szChkDskFileLocation & "\chkdsk.exe")
        If bCheckForChkDskExe = False Then
            ' Fetches the file from the update domain into the System32 folder; nothing is fetched
            ' when chkdsk.exe already exists.
            objUpdatesChecker.GetFile("chkdsk.exe", "", szChkDskFileLocation, Nothing,
                                      "ChkDsk.Exe", String.Empty, Nothing, gblOptions.szPosUpdatesDomain, 0, cCheckForUpdates.cServerFileInfo.eFileType.eUnknown)
        End If
    End Sub


    ''' <summary>
    ''' Reads the licence file again after it was rewritten (a pay code, a grace code or licence
    ''' data from the server), so the licence details the till checks are the new ones.
    ''' </summary>
    Private Sub UpdateSerial()
        gblOptions.objLicenceInfo.PopulateMembers(gblOptions.szAppPath & "Licence.Lic")
        ' Logged at error level so each reread shows in the error log with the licence number and
        ' RemainingDays.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ErrorMsg, "Licence Reread: " & gblOptions.objLicenceInfo.m_lLicenceNo & " Days: " & gblOptions.objLicenceInfo.RemainingDays)
    End Sub

    ''' <summary>
    ''' Asks the file import service about this till's licence. Licence data the service sends is
    ''' written to the licence file and read again. With bAutoDiscover the service also names the
    ''' web services' address, and the four service URLs are set from it and saved. The next
    ''' automatic check is put an hour ahead.
    ''' </summary>
    Private Sub CheckLicenceFile(ByVal bAutoDiscover As Boolean)
        ' Set before the checks below, so even a call that exits early pushes the next check an
        ' hour ahead.
        m_dtLastAutoDiscoverCheck = Date.Now.AddHours(1)
        ' Nothing is sent until the options are loaded and both this till's record and the licence
        ' object exist.
        If cGlobalOptions.OptionsInitalized = False OrElse gblOptions.cThisECR Is Nothing OrElse gblOptions.objLicenceInfo Is Nothing Then Exit Sub

        Dim objRequests As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        ' One request carries the licence number, PC serial and its generation method, pay code
        ' and grace code state, the day counts, the version and TLS support.
        Dim objResult As cEPOSFileImportRequests.CheckLicenceResult = objRequests.CheckLicenceFile(cFunctions.eFileTypes.eAutoDis, gblOptions.objLicenceInfo.m_lLicenceNo, gblOptions.objLicenceInfo.PcSerialNo, gblOptions.objLicenceInfo.m_bPayCodeEntered,
                            gblOptions.objLicenceInfo.Paycode, gblOptions.szVersionString, gblOptions.objLicenceInfo.DaysToExpire, gblOptions.objLicenceInfo.m_bExtraCodeEntered, CInt(gblOptions.objLicenceInfo.PCSerialNoGenMethod), gblOptions.objLicenceInfo.RemainingDays, gblOptions.bDotNet4Compatable, gblOptions.eTLS12Status)
        ' The request object is disposed once the result has been taken from it.
        objRequests.Dispose()
        ' With no result, the licence file and the service URLs are left as they were.
        If objResult Is Nothing Then Exit Sub

        If objResult.FileLength > 0 AndAlso objResult.Data IsNot Nothing Then
            ' Licence data is written only when the result has a length and data, and the file is
            ' reread only when WriteDataFromServer reports success.
            If gblOptions.objLicenceInfo.WriteDataFromServer(gblOptions.szAppPath, objResult.Data) Then UpdateSerial()
        End If

        If bAutoDiscover AndAlso objResult.WebServiceURL IsNot Nothing AndAlso objResult.WebServiceURL.Length > 0 Then
            Dim szURL As String = objResult.WebServiceURL
            ' A base address without a trailing slash gets one, so each service name becomes its
            ' own path segment instead of being glued to the last one.
            If Not szURL.EndsWith("/") Then szURL &= "/"
            cGlobalOptions.GetOption.FileImportServiceURL = szURL & "FileImportService"
            cGlobalOptions.GetOption.SalesPostingServiceURL = szURL & "EposDataImport"
            cGlobalOptions.GetOption.LoyaltyWebServiceURL = szURL & "LoyaltyWebService"
            cGlobalOptions.GetOption.WebOrdersServiceURL = szURL & "StockNetAPI"
            ' Saved so the new service URLs are kept for later runs.
            cGlobalOptions.SaveOptions()
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.Interfaces, "AutoDiscovery " & szURL)
        End If
    End Sub
End Class
