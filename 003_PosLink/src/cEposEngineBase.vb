' Handles three function-key actions on the POS engine: reprinting the last receipt, changing
' options in the terminal's configuration record, and opening the time and attendance screen. Each
' action builds its flag set from a cFunctionsRec and returns a KEYRETURN_STRUCT whose texts start
' empty. Receipt reprints go through GetPrinterFromFlag, which turns a printer flag into a checked
' printer number. Configuration edits always change the live gblOptions.cThisECR record; only when
' the permanent-change flag is set do they also copy each value to a separately loaded record and
' save it. After an edit, the status bar and layout are refreshed from the live record.
Option Strict Off
Option Explicit On

Imports EposDatabase
Imports EposComms
Imports System.IO
Imports CustomControl
Imports Microsoft.VisualBasic.CallType
Imports System.Drawing.Point
Imports System.Drawing
Imports System.Windows.Forms


Partial Public Class cEposEngine
    Inherits cEngineBase


    ''' <summary>
    ''' Turns a function's printer flag into a printer number and checks that number against the
    ''' printer cache. The result carries m_bError and m_szError. m_szError starts empty, so a
    ''' cancelled selection dialog or a selection below 1 comes back as an error with no message
    ''' text.
    ''' </summary>
    Private Function GetPrinterFromFlag(ByVal iPrinterFlag As Integer) As cGetPrinterFromFlagResult
        Dim rVal As cGetPrinterFromFlagResult
        Dim objPrinters As cPrinters
        Dim frmNetworkPrinters As frmEnquiry

        rVal = New cGetPrinterFromFlagResult
        rVal.m_szError = String.Empty

        ' Used only for the FindCache lookup in the final check.
        objPrinters = New EposDatabase.cPrinters


        ' Flag -1 asks the user to pick a network printer. Flag 0 uses this terminal's own receipt
        ' printer. Any other value is taken as the printer number and is left to the check below.
        Select Case iPrinterFlag
            Case -1
                ' Opens the network printer enquiry for this terminal. The selected offset is
                ' taken directly as the printer number.
                frmNetworkPrinters = New frmEnquiry(frmEnquiry.eEnquiryType.ePrintNetworkReceipts, gblOptions.cThisECR, -1, -1, False, False, Nothing)
                frmNetworkPrinters.ShowDialog(m_ObjBaseForm)
                If frmNetworkPrinters.DialogResult = Windows.Forms.DialogResult.OK Then
                    rVal.m_lPrinterNo = CInt(frmNetworkPrinters.SelectedOffset)
                    ' A selection below 1 counts as a failure, just like cancelling the dialog,
                    ' and neither case sets a message.
                    If rVal.m_lPrinterNo < 1 Then
                        rVal.m_bError = True
                    End If
                Else
                    rVal.m_bError = True
                End If
                ' The dialog is disposed only after SelectedOffset and DialogResult have been read
                ' from it.
                frmNetworkPrinters.Dispose()
                frmNetworkPrinters = Nothing

            Case 0
                ' A terminal whose ReceiptPrinter is 0 or less has no local printer, and this is
                ' the only branch that explains the failure to the user.
                If gblOptions.cThisECR.ReceiptPrinter > 0 Then
                    rVal.m_lPrinterNo = gblOptions.cThisECR.ReceiptPrinter
                Else
                    rVal.m_bError = True
                    rVal.m_szError = cUsrTxt.Txt("No Local Printer Setup")
                End If

            Case Else
                ' Any other value is used as the printer number. For example, flag 5 becomes
                ' printer 5 and is then looked up in the cache. A flag of -2 also lands here,
                ' gives printer -2, and fails below with "No Printer Defined".
                rVal.m_lPrinterNo = iPrinterFlag
        End Select

        ' The cache check runs only if the flag step succeeded, so an earlier message is never
        ' overwritten.
        If rVal.m_bError = False Then
            If rVal.m_lPrinterNo > 0 Then
                ' FindCache returning Nothing means the number is not in the printer network. The
                ' number is passed as the argument of the translated text.
                If objPrinters.FindCache(rVal.m_lPrinterNo) Is Nothing Then
                    rVal.m_bError = True
                    rVal.m_szError = cUsrTxt.Txt("Printer #1 Not Found In Printer Network", CStr(rVal.m_lPrinterNo))
                End If
            Else
                rVal.m_bError = True
                rVal.m_szError = cUsrTxt.Txt("No Printer Defined")
            End If
        End If

        Return rVal

    End Function


    ''' <summary>
    ''' Reprints the receipt saved in Receipts\LastReceipt.txt under the app path. The number of
    ''' passes is read from PrintTrys.txt. Each pass resolves the printer, reloads the receipt from
    ''' disk, and prints it, retrying until the print succeeds or the user cancels. The first pass
    ''' that ends in ResultError stops the remaining passes.
    ''' </summary>
    Private Function PrintReceipt_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim rVal As KEYRETURN_STRUCT
        Dim szLastReceipt As String
        Dim szPrintTrys As String
        Dim lPrintTrys As Integer
        Dim lCount As Integer
        Dim objReceipt As cPrintDocument

        rVal = New KEYRETURN_STRUCT

        rVal.szJournalText = String.Empty
        rVal.szText = String.Empty

        Dim objFlags As FunctionFlags.cPrintReceipt

        objFlags = New FunctionFlags.cPrintReceipt(objRec)
        ' This file must exist before anything else is attempted. Without it the function returns
        ' ResultError with "No Last Receipt To Print".
        szLastReceipt = gblOptions.szAppPath & "Receipts\LastReceipt.txt"

        If cUtilities.FileExists(szLastReceipt) Then

            ' One pass is the default when PrintTrys.txt is missing, empty or unreadable.
            lPrintTrys = 1
            szPrintTrys = gblOptions.szAppPath & "PrintTrys.txt"

            If cUtilities.FileExists(szPrintTrys) Then
                Dim objFileStream As StreamReader

                ' Only the first line of PrintTrys.txt is read. A file holding "3" gives three
                ' passes.
                objFileStream = cUtilities.OpenFileStreamReader(szPrintTrys)
                If objFileStream IsNot Nothing Then
                    Dim szInputLine As String

                    szInputLine = objFileStream.ReadLine()

                    ' ReadLine returns Nothing on an empty file, so the default of 1 is kept in
                    ' that case.
                    If szInputLine IsNot Nothing Then
                        Try
                            ' Text that cannot be converted throws, and the catch below falls back
                            ' to a single pass.
                            lPrintTrys = CLng(szInputLine)
                        Catch ex As Exception
                            lPrintTrys = 1
                        End Try
                    End If
                    ' The reader is closed only when it was opened. A failed open leaves the count
                    ' at 1.
                    cUtilities.CloseStreamReader(objFileStream)
                End If
            End If

            'We can print many copies
            For lCount = 1 To lPrintTrys
                Dim objGetPrinterFromFlagResult As cGetPrinterFromFlagResult
                ' The printer is resolved inside the loop. With flag -1, the network printer
                ' dialog therefore appears once for each pass.
                objGetPrinterFromFlagResult = GetPrinterFromFlag(objFlags.m_lPrinter)

                If objGetPrinterFromFlagResult.m_bError = False Then

                    ' The receipt is deserialized again on every pass. Each copy therefore starts
                    ' from the stored PrintCount and raises it by one, rather than adding to the
                    ' previous pass's object.
                    objReceipt = cPrintDocument.DeSerialize(szLastReceipt)
                    If objReceipt IsNot Nothing Then
                        objReceipt.PrintCount += 1
                        objReceipt.DocDesc = "Print Receipt Function"
                        objReceipt.PrinterNo = objGetPrinterFromFlagResult.m_lPrinterNo
                        ' OnlyPrintCopyNo is set to 1 on each reprinted document.
                        objReceipt.OnlyPrintCopyNo = 1

                        ' Prices are hidden when the function's eHidePrices flag is set.
                        objReceipt.HidePrices = objFlags.GetFlag(FunctionFlags.cPrintReceipt.Flags.eHidePrices)

                        Dim bPrinted As Boolean = False
                        Dim ePrintEmail As cPrinting.eNumSendType = cPrinting.eNumSendType.ePrinter
                        Dim szPrintEmailAddress As String = String.Empty 'Depricated
                        Dim objResult As cPrinting.cPrintResult
                        Dim objTrans As cTransaction = Nothing

                        ' No transaction is passed here. ePrintEmail starts as ePrinter and the
                        ' address as empty when the call is made.
                        GetPrintEmailType(objTrans, ePrintEmail, szPrintEmailAddress, bUnattended)
                        ' Repeats the print until it succeeds or the user picks Cancel. A printer
                        ' that keeps failing keeps showing the error box, because only Cancel
                        ' leaves the loop with an error.
                        While bPrinted = False
                            objResult = cPrinting.PrintTheDocument(objReceipt, False, ePrintEmail, szPrintEmailAddress, gblOptions.cThisECR, 1)
                            If objResult.Printed = False Then
                                ' Only eButton2 (Cancel) ends the retries, with ResultError. Any
                                ' other answer sends the same document to PrintTheDocument again.
                                If SafeShowMsgBox("Printer Error", objResult.ErrorMessage, 30, "Retry", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                                    bPrinted = True
                                    rVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                                End If
                            Else
                                bPrinted = True
                                ' UpdateLastReceipt is called only after a successful print and
                                ' receives the app path.
                                objReceipt.UpdateLastReceipt(gblOptions.szAppPath)
                                rVal.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                rVal.szText = String.Empty
                            End If
                        End While

                    Else
                        ' A receipt file that exists but cannot be deserialized gives this error
                        ' and ends the loop.
                        rVal.bResetFunctionBarPage = False
                        rVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                        rVal.szText = cUsrTxt.Txt("Failed To Load LastReceipt")
                    End If
                Else
                    ' Passes on the printer lookup's message. This text is empty when the network
                    ' printer dialog was cancelled.
                    rVal.szText = objGetPrinterFromFlagResult.m_szError
                    rVal.bResetFunctionBarPage = False
                    rVal.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If

                ' The first failed pass stops the rest. For example, with three passes where the
                ' second is cancelled, the third is never tried and ResultError is returned.
                If rVal.iRetCode = EngineEnums.eNumRetCode.ResultError Then Exit For
            Next

        Else
            rVal.bResetFunctionBarPage = False
            rVal.iRetCode = EngineEnums.eNumRetCode.ResultError
            rVal.szText = cUsrTxt.Txt("No Last Receipt To Print")
        End If

        Return rVal

    End Function

    ''' <summary>
    ''' Applies one terminal option chosen by the function's flags, using the value entered in
    ''' frmEditTerminalConfigOptions. The live gblOptions.cThisECR is always updated. Each value is
    ''' also copied to a persisted terminal record, which is saved afterwards, when ePermanentChange
    ''' is set and that record loads. Then the screen is refreshed, and a journal entry is written
    ''' whenever a branch set journal text.
    ''' </summary>
    Private Function EditTerminalConfig_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objCurrentClerk As cClerkRec, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim rVal As KEYRETURN_STRUCT

        rVal = New KEYRETURN_STRUCT

        rVal.szJournalText = String.Empty
        rVal.szText = String.Empty

        Dim objFlags As FunctionFlags.cEditTerminalConfig

        objFlags = New FunctionFlags.cEditTerminalConfig(objRec)
        ' eNone does nothing: no dialog is shown and the blank rVal is returned.
        Select Case objFlags.m_eOption
            Case cECRRec.eChangeFlagOptions.eNone
            Case Else
                Dim frmConfigOptions As frmEditTerminalConfigOptions

                ' The option and its first string value decide what the dialog asks for.
                frmConfigOptions = New frmEditTerminalConfigOptions(objFlags.m_eOption, objFlags.m_szStringVal1)

                ' Some options need no question. Forcing OK here sends them down the same apply
                ' path as a confirmed dialog.
                If frmConfigOptions.DontDisplayDialog Then
                    'The requirements for a selection less complex than a y / n / streen screen was made only and long after at a point
                    'where it would require much code reveiw and testing to consider adding a different type of decision screen
                    frmConfigOptions.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    ' The dialog closes itself after the global dialog timeout. Any result other
                    ' than OK leaves every setting as it was.
                    frmConfigOptions.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    frmConfigOptions.ShowDialog(m_ObjBaseForm)
                End If
                If frmConfigOptions.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim objEcrToSaveTo As cTerminalConfig = Nothing
                    Dim objEcrAtOtherLocationToSaveTo As cECRRec = Nothing
                    ' For a permanent change, the stored terminal record is loaded so each new
                    ' value can be copied into it and saved after the switch below.
                    If objFlags.GetFlag(FunctionFlags.cEditTerminalConfig.Flags.ePermanentChange) Then
                        'The code crashes if you try and save a partially populated cEcrRec which is ok since it will have the current this ecr data
                        'because it is querying the other ecr but it reality the changes should be being made this ecr first. So for example there could
                        'be two ecr's theat both change prices for the same things. So first reload the data for the other ecr.
                        objEcrToSaveTo = New cTerminalConfig
                        ' When Find returns False, LoadEcrRec is not called and the record stays
                        ' Nothing. Every branch below then changes only the live record.
                        If objEcrToSaveTo.Find("", True) Then
                            objEcrToSaveTo.LoadEcrRec(gblOptions.szAppPath, objEcrAtOtherLocationToSaveTo)
                        End If
                        ' The config object is closed here, but it is kept and used again for
                        ' SaveEcrRec once the changes have been applied.
                        objEcrToSaveTo.Close()
                    End If
                    Dim szClerk As String
                    ' A missing clerk is logged as an empty name rather than dereferenced.
                    If objCurrentClerk Is Nothing Then
                        szClerk = String.Empty
                    Else
                        szClerk = objCurrentClerk.Description
                    End If
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosMethodTrace, "In EditTerminalConfig Clerk: " & szClerk & " Option: " & CStr(objFlags.m_eOption) & " PermChange: " & CStr(objFlags.GetFlag(FunctionFlags.cEditTerminalConfig.Flags.ePermanentChange)))
                    Dim szJnlText As String = String.Empty
                    ' Each branch follows the same order: build the journal text, set the live
                    ' value from the dialog, act on it if needed, and then copy the live value,
                    ' not the dialog value, into the persisted record when one was loaded.
                    Select Case objFlags.m_eOption
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP1
                            ' Options KP1 to KP16 map to index 1 to 16 through SetEnabledKp.
                            SetEnabledKp(szJnlText, 1, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP2
                            SetEnabledKp(szJnlText, 2, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP3
                            SetEnabledKp(szJnlText, 3, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP4
                            SetEnabledKp(szJnlText, 4, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP5
                            SetEnabledKp(szJnlText, 5, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP6
                            SetEnabledKp(szJnlText, 6, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP7
                            SetEnabledKp(szJnlText, 7, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP8
                            SetEnabledKp(szJnlText, 8, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP9
                            SetEnabledKp(szJnlText, 9, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP10
                            SetEnabledKp(szJnlText, 10, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP11
                            SetEnabledKp(szJnlText, 11, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP12
                            SetEnabledKp(szJnlText, 12, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP13
                            SetEnabledKp(szJnlText, 13, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP14
                            SetEnabledKp(szJnlText, 14, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP15
                            SetEnabledKp(szJnlText, 15, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKP16
                            SetEnabledKp(szJnlText, 16, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV1
                            ' Options KV1 to KV16 map to index 1 to 16 through SetEnabledKv.
                            SetEnabledKv(szJnlText, 1, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV2
                            SetEnabledKv(szJnlText, 2, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV3
                            SetEnabledKv(szJnlText, 3, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV4
                            SetEnabledKv(szJnlText, 4, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV5
                            SetEnabledKv(szJnlText, 5, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV6
                            SetEnabledKv(szJnlText, 6, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV7
                            SetEnabledKv(szJnlText, 7, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV8
                            SetEnabledKv(szJnlText, 8, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV9
                            SetEnabledKv(szJnlText, 9, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV10
                            SetEnabledKv(szJnlText, 10, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV11
                            SetEnabledKv(szJnlText, 11, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV12
                            SetEnabledKv(szJnlText, 12, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV13
                            SetEnabledKv(szJnlText, 13, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV14
                            SetEnabledKv(szJnlText, 14, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV15
                            SetEnabledKv(szJnlText, 15, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eEnableDisableKV16
                            SetEnabledKv(szJnlText, 16, frmConfigOptions, objEcrAtOtherLocationToSaveTo)
                        Case cECRRec.eChangeFlagOptions.eDisableBeep
                            szJnlText = "DisableBeep " & cUtilities.BoolToYesNO(frmConfigOptions.BoolValue)
                            ' BoolValue set to True gives journal text "DisableBeep" followed by
                            ' the BoolToYesNO form of True, and the flag is set on the live
                            ' record.
                            gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.eDisableBeep, frmConfigOptions.BoolValue)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.SetFlag1(cECRRec.eFlags1.eDisableBeep, gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableBeep))
                            End If
                        Case cECRRec.eChangeFlagOptions.eScaleLink
                            ' This branch changes only the in-memory scale device's comms mode.
                            ' Nothing is copied to the persisted record, even for a permanent
                            ' change.
                            If frmConfigOptions.BoolValue Then
                                szJnlText = "ScaleLink Serial"
                                gblOptions.objScaleDevice.m_eCommsMode = cExternalDevicesRec.eCommsMode.eSerialPort
                            Else
                                szJnlText = "ScaleLink None"
                                gblOptions.objScaleDevice.m_eCommsMode = cExternalDevicesRec.eCommsMode.eNotSetUp
                            End If
                        Case cECRRec.eChangeFlagOptions.eTablePlanAsScreenSaver
                            szJnlText = "TablePlan As Screen saver " & cUtilities.BoolToYesNO(frmConfigOptions.BoolValue)
                            gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.eTablePlanAsScreenSaver, frmConfigOptions.BoolValue)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.SetFlag1(cECRRec.eFlags1.eTablePlanAsScreenSaver, gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eTablePlanAsScreenSaver))
                            End If
                        Case cECRRec.eChangeFlagOptions.eTenderingDisabled
                            szJnlText = "Tendering Disabled " & cUtilities.BoolToYesNO(frmConfigOptions.BoolValue)
                            gblOptions.cThisECR.SetFlag2(cECRRec.eFlags2.eTenderingDisabled, frmConfigOptions.BoolValue)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.SetFlag2(cECRRec.eFlags2.eTenderingDisabled, gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eTenderingDisabled))
                            End If
                        Case cECRRec.eChangeFlagOptions.eExitExplorer
                            szJnlText = "Exit Explorer " & cUtilities.BoolToYesNO(frmConfigOptions.BoolValue)
                            gblOptions.cThisECR.SetFlag3(cECRRec.eFlags3.eExitExplorer, frmConfigOptions.BoolValue)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.SetFlag3(cECRRec.eFlags3.eExitExplorer, gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.eExitExplorer))
                            End If
                        Case cECRRec.eChangeFlagOptions.eNoSaleDisabled
                            szJnlText = "No Sale Disabled " & cUtilities.BoolToYesNO(frmConfigOptions.BoolValue)
                            gblOptions.cThisECR.SetFlag3(cECRRec.eFlags3.eNoSaleDisabled, frmConfigOptions.BoolValue)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.SetFlag3(cECRRec.eFlags3.eNoSaleDisabled, gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.eNoSaleDisabled))
                            End If
                        Case cECRRec.eChangeFlagOptions.eDefaultKeyboard
                            szJnlText = "Default Keyboard " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.DefaultKeyboardLevel = frmConfigOptions.LongValue
                            ' The main keyboard is rebuilt at once with the new level, so the
                            ' change shows without waiting for the next logon.
                            SafeInitMainKeyboard(gblOptions.cThisECR.DefaultKeyboardLevel, True, False, False, objTrans, 1)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.DefaultKeyboardLevel = gblOptions.cThisECR.DefaultKeyboardLevel
                            End If
                        Case cECRRec.eChangeFlagOptions.eDefaultPriceLevel
                            szJnlText = "Default Price Lvl " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.DefaultPriceLevel = frmConfigOptions.LongValue
                            ' The price level status is recalculated immediately against the
                            ' current transaction, clerk and displays.
                            UpdatePriceLevelStatus(objJournal, objTrans, True, objCurrentClerk, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.DefaultPriceLevel = gblOptions.cThisECR.DefaultPriceLevel
                            End If
                        Case cECRRec.eChangeFlagOptions.eIRCLocation
                            szJnlText = "IRC Location " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.EcrLocation = frmConfigOptions.LongValue
                            ' UpdateIRCLocation is called right after the new location is stored
                            ' on the live record.
                            UpdateIRCLocation()
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.EcrLocation = gblOptions.cThisECR.EcrLocation
                            End If
                        Case cECRRec.eChangeFlagOptions.eScreenSaverStartTime
                            szJnlText = "Screen Saver Start Time " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.ScreenSaverTimeout = frmConfigOptions.LongValue
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.ScreenSaverTimeout = gblOptions.cThisECR.ScreenSaverTimeout
                            End If
                        Case cECRRec.eChangeFlagOptions.eQSRMode
                            If frmConfigOptions.BoolValue Then
                                szJnlText = "Quick Service Mode ON"
                                gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.ePosModeQuickService
                            Else
                                szJnlText = "Quick Service Mode OFF"
                                gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.ePosModeNormal
                            End If
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.PosMode = gblOptions.cThisECR.PosMode
                            End If
                            ' The layout is redone after the new mode has been copied into both
                            ' records.
                            SafeDoLayout(EngineEnums.eMode.eNONE, objTrans)
                        Case cECRRec.eChangeFlagOptions.eQSRTopKeyboard
                            szJnlText = "Quick Service Top Keyboard " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.QuickServiceTopKeyboard = frmConfigOptions.LongValue
                            ' The quick service keyboard is rebuilt straight after its top
                            ' keyboard number changes.
                            SafeInitQuickServiceKeyboard()
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.QuickServiceTopKeyboard = gblOptions.cThisECR.QuickServiceTopKeyboard
                            End If
                        Case cECRRec.eChangeFlagOptions.eSpecifiedFunctionBarPage
                            szJnlText = "Function Bar Page " & CStr(frmConfigOptions.LongValue)
                            ' The page goes in as an override, and the function bar is rebuilt
                            ' from it. For example, page 4 as a temporary change leaves override 4
                            ' and does not touch the default.
                            gblOptions.cThisECR.OverrideDefaultFunctionBarPage(CInt(frmConfigOptions.LongValue))
                            SafeInitFunctionBar(cFunctionBarDet.eFunctionBarTypes.QuickKeys, True, objTrans, False)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                ' For a permanent change, page 4 becomes the default on both
                                ' records, and the override is then reset to 0. The bar was
                                ' already rebuilt while the override was in place.
                                gblOptions.cThisECR.DefaultFunctionBarPage = CInt(frmConfigOptions.LongValue)
                                objEcrAtOtherLocationToSaveTo.DefaultFunctionBarPage = gblOptions.cThisECR.DefaultFunctionBarPage
                                gblOptions.cThisECR.OverrideDefaultFunctionBarPage(0)
                            End If
                        Case cECRRec.eChangeFlagOptions.eDefaultFloorPlanLevel
                            szJnlText = "Default Floor Plan Level " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.DefaultFloorPlanLevel = frmConfigOptions.LongValue
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.DefaultFloorPlanLevel = gblOptions.cThisECR.DefaultFloorPlanLevel
                            End If
                        Case cECRRec.eChangeFlagOptions.eDefaultEFTDevice
                            szJnlText = "Default EFT Device " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.m_lDefaultEFTDeviceNo = frmConfigOptions.LongValue
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.m_lDefaultEFTDeviceNo = gblOptions.cThisECR.m_lDefaultEFTDeviceNo
                            End If
                        Case cECRRec.eChangeFlagOptions.ePaymentScreenPage
                            szJnlText = "Payment Screen Page " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.DefaultPaymentScreenPage = frmConfigOptions.LongValue
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.DefaultPaymentScreenPage = gblOptions.cThisECR.DefaultPaymentScreenPage
                            End If
                        Case cECRRec.eChangeFlagOptions.eTableMode
                            szJnlText = "Table Plan On Clerk Logon " & cUtilities.BoolToYesNO(frmConfigOptions.BoolValue)
                            gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.eTableMode, frmConfigOptions.BoolValue)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.SetFlag1(cECRRec.eFlags1.eTableMode, gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eTableMode))
                            End If
                        Case cECRRec.eChangeFlagOptions.eQSRBottomKeyboard
                            szJnlText = "QSR Bottom Keyboard " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.QuickServiceBottomKeyboard = frmConfigOptions.LongValue
                            ' The bottom keyboard number is passed to SafeInitMainKeyboard, the
                            ' same call the default keyboard branch uses.
                            SafeInitMainKeyboard(gblOptions.cThisECR.QuickServiceBottomKeyboard, True, False, False, objTrans, 1)
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.QuickServiceBottomKeyboard = gblOptions.cThisECR.QuickServiceBottomKeyboard
                            End If
                        Case cECRRec.eChangeFlagOptions.eReceiptPrinter
                            szJnlText = "Receipt Printer " & CStr(frmConfigOptions.LongValue)
                            gblOptions.cThisECR.ReceiptPrinter = frmConfigOptions.LongValue
                            If objEcrAtOtherLocationToSaveTo IsNot Nothing Then
                                objEcrAtOtherLocationToSaveTo.ReceiptPrinter = gblOptions.cThisECR.ReceiptPrinter
                            End If
                            ' The receipt status pane is updated here, and InitControlFromEcrRec
                            ' below updates it again.
                            UpdateReceiptStatus()
                    End Select

                    ' Runs for every accepted option, including those no branch handles, so fonts,
                    ' sizes and status panes always match the live record.
                    InitControlFromEcrRec()

                    ' Set only for permanent changes. If the record failed to load, Nothing is
                    ' passed to SaveEcrRec.
                    If objEcrToSaveTo IsNot Nothing Then
                        objEcrToSaveTo.SaveEcrRec(objEcrAtOtherLocationToSaveTo)
                        objEcrToSaveTo = Nothing
                    End If

                    ' An option with no branch leaves the text empty, and no journal entry is
                    ' written for it.
                    If szJnlText.Length > 0 Then
                        cJournalFile.AddJournalEntry(gblOptions.szAppPath, szJnlText, cTransaction.eManualJournalTypes.eMgrManualConfigUpdate, gblOptions.cThisECR, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
                    End If
                End If
                ' The dialog is disposed whether or not the change was accepted.
                frmConfigOptions.Dispose()
                frmConfigOptions = Nothing
        End Select

        Return rVal
    End Function


    ''' <summary>
    ''' Applies one KV enable flag from the dialog to the live terminal record and mirrors it into
    ''' objCurrentConfig when that is not Nothing. The journal text is returned through szJnlText,
    ''' for example "EnableKV3 " followed by the yes/no form.
    ''' </summary>
    Private Sub SetEnabledKv(ByRef szJnlText As String, ByVal kv As Integer, ByVal frmEditOptions As frmEditTerminalConfigOptions, ByVal objCurrentConfig As cECRRec)
        szJnlText = "EnableKV" & CStr(kv) & " " & cUtilities.BoolToYesNO(frmEditOptions.BoolValue)
        ' The old value is logged before it is overwritten, so the trace holds both the new and
        ' the previous state.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosMethodTrace, "eEnableDisableKV" & CStr(kv) & " = " & CStr(frmEditOptions.BoolValue) & " Was: " & CStr(gblOptions.cThisECR.GetEnabledKVs(kv)))
        gblOptions.cThisECR.SetEnabledKVs(kv, frmEditOptions.BoolValue)
        If objCurrentConfig IsNot Nothing Then
            ' The value copied is read back from the live record, so the persisted record gets
            ' exactly what the live one holds.
            objCurrentConfig.SetEnabledKVs(kv, gblOptions.cThisECR.GetEnabledKVs(kv))
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as SetEnabledKv, but for KP flags, using GetEnabledKPs and SetEnabledKPs.
    ''' </summary>
    Private Sub SetEnabledKp(ByRef szJnlText As String, ByVal kp As Integer, ByVal frmEditOptions As frmEditTerminalConfigOptions, ByVal objCurrentConfig As cECRRec)
        szJnlText = "EnableKP" & CStr(kp) & " " & cUtilities.BoolToYesNO(frmEditOptions.BoolValue)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosMethodTrace, "eEnableDisableKP" & CStr(kp) & " = " & CStr(frmEditOptions.BoolValue) & " Was: " & CStr(gblOptions.cThisECR.GetEnabledKPs(kp)))
        gblOptions.cThisECR.SetEnabledKPs(kp, frmEditOptions.BoolValue)
        If objCurrentConfig IsNot Nothing Then
            objCurrentConfig.SetEnabledKPs(kp, gblOptions.cThisECR.GetEnabledKPs(kp))
        End If
    End Sub


    ''' <summary>
    ''' Opens the clock-on selection screen as a modal dialog. It returns a KEYRETURN_STRUCT whose
    ''' texts are empty, whatever the dialog result.
    ''' </summary>
    Private Function ViewTimeAttendance_Function(ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        Dim rVal As KEYRETURN_STRUCT

        rVal = New KEYRETURN_STRUCT

        rVal.szJournalText = String.Empty
        rVal.szText = String.Empty

        Dim objFlags As FunctionFlags.cViewTimeAttendance

        objFlags = New FunctionFlags.cViewTimeAttendance(objRec)
        ' The two function flags go straight to the form's constructor: one for the capture proxy,
        ' and one for treating a second finger as an alarm.
        Dim frmForm As New frmClockOnSelect(objFlags.GetFlag(FunctionFlags.cViewTimeAttendance.Flags.eUseioCaptureProxy), objFlags.GetFlag(FunctionFlags.cViewTimeAttendance.Flags.eTreat2ndFingerAsAlarm))

        'Looks like a ticket here did not get the change made to the documents in reports
        'so I am changeing this assuming that they do not mean make it narrower to less than stadard whist leaving it bigger than standard
        'alarmingly this is another case where some views do not do this check and are 1 to wide. I.E See as in use reports
        frmForm.Left = 20
        ' The form is widened to leave 20 pixels at each side of the base form. For example, a
        ' base width of 1024 gives a left edge of 20 and a width of 984.
        frmForm.Width = Me.m_ObjBaseForm.Width - 40

        Dim eResult As System.Windows.Forms.DialogResult

        frmForm.ShowDialog(m_ObjBaseForm)
        ' The dialog result is read into eResult, but it has no effect on what is returned.
        eResult = frmForm.DialogResult
        frmForm.Dispose()

        Return rVal
    End Function

    ''' <summary>
    ''' Each of these three properties fetches the currency settings from m_rstGlobalSettings on
    ''' every read. CType throws if the interface returned is not a cCurrencySettings.
    ''' </summary>
    Private ReadOnly Property BaseCurrency() As String
        Get
            Return CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency), cGlobalSettings.cCurrencySettings).BaseCurrency
        End Get
    End Property

    Private ReadOnly Property CurrencySymbolFormatted() As String
        Get
            Return CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency), cGlobalSettings.cCurrencySettings).CurrencySymbolFormatted
        End Get
    End Property

    Private ReadOnly Property CurrencySymbol() As String
        Get
            Return CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency), cGlobalSettings.cCurrencySettings).CurrencySymbol
        End Get
    End Property

    ''' <summary>
    ''' Brings the screen up to date with the terminal record after one of its options changed:
    ''' fonts and layout, then the status bar's terminal, business date and receipt panes.
    ''' </summary>
    Private Sub InitControlFromEcrRec()
        ' Fonts are set before the controls are sized, and the terminal, business date and receipt
        ' status panes are refreshed last.
        InitLayoutFonts()
        SafeSizeControls()
        UpdateThisTerminal()
        UpdateBusinessDate()
        UpdateReceiptStatus()
    End Sub
End Class
