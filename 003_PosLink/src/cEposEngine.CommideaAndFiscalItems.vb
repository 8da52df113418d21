' Partial engine class holding key-function handlers for card-terminal operations, variant
' selection and interval drinks, plus wrappers for pending-sales writes and fiscal item
' submission. Each handler starts a KEYRETURN_STRUCT with empty texts and fills in iRetCode and
' szText only on error, so callers treat a default return as success. The card-terminal handlers
' resolve a device with GetDeviceDetails and then drive a frmChipAndPinProcess in a specific mode,
' disposing it afterwards. Fiscal submission runs in two stages: AddFiscalItems picks which
' transaction lines belong to the document type, and ProcessFiscalItemsProc creates the fiscal
' document, stores it with retries and logs the outcome. WritePendingSales and RemoveTrack pass
' their write-sales results through ProcessWriteSalesResult.
Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Properties"
#End Region

    ''' <summary>
    ''' Runs a terminal report for the device chosen by GetDeviceDetails and shows the output in a
    ''' viewer. In report mode, lines go to the engine's own report viewer. In any other mode, a
    ''' temporary receipts form supplies the viewer and is always disposed at the end.
    ''' </summary>
    Private Function CommideaReport_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT

        Dim objRetVal As New KEYRETURN_STRUCT

        objRetVal.szText = String.Empty
        objRetVal.szJournalText = String.Empty

        ' A result with no selected device covers two cases: no device is configured, or the user
        ' cancelled the choice. Only the first gets a message; a cancel returns ResultError with
        ' empty text.
        Dim objDevice As cGetDeviceDetailsResult = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)
        If objDevice.m_objSelectedDevice Is Nothing Then
            objRetVal.iRetCode = eNumRetCode.ResultError
            If objDevice.m_bCancel = False Then
                objRetVal.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
            objRetVal.bResetFunctionBarPage = False
        Else
            Dim objRepViewer As CustomControl.ReportView = Nothing
            Dim objViewReceipts As frmViewReceipts = Nothing

            ' The viewer chosen here is the one the chip-and-pin form writes report lines into, so
            ' it must exist before the form is built.
            If CurrentMode = eMode.eReportMode Then
                objRepViewer = m_objReportViewer
            Else
                objViewReceipts = New frmViewReceipts("Commidea Report")
                objRepViewer = objViewReceipts.ReportViewControl

            End If
            ' The report type comes from the function record's flags and is passed to the
            ' chip-and-pin form with the eEFTReport mode.
            Dim objRep As New EposDatabase.FunctionFlags.cOciusReport(objRec)
            Dim objChipPin As New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, objRep.m_eReportType, objRepViewer, objDevice.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
            objChipPin.AutoCloseTimeOut = 0
            ' Shown modally and disposed right away, so all report lines are in objRepViewer by
            ' the time the code below checks Lines.
            objChipPin.ShowDialog(m_ObjBaseForm)
            objChipPin.Dispose()
            ' The temporary form is shown only when the call is attended and the report produced
            ' at least one line. An empty or unattended report still disposes the form.
            If objViewReceipts IsNot Nothing Then
                If bUnattended = False Then
                    If objRepViewer.Lines > 0 Then
                        objViewReceipts.ShowDialog(m_ObjBaseForm)
                    End If
                End If
                objViewReceipts.Dispose()
                objViewReceipts = Nothing
            End If
        End If
        Return objRetVal
    End Function

    ''' <summary>
    ''' Queries one device, or every software device when objSelectedDevice is Nothing, for status
    ''' details. It writes them to a report view, records each sub-device in a command file, updates
    ''' stored terminal info, and journals the collected lines unless called from boot. When the
    ''' caller supplies a view, it is made visible after at least one device answers without error.
    ''' Otherwise a private view is built and then disposed, so the call exists only for its side
    ''' effects.
    ''' </summary>
    Private Function EFTInfo_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByVal objReportView As CustomControl.ReportView, ByVal objSelectedDevice As EposDatabase.cEFTDeviceRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bFromBoot As Boolean) As KEYRETURN_STRUCT

        Dim objRetVal As New KEYRETURN_STRUCT

        objRetVal.szText = String.Empty
        objRetVal.szJournalText = String.Empty

        Dim objDevice As EposDatabase.cEFTDeviceRec = Nothing
        Dim objDevices As New EposDatabase.cEFTDevices

        Dim iCount As Integer = 0
        Dim bReportCleared As Boolean = False

        ' A supplied device gives a one-element list. Otherwise the list comes from
        ' GetAllSoftwareDevices, and a Nothing result skips all work and returns success.
        Dim arrDevices As New ArrayList
        If objSelectedDevice IsNot Nothing Then
            arrDevices.Add(objSelectedDevice)
        Else
            arrDevices = objDevices.GetAllSoftwareDevices()
        End If

        If arrDevices IsNot Nothing Then
            ' Collects the text of every report line written for error-free devices, so it can go
            ' to the journal as one manual entry at the end.
            Dim arrDevInfo As New ArrayList
            Dim bUseProvidedReporView As Boolean = False
            ' A four-slot row buffer shared by every AddLine call. Only slot 0 is filled, so each
            ' line shows in the single column set by ColInfo.
            Dim szTextData(3) As String

            If objReportView IsNot Nothing Then
                bUseProvidedReporView = True
            Else
                objReportView = New CustomControl.ReportView
                objReportView.DefaultTextColor = EposDatabase.cGlobalOptions.GetOption.JournalTextColour
                objReportView.BackColor = EposDatabase.cGlobalOptions.GetOption.JournalBackGroundColour
            End If

            For Each objDevice In arrDevices

                ' A Nothing entry sets the error fields but does not stop the loop, so later
                ' devices are still queried. A later device cannot clear the error.
                If objDevice Is Nothing Then
                    objRetVal.iRetCode = eNumRetCode.ResultError
                    objRetVal.szText = EposDatabase.cUsrTxt.Txt("Failed To Get Device Details")
                    objRetVal.bResetFunctionBarPage = False
                Else
                    Dim objRep As New EposDatabase.FunctionFlags.cOciusReport(objRec)
                    Dim objChipPin As New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, Nothing, objReportView, objDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
                    ' GetEFTInfo talks to the terminal synchronously, and the form is disposed
                    ' straight after, so only the returned record is used from here on.
                    Dim objSummaryRecord As cOciusEFTRecord = objChipPin.GetEFTInfo()
                    objChipPin.Dispose()
                    ' The report is cleared once, before the first device's lines, so lines
                    ' from several devices build up in one view.
                    If bReportCleared = False Then
                        objReportView.ClearReport()
                        bReportCleared = True
                    End If

                    ' A device reporting a transaction error gets a red header and its error text.
                    ' It is not counted in iCount and adds nothing to arrDevInfo or the command
                    ' file.
                    If (objSummaryRecord.TransactionError.Length > 0) Then
                        objReportView.ColInfo(1, New CustomControl.ReportViewCol(1, objReportView.ViewWidth, StringAlignment.Center, 10))
                        szTextData(0) = EposDatabase.cUsrTxt.Txt("EFT Info") & " " & objDevice.Description
                        objReportView.AddLine(szTextData, String.Empty, 12, FontStyle.Bold, Color.Red)
                        szTextData(0) = objSummaryRecord.TransactionError
                        objReportView.AddLine(szTextData, String.Empty, 12, FontStyle.Bold, Color.Red)
                    Else
                        ' The header uses one centred column across the full view width. The
                        ' detail lines below switch to a left-aligned column in the report font at
                        ' size 8.
                        objReportView.ColInfo(1, New CustomControl.ReportViewCol(1, objReportView.ViewWidth, StringAlignment.Center, 10))
                        szTextData(0) = EposDatabase.cUsrTxt.Txt("EFT Info") & " " & objDevice.Description
                        objReportView.AddLine(szTextData, String.Empty, 12, FontStyle.Bold, Color.Red)
                        arrDevInfo.Add(szTextData(0))

                        Dim fViewWidth As Single = objReportView.ViewWidth

                        objReportView.ColInfo(1, New CustomControl.ReportViewCol(1, fViewWidth, StringAlignment.Near, 8, EposDatabase.cGlobalOptions.GetOption.m_ReportFontName))
                        ' Each summary field is printed only when non-empty, so a terminal that
                        ' leaves a field blank just omits that line.
                        If objSummaryRecord.PTID.Length > 0 Then
                            szTextData(0) = "PTID: " & objSummaryRecord.PTID
                            objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                            arrDevInfo.Add(szTextData(0))
                        End If

                        If objSummaryRecord.ConnectionStatus.Length > 0 Then
                            szTextData(0) = objSummaryRecord.ConnectionStatus
                            objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                            arrDevInfo.Add(szTextData(0))
                        End If

                        If objSummaryRecord.LogonStatus.Length > 0 Then
                            szTextData(0) = "Logon: " & objSummaryRecord.LogonStatus
                            objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                            arrDevInfo.Add(szTextData(0))
                        End If

                        If objSummaryRecord.SoftWareVersion.Length > 0 Then
                            szTextData(0) = "S/W Ver: " & objSummaryRecord.SoftWareVersion
                            objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                            arrDevInfo.Add(szTextData(0))
                        End If

                        If objSummaryRecord.PEDStatus.Length > 0 Then
                            szTextData(0) = objSummaryRecord.PEDStatus
                            objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                            arrDevInfo.Add(szTextData(0))
                        End If

                        ' Counts sub-devices with a non-empty DevType. If none qualify, the
                        ' summary record updates the stored info for the device instead.
                        Dim iIndex As Integer = 0
                        If objSummaryRecord.DevInfo IsNot Nothing Then
                            For Each objDeviceInfo In objSummaryRecord.DevInfo
                                ' Entries that are Nothing or have no DevType are skipped
                                ' entirely: no lines, no command file, no info update.
                                If objDeviceInfo IsNot Nothing AndAlso objDeviceInfo.DevType.Length > 0 Then
                                    ' A blank gap line separates each sub-device block from what
                                    ' comes before it.
                                    objReportView.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.SingleLineGap)
                                    szTextData(0) = "Device: " & objDeviceInfo.m_iIndex & " - " & (objDeviceInfo.DevType)
                                    objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Bold)
                                    arrDevInfo.Add(szTextData(0))

                                    If objDeviceInfo.PTID.Length > 0 Then
                                        szTextData(0) = "PTID: " & objDeviceInfo.PTID
                                        objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                                        arrDevInfo.Add(szTextData(0))
                                    End If
                                    If objDeviceInfo.SerialNo.Length > 0 Then
                                        szTextData(0) = "S/N: " & objDeviceInfo.SerialNo
                                        objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                                        arrDevInfo.Add(szTextData(0))
                                    End If

                                    If objDeviceInfo.Data1.Length > 0 Then
                                        szTextData(0) = "Data: " & objDeviceInfo.Data1
                                        objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                                        arrDevInfo.Add(szTextData(0))
                                    End If

                                    If objDeviceInfo.SWVersion.Length > 0 Then
                                        szTextData(0) = "S/W Ver: " & objDeviceInfo.SWVersion
                                        objReportView.AddLine(szTextData, String.Empty, 8, FontStyle.Regular)
                                        arrDevInfo.Add(szTextData(0))
                                    End If

                                    ' A new EFTInfo command file is created for each qualifying
                                    ' sub-device, and one line built from the device and summary
                                    ' record is added. Close runs even if Open fails.
                                    Dim objCommandFile As New EposDatabase.cPosLinkCommandFile(gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.BusinessDate, EposDatabase.cPosLinkCommandFile.eNumPosLinkCommands.EFTInfo, gblOptions.cThisECR, GetCurrentSession)
                                    If objCommandFile IsNot Nothing Then
                                        If objCommandFile.Open = True Then
                                            objCommandFile.AddLine(objDeviceInfo.StockNetSendString(objDevice, objSummaryRecord))
                                        End If
                                        objCommandFile.Close()
                                        objCommandFile = Nothing
                                    End If

                                    ' Stored terminal info is updated per sub-device, using the
                                    ' parent device and the summary record as context.
                                    objDeviceInfo.UpdateEFTInfo(objDevice, objSummaryRecord)

                                    iIndex += 1
                                End If

                            Next

                            If iIndex = 0 Then
                                objSummaryRecord.UpdateEFTInfo(objDevice)
                            End If
                        End If
                        ' Counts devices that answered without a transaction error. This decides
                        ' whether a supplied view is made visible.
                        iCount += 1
                    End If
                End If
            Next

            ' Boot-time calls write nothing to the journal. The lines are still collected and
            ' shown.
            If arrDevInfo.Count > 0 AndAlso bFromBoot = False Then
                EposDatabase.cJournalFile.AddJournalEntryArray(gblOptions.szAppPath, arrDevInfo, EposDatabase.cTransaction.eManualJournalTypes.eEFTInfo, gblOptions.cThisECR, Nothing, True)
            End If

            ' A supplied view belongs to the caller, so it is only revealed, scrolled to the top
            ' and refreshed, never disposed. A view made here is disposed whether or not any
            ' device answered.
            If bUseProvidedReporView = True Then
                If iCount > 0 AndAlso objReportView IsNot Nothing Then
                    objReportView.ReportVisible = True
                    objReportView.ScrollToTop()
                    SafeRefreshControl(objReportView)
                    objReportView.Visible = True
                End If
            ElseIf objReportView IsNot Nothing Then
                objReportView.Dispose()
                objReportView = Nothing
            End If
        End If
        Return objRetVal
    End Function

    ''' <summary>
    ''' Toggles PLU variant-selection mode. The first press sets ShowVariants and shows a prompt, so
    ''' the next PLU press lists variants. A second press while in that mode resets it through the
    ''' journal.
    ''' </summary>
    Private Function ShowVariants_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal objFromKeyboard As CustomControl.KeyboardControl) As KEYRETURN_STRUCT

        Dim objRetVal As New KEYRETURN_STRUCT
        objRetVal.szText = String.Empty
        objRetVal.szJournalText = String.Empty

        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.ShowVariants Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, EposDatabase.cUsrTxt.Txt("Press PLU For Variants"), False)
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.ShowVariants
            ' The originating keyboard is remembered. IgnoreSetStickeyKey is set on it so that
            ' picking a PLU does not change that keyboard's sticky-key state while in variant
            ' mode. A Nothing keyboard is simply stored.
            m_objPluSelectMode.m_objFromKeyboard = objFromKeyboard
            If m_objPluSelectMode.m_objFromKeyboard IsNot Nothing Then
                m_objPluSelectMode.m_objFromKeyboard.IgnoreSetStickeyKey = True
            End If
        End If

        Return objRetVal
    End Function

    ''' <summary>
    ''' Reprints a card receipt through the chip-and-pin form. Unlike the other terminal handlers,
    ''' it uses the passed szAppPath and objThisEcr rather than the global options.
    ''' </summary>
    Private Function ReprintEFTReceipt_Function(ByVal szAppPath As String, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        Dim objRetVal As New KEYRETURN_STRUCT
        objRetVal.szText = String.Empty
        objRetVal.szJournalText = String.Empty

        Dim objDevice As cGetDeviceDetailsResult = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)
        ' As in the other terminal handlers, a user cancel at device selection returns ResultError
        ' with no text.
        If objDevice.m_objSelectedDevice Is Nothing Then
            objRetVal.iRetCode = eNumRetCode.ResultError
            If objDevice.m_bCancel = False Then
                objRetVal.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
        Else
            Dim objReprintReceipt As New EposDatabase.FunctionFlags.cReprintEFTReceipt(objRec)

            Dim objChipPin As New frmChipAndPinProcess(szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eReprintEFTReceipt, Nothing, Nothing, objDevice.m_objSelectedDevice, False, objThisEcr.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, objThisEcr, False, False, objThisEcr.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
            ' The print type comes from the function record flags. On failure, the form's error
            ' text is passed back unchanged as the key return text.
            Dim objResult As frmChipAndPinProcess.ReprintEFTReceiptResult = objChipPin.ReprintEFTReceipt(m_ObjBaseForm, objReprintReceipt.m_ePrintType)
            If objResult.m_bError = True Then
                objRetVal.iRetCode = eNumRetCode.ResultError
                objRetVal.szText = objResult.m_szError
            End If
            objChipPin.Dispose()
        End If
        Return objRetVal
    End Function

    ''' <summary>
    ''' Puts the selected terminal into offline mode for the number of minutes set on the function
    ''' record. That value is passed as the chip-and-pin form's second constructor argument.
    ''' </summary>
    Private Function CommideaStayOffLine_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec) As KEYRETURN_STRUCT

        Dim objRetVal As New KEYRETURN_STRUCT
        objRetVal.szText = String.Empty
        objRetVal.szJournalText = String.Empty

        Dim objDevice As cGetDeviceDetailsResult = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)
        If objDevice.m_objSelectedDevice Is Nothing Then
            objRetVal.iRetCode = eNumRetCode.ResultError
            If objDevice.m_bCancel = False Then
                objRetVal.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
        Else
            Dim objOffLine As New EposDatabase.FunctionFlags.cOciusOffLine(objRec)
            ' Output goes to the engine's own report viewer, not a temporary form.
            Dim objChipPin As New frmChipAndPinProcess(gblOptions.szAppPath, objOffLine.m_iOffLineMinutes, False, Nothing, cChipAndPin.enumChipPinMode.eOffLine, Nothing, m_objReportViewer, objDevice.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
            objChipPin.AutoCloseTimeOut = 0
            objChipPin.ShowDialog(m_ObjBaseForm)
            objChipPin.Dispose()
        End If
        Return objRetVal
    End Function

    ''' <summary>
    ''' Same flow as CommideaStayOffLine_Function but in eLogout mode. The offline minutes from the
    ''' record are still read and passed to the form.
    ''' </summary>
    Private Function CommideaLogout_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec) As KEYRETURN_STRUCT

        Dim objRetVal As New KEYRETURN_STRUCT
        objRetVal.szText = String.Empty
        objRetVal.szJournalText = String.Empty

        Dim objDevice As cGetDeviceDetailsResult = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)
        If objDevice.m_objSelectedDevice Is Nothing Then
            objRetVal.iRetCode = eNumRetCode.ResultError
            If objDevice.m_bCancel = False Then
                objRetVal.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
        Else
            Dim objOffLine As New EposDatabase.FunctionFlags.cOciusOffLine(objRec)
            Dim objChipPin As New frmChipAndPinProcess(gblOptions.szAppPath, objOffLine.m_iOffLineMinutes, False, Nothing, cChipAndPin.enumChipPinMode.eLogout, Nothing, m_objReportViewer, objDevice.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
            objChipPin.AutoCloseTimeOut = 0
            objChipPin.ShowDialog(m_ObjBaseForm)
            objChipPin.Dispose()
        End If
        Return objRetVal
    End Function

    ''' <summary>
    ''' Adds an interval line to the open transaction after the user picks an interval area. The
    ''' area's kitchen printer and video redirects are copied onto the transaction, and a manager
    ''' order number is allocated when the area asks for one.
    ''' </summary>
    Private Function IntervalDrinks_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim objRetVal As New KEYRETURN_STRUCT
        objRetVal.szText = String.Empty
        objRetVal.szJournalText = String.Empty

        If objTrans IsNot Nothing Then
            Dim objSelectInterval As New frmSelectInterval
            Dim iselectedInterval As Long = 0

            ' With no intervals configured, the dialog is never shown but is still disposed below.
            If objSelectInterval.IntervalCount > 0 Then

                objSelectInterval.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                objSelectInterval.ShowDialog(m_ObjBaseForm)

                ' Any result other than OK returns ResultError with no message text.
                If objSelectInterval.DialogResult = Windows.Forms.DialogResult.OK Then
                    If objSelectInterval.SelectedItem IsNot Nothing Then
                        ' ItemData holds the area number as text. If nothing is selected, or the
                        ' text converts to 0, nothing is added and no error is set.
                        iselectedInterval = StringToLong(objSelectInterval.SelectedItem.ItemData)
                    End If

                    If iselectedInterval > 0 Then
                        Dim objInterval As EposDatabase.cIntervalAreasRec = Nothing
                        Dim objIntervalAreas As New EposDatabase.cIntervalAreas
                        ' Reads from the area cache. A miss gives the "Error Loading Interval"
                        ' message.
                        objInterval = objIntervalAreas.FindCache(iselectedInterval)
                        If objInterval IsNot Nothing Then

                            Dim iItemIndex As Integer
                            Dim lOrderNumber As Long = 0

                            If objInterval.m_bKPRedirect = True Then
                                ' Redirect flags are copied for all 16 slots, numbered from 1. A
                                ' slot the area leaves off is set off on the transaction too, not
                                ' left unchanged.
                                For iItemIndex = 1 To 16
                                    objTrans.IntervalFlags.SetSendToKP(iItemIndex, objInterval.SendToKP(iItemIndex))
                                Next
                            End If
                            If objInterval.m_bKVRedirect = True Then
                                For iItemIndex = 1 To 16
                                    objTrans.IntervalFlags.SetSendToKV(iItemIndex, objInterval.SendToKV(iItemIndex))
                                Next
                            End If

                            ' The order number is drawn from the ManagerOrderNo control counter
                            ' only when the area asks for it. Otherwise 0 goes to AddIntervalLine.
                            ' The tracking connection is closed straight after the number is
                            ' taken.
                            If objInterval.m_bAddOrderNumber = True Then
                                Dim objTrack As New cTracking
                                lOrderNumber = objTrack.NextNumber(EposDatabase.cControl.ControlTypes.ManagerOrderNo, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath)
                                objTrack.Disconnect()
                            End If
                            objTrans.AddIntervalLine(objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objRearForm, objRearDisplay, objSalesBroadcast, objInterval.m_bKPRedirect, objInterval.m_bKVRedirect, objInterval.m_lAreaNo, objInterval.JournalDesc, lOrderNumber, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)
                        Else
                            objRetVal.bResetFunctionBarPage = False
                            objRetVal.iRetCode = eNumRetCode.ResultError
                            objRetVal.szText = EposDatabase.cUsrTxt.Txt("Error Loading Interval")
                        End If
                    End If
                Else
                    objRetVal.bResetFunctionBarPage = False
                    objRetVal.iRetCode = eNumRetCode.ResultError
                End If
            Else
                objRetVal.bResetFunctionBarPage = False
                objRetVal.iRetCode = eNumRetCode.ResultError
                objRetVal.szText = EposDatabase.cUsrTxt.Txt("No Intervals Configured")
            End If
            objSelectInterval.Dispose()
            objSelectInterval = Nothing

        Else
            objRetVal.bResetFunctionBarPage = False
            objRetVal.iRetCode = eNumRetCode.ResultError
            objRetVal.szText = EposDatabase.cUsrTxt.NoTransaction
        End If

        Return objRetVal
    End Function

    ''' <summary>
    ''' Writes the transaction's pending sales through the transaction, supplying the engine's error
    ''' object, location code and current session. The result then goes through
    ''' ProcessWriteSalesResult. A Nothing transaction returns Nothing without writing.
    ''' </summary>
    Public Function WritePendingSales(ByRef objTrans As EposDatabase.cTransaction, ByVal szAppPath As String, ByVal objECR As EposDatabase.cECRRec, ByVal dtBusDate As Date, ByVal bAlertOnError As Boolean, ByVal iSendSalesToTerminal As Integer, ByVal lTransactionNo As Long, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bFinal As Boolean, ByVal bOnThread As Boolean, ByVal bSalesByTransaction As Boolean) As EposDatabase.cTransaction.cWritePendingSalesResult
        Dim objWriteSalesRes As EposDatabase.cTransaction.cWritePendingSalesResult = Nothing
        If objTrans IsNot Nothing Then
            objWriteSalesRes = objTrans.WritePendingSales(szAppPath, objECR, dtBusDate, True, bAlertOnError, iSendSalesToTerminal, lTransactionNo, objCurrentClerk, bSalesByTransaction, bFinal, m_objPosError, EposDatabase.cGlobalOptions.GetOption.LocationCode, GetCurrentSession, bOnThread)
            ProcessWriteSalesResult(objWriteSalesRes)
        End If
        Return objWriteSalesRes
    End Function

    ''' <summary>
    ''' Removes the transaction's tracking record. Kitchen handling runs first with an empty string
    ''' argument. The write-sales result in the returned store result is processed here, so callers
    ''' need not do it. Without a tracking object, nothing runs and Nothing is returned.
    ''' </summary>
    Private Function RemoveTrack(ByVal objTracking As cTracking, ByRef objTrans As EposDatabase.cTransaction,
                                 Optional ByVal bLogoffClerk As Boolean = False, Optional ByRef ObjBaseForm As Form = Nothing, Optional lTransactionNo As Long = 0,
                                 Optional ByRef objCurrentClerk As EposDatabase.cClerkRec = Nothing, Optional ByVal bFinal As Boolean = False, Optional lFinalMedia As Long = 0, Optional bUserPressedMedia As Boolean = False, Optional objJournal As CustomControl.CustomJournal = Nothing,
                                 Optional objBillLodge As cBillLodgeProcess = Nothing, Optional ByRef objPosError As EposDatabase.cPosError = Nothing, Optional objThisEcr As EposDatabase.cECRRec = Nothing,
                                 Optional objPepperNotifications As cTabNotifications = Nothing, Optional szAppPath As String = "", Optional bUnattended As Boolean = False, Optional iSessionNo As Integer = 0) As cTracking.cStoreTrackResult
        Dim objRes As cTracking.cStoreTrackResult = Nothing
        If objTracking IsNot Nothing Then
            HandleKitchenBrains(objTrans, objCurrentClerk, bFinal, "")
            objRes = objTracking.RemoveTrack(objTrans, bLogoffClerk, lTransactionNo, objCurrentClerk, bFinal, lFinalMedia, bUserPressedMedia, objJournal, objBillLodge, m_objPosError, objThisEcr, objPepperNotifications, szAppPath, bUnattended, iSessionNo)
            ProcessWriteSalesResult(objRes.m_objWriteSalesRes)
        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Picks the transaction lines that belong in a fiscal document of the given type and passes
    ''' them to ProcessFiscalItemsProc. Engineer or wastage transactions, a missing transaction, a
    ''' missing fiscal engine or an empty item list all return m_bResult True, so having nothing to
    ''' fiscalise counts as success.
    ''' </summary>
    Private Function AddFiscalItems(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, bUnattended As Boolean, eDocType As cRetailForceRequests.eDocumentType, ByVal bFinal As Boolean) As cProcessFiscalItemsResult

        Dim objRes As New cProcessFiscalItemsResult
        objRes.m_bResult = True

        If objTrans IsNot Nothing AndAlso objTrans.IsEngineerOrWastage = False AndAlso m_objFiscalEngine IsNot Nothing Then

            Dim arrItems As ArrayList = Nothing
            Dim arrOrderGuids As New ArrayList
            ' Uncorrected FiscalKeyLine items act as a marker. Their presence decides both whether
            ' a Receipt is sent and which item set a LongTermOrder uses.
            Dim arrFiscalItemsNotYetPreparedFor As ArrayList = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.FiscalKeyLine)

            Select Case eDocType
                Case cRetailForceRequests.eDocumentType.Receipt
                    ' A receipt is built from uncorrected PLU lines only when no fiscal key lines
                    ' exist. Otherwise arrItems stays Nothing and nothing is stored for the
                    ' receipt.
                    If arrFiscalItemsNotYetPreparedFor.Count <= 0 Then
                        arrItems = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.PLUItem)
                    End If
                Case cRetailForceRequests.eDocumentType.LongTermOrder
                    ' With fiscal key lines present, a long-term order uses the items already
                    ' written, and the distinct document GUIDs of those items are gathered.
                    ' Without them, it uses the PLUs processed in this pass.
                    If arrFiscalItemsNotYetPreparedFor.Count > 0 Then
                        arrItems = objTrans.GetItemsToBeWritten.m_arrItemsWritten
                        If arrItems.Count > 0 Then
                            For Each objTransItem As EposDatabase.cTransItem In arrItems
                                If objTransItem.FiscalDocRef IsNot Nothing AndAlso arrOrderGuids.Contains(objTransItem.FiscalDocRef.DocumentGuid) = False Then
                                    arrOrderGuids.Add(objTransItem.FiscalDocRef.DocumentGuid)
                                End If
                            Next
                        End If
                    Else
                        arrItems = objTrans.GetItemsToBeWritten.m_arrPlusProcessed
                    End If
                Case cRetailForceRequests.eDocumentType.PayIn
                    ' Pay-in and pay-out documents take every transaction item, corrected or not.
                    arrItems = objTrans.TransItems.Items()
                Case cRetailForceRequests.eDocumentType.PayOut
                    arrItems = objTrans.TransItems.Items()
                Case Else
                    arrItems = New ArrayList
            End Select

            If arrItems IsNot Nothing AndAlso arrItems.Count > 0 Then

                objRes = ProcessFiscalItemsProc(objThisEcr, objTrans, arrItems, bFinal, eDocType, bUnattended)

            End If

        End If
        Return objRes
    End Function

    ''' <summary>
    ''' Creates a fiscal document, stores the items against it, and loops until the store succeeds
    ''' or is abandoned. It then records the outcome in the fiscalisation error log and returns the
    ''' engine's user message.
    ''' </summary>
    Private Function ProcessFiscalItemsProc(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, arrItems As ArrayList, ByVal bFinal As Boolean, eDocType As cRetailForceRequests.eDocumentType, bUnattended As Boolean) As cProcessFiscalItemsResult
        Dim bFinished = False
        Dim objProcessFiscalRes As New cProcessFiscalItemsResult
        Dim objCreateDocRes As New cRetailForceRequests.cCreateDocumentResult
        ' Starting with m_bError True forces a document to be created on the first pass. On later
        ' passes a new document is created only if the previous creation failed, so a retried
        ' store reuses a document that was created successfully.
        objCreateDocRes.m_bError = True
        Dim objStoreRes As cFiscalEngine.cStoreTransResult = Nothing
        While (Not bFinished)
            If objCreateDocRes.m_bError = True Then
                objCreateDocRes = m_objFiscalEngine.CreateDocument(eDocType)

                ' Creation is tried twice in a row per pass. StoreTransaction still runs with the
                ' second result even if that also failed.
                If objCreateDocRes.m_bError Then
                    objCreateDocRes = m_objFiscalEngine.CreateDocument(eDocType)
                End If
            End If
            objStoreRes = m_objFiscalEngine.StoreTransaction(objThisEcr, objTrans, arrItems, objCreateDocRes, bFinal)
            If objStoreRes.m_bError Then
                ' Attended calls ask whether to retry. Only eButton1 (Cancel) ends the loop as a
                ' failure, so any other result, including the 30-second timeout, loops back to
                ' retry. Unattended calls fail on the first store error.
                If bUnattended = False Then
                    If SafeShowMsgBox("Retail Force Error",
                                      objStoreRes.m_szError,
                                    30,
                                    "Cancel",
                                    "Retry",
                                    "",
                                    "", frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
                        objProcessFiscalRes.m_bResult = False
                        bFinished = True
                    End If
                Else
                    objProcessFiscalRes.m_bResult = False
                    bFinished = True
                End If
            Else
                bFinished = True
                objProcessFiscalRes.m_bResult = True
            End If
        End While

        ' Either way the outcome is logged with the store's order JSON and the document's type,
        ' client id, number, revision and start time, so failed and successful submissions can be
        ' traced. AddError is used on failure and AddNoError on success.
        If objProcessFiscalRes.m_bResult = False Then
            If objStoreRes IsNot Nothing AndAlso objStoreRes.m_bError Then
                Dim objFiscalErrors As New EposDatabase.cFiscalisationErrors
                objFiscalErrors.AddError(gblOptions.szAppPath, objStoreRes.m_szError, objStoreRes.m_szOrderJson, objCreateDocRes.m_eDocumentType, objCreateDocRes.m_szClientId,
                                           objCreateDocRes.m_szFiscalDocumentNumber, objCreateDocRes.m_lDocRevision, objCreateDocRes.m_lDocStartTime, eDocType)
            End If
        Else
            'Successfull write
            If objStoreRes IsNot Nothing AndAlso objStoreRes.m_bError = False Then
                Dim objFiscalErrors As New EposDatabase.cFiscalisationErrors
                objFiscalErrors.AddNoError(gblOptions.szAppPath, objStoreRes.m_szError, objStoreRes.m_szOrderJson, objCreateDocRes.m_eDocumentType, objCreateDocRes.m_szClientId,
                                           objCreateDocRes.m_szFiscalDocumentNumber, objCreateDocRes.m_lDocRevision, objCreateDocRes.m_lDocStartTime, eDocType)
            End If
        End If

        ' The message comes from the last store attempt and is set on both success and failure.
        If objStoreRes IsNot Nothing Then
            objProcessFiscalRes.UserMessage = objStoreRes.m_szUserMessage
        End If

        Return objProcessFiscalRes
    End Function

End Class
