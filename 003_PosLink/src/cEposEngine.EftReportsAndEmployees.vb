' Runs card-terminal reports and the terminal application update through a modal chip-and-PIN
' process form, and links an employee fetched from a loyalty web service to the current sale. Each
' report function first resolves an EFT device and returns an error key result when none is
' selected. It then picks where the output goes: the engine's own report view in report mode, or a
' new receipt viewer otherwise, which is shown after the process form closes unless running
' unattended. EmployeeRewards_Function refuses a second uncorrected employee line and hands off to
' GetEmployeeInfoProc. That function gets an ID by search dialog or code entry, fetches the
' employee's details, converts scheme texts and spend limits into transaction types, adds the
' employee line and attaches the scheme's in-use adjustment rules as loyalty rewards.
Imports System.Data.SqlClient

Imports PosLink.EngineEnums
Imports EposDatabase.cTransItem
Imports EposDatabase.FunctionFlags

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Declarations"
#End Region

#Region "Report Functions"

#Region "SagePay"
    ''' <summary>
    ''' Runs the SagePay terminal report whose type is configured on the function record. The only
    ''' error path is the missing-device check; after a completed run the key result goes back with
    ''' empty text and journal text.
    ''' </summary>
    Private Function SagePayReport_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim ret_struct As New KEYRETURN_STRUCT
        ret_struct.szJournalText = String.Empty
        ret_struct.szText = String.Empty

        Dim objDetailsRes As cGetDeviceDetailsResult
        ' The device lookup here is driven by this ECR's configuration. The result also reports
        ' whether the operator cancelled a selection, and the message below depends on that.
        objDetailsRes = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)

        'check that we have an EFT device to work with
        If objDetailsRes.m_objSelectedDevice Is Nothing Then
            ret_struct.iRetCode = eNumRetCode.ResultError
            ' A cancelled selection still returns ResultError but leaves szText empty, so the
            ' operator sees no "no devices" message after cancelling on purpose.
            If objDetailsRes.m_bCancel = False Then
                ret_struct.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
            ' On this early exit the result asks the caller not to reset the function bar page.
            ret_struct.bResetFunctionBarPage = False
            Return ret_struct
        End If

        Dim objReportViewer As CustomControl.ReportView = Nothing
        Dim objReceiptViewer As frmViewReceipts = Nothing
        ' In report mode the output is written into the engine's shared report view, so no extra
        ' window is created. In every other mode a receipt viewer is built only to hold and
        ' display this one report.
        If (CurrentMode = eMode.eReportMode) Then
            'get report view
            objReportViewer = m_objReportViewer
        Else
            ' The viewer's ReportViewControl becomes the output target, so anything the process
            ' form writes lands in this window.
            objReceiptViewer = New frmViewReceipts("SagePay Report")
            objReportViewer = objReceiptViewer.ReportViewControl
        End If

        ' Wraps the raw function record so its configured report type can be read as m_eReportType
        ' and handed to the process form.
        Dim objRep As EposDatabase.FunctionFlags.cSagePayReport = New EposDatabase.FunctionFlags.cSagePayReport(objRec)

        'run the sagepay report function
        Dim objPleasePrint As frmChipAndPinProcess
        ' The process form carries out the terminal exchange in eEFTReport mode and writes into
        ' objReportViewer. The selected device, ECR number, clerk, business date, location code
        ' and link server are all passed to it.
        objPleasePrint = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, objRep.m_eReportType, objReportViewer, objDetailsRes.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
        objPleasePrint.AutoCloseTimeOut = 0
        ' Modal display blocks until the terminal exchange ends, so the report is complete before
        ' the receipt viewer below is shown.
        objPleasePrint.ShowDialog(m_ObjBaseForm)
        ' The process form is used once and disposed as soon as its dialog closes.
        objPleasePrint.Dispose()

        If (Not objReceiptViewer Is Nothing) Then
            ' When unattended, the report is still produced into the viewer, but the viewer is
            ' never displayed so nothing waits on operator input.
            If (Not bUnattended) Then
                objReceiptViewer.ShowDialog(m_ObjBaseForm)
            End If

            'dispose of the receipt viewer
            objReceiptViewer.Dispose()
            ' The viewer is disposed on both the attended and unattended paths. In report mode it
            ' was never created, and the shared report view keeps the output.
            objReceiptViewer = Nothing
        End If

        Return ret_struct

    End Function

#End Region

#Region "eService"
    ''' <summary>
    ''' Same flow as the SagePay report, but the device is chosen by EFT system and mode rather than
    ''' by the ECR-level lookup.
    ''' </summary>
    Private Function eServiceEFTReport_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim ret_struct As New KEYRETURN_STRUCT
        ret_struct.szJournalText = String.Empty
        ret_struct.szText = String.Empty

        Dim objDetailsRes As cGetDeviceDetailsResult
        ' Restricts the lookup to eService devices in credit sale mode.
        objDetailsRes = GetDeviceDetails(EposDatabase.cEFTDevices.eEFTSystem.eEServiceEFT, EposDatabase.cEFTDevices.eEftMode.eEftModeCreditSale)

        'check that we have an EFT device to work with
        If objDetailsRes.m_objSelectedDevice Is Nothing Then
            ret_struct.iRetCode = eNumRetCode.ResultError
            If objDetailsRes.m_bCancel = False Then
                ' Shown only when the lookup was not cancelled. A cancelled lookup returns the
                ' same error code with no text.
                ret_struct.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
            ret_struct.bResetFunctionBarPage = False
            Return ret_struct
        End If

        Dim objReportViewer As CustomControl.ReportView = Nothing
        Dim objReceiptViewer As frmViewReceipts = Nothing
        ' Report mode reuses the engine's report view. Otherwise a titled receipt viewer is
        ' created and shown afterwards.
        If (CurrentMode = eMode.eReportMode) Then
            'get report view
            objReportViewer = m_objReportViewer
        Else
            objReceiptViewer = New frmViewReceipts("eService Report")
            objReportViewer = objReceiptViewer.ReportViewControl
        End If

        ' Supplies the configured report type for the eService terminal through m_eReportType.
        Dim objRep As New EposDatabase.FunctionFlags.ceServiceEFTReport(objRec)

        'run the eservice report function
        Dim objPleasePrint As frmChipAndPinProcess
        objPleasePrint = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, objRep.m_eReportType, objReportViewer, objDetailsRes.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
        objPleasePrint.AutoCloseTimeOut = 0
        ' Returns only after the eService exchange finishes, so the viewer already holds the
        ' finished report.
        objPleasePrint.ShowDialog(m_ObjBaseForm)
        objPleasePrint.Dispose()

        If (Not objReceiptViewer Is Nothing) Then
            If (Not bUnattended) Then
                ' Skipped when unattended. The viewer is still disposed just below.
                objReceiptViewer.ShowDialog(m_ObjBaseForm)
            End If

            'dispose of the receipt viewer
            objReceiptViewer.Dispose()
            objReceiptViewer = Nothing
        End If

        Return ret_struct

    End Function

#End Region

#Region "PAX EFT"
    ''' <summary>
    ''' Runs the PAX terminal report with the same device check, output target choice and viewer
    ''' handling as the eService report.
    ''' </summary>
    Private Function PAXReport_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim ret_struct As New KEYRETURN_STRUCT
        ret_struct.szJournalText = String.Empty
        ret_struct.szText = String.Empty

        Dim objDetailsRes As cGetDeviceDetailsResult
        ' Looks only for PAX devices in credit sale mode, so other configured terminals are not
        ' offered.
        objDetailsRes = GetDeviceDetails(EposDatabase.cEFTDevices.eEFTSystem.ePAXEFT, EposDatabase.cEFTDevices.eEftMode.eEftModeCreditSale)

        'check that we have an EFT device to work with
        If objDetailsRes.m_objSelectedDevice Is Nothing Then
            ret_struct.iRetCode = eNumRetCode.ResultError
            If objDetailsRes.m_bCancel = False Then
                ' This path has its own message naming PAX devices; it is still suppressed when
                ' the lookup was cancelled.
                ret_struct.szText = EposDatabase.cUsrTxt.Txt("No PAX EFT Devices Configured")
            End If
            ret_struct.bResetFunctionBarPage = False
            Return ret_struct
        End If

        Dim objReportViewer As CustomControl.ReportView = Nothing
        Dim objReceiptViewer As frmViewReceipts = Nothing
        If (CurrentMode = eMode.eReportMode) Then
            'get report view
            objReportViewer = m_objReportViewer
        Else
            objReceiptViewer = New frmViewReceipts("PAX Report")
            objReportViewer = objReceiptViewer.ReportViewControl
        End If

        ' The report type is read through the same wrapper class the eService report uses, then
        ' passed to the process form as m_eReportType.
        Dim objRep As New EposDatabase.FunctionFlags.ceServiceEFTReport(objRec)

        'run the PAX report function
        Dim objPleasePrint As frmChipAndPinProcess
        objPleasePrint = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, objRep.m_eReportType, objReportViewer, objDetailsRes.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
        objPleasePrint.AutoCloseTimeOut = 0
        ' Modal until the PAX exchange ends; the form is disposed straight after.
        objPleasePrint.ShowDialog(m_ObjBaseForm)
        objPleasePrint.Dispose()

        If (Not objReceiptViewer Is Nothing) Then
            If (Not bUnattended) Then
                ' In attended use the operator sees the PAX output in the receipt viewer before
                ' this function returns.
                objReceiptViewer.ShowDialog(m_ObjBaseForm)
            End If

            'dispose of the receipt viewer
            objReceiptViewer.Dispose()
            objReceiptViewer = Nothing
        End If

        Return ret_struct

    End Function

#End Region

#Region "WorldPay"
    ''' <summary>
    ''' Runs the Worldpay terminal report with the ECR-level device lookup used by the SagePay
    ''' report.
    ''' </summary>
    Private Function WorldPayReport_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim ret_struct As New KEYRETURN_STRUCT
        ret_struct.szJournalText = String.Empty
        ret_struct.szText = String.Empty

        Dim objDetailsRes As cGetDeviceDetailsResult
        ' Same lookup as SagePay. A cancelled choice yields an error with no message.
        objDetailsRes = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)

        'check that we have an EFT device to work with
        If objDetailsRes.m_objSelectedDevice Is Nothing Then
            ret_struct.iRetCode = eNumRetCode.ResultError
            If objDetailsRes.m_bCancel = False Then
                ret_struct.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
            ret_struct.bResetFunctionBarPage = False
            Return ret_struct
        End If

        Dim objReportViewer As CustomControl.ReportView = Nothing
        Dim objReceiptViewer As frmViewReceipts = Nothing
        If (CurrentMode = eMode.eReportMode) Then
            'get report view
            objReportViewer = m_objReportViewer
        Else
            ' The receipt viewer exists only outside report mode and is disposed before returning.
            objReceiptViewer = New frmViewReceipts("Worldpay Report")
            objReportViewer = objReceiptViewer.ReportViewControl
        End If

        ' Supplies the Worldpay report type configured on the function record.
        Dim objRep As EposDatabase.FunctionFlags.cWorldPayReport = New EposDatabase.FunctionFlags.cWorldPayReport(objRec)

        'run the worldpay report function
        Dim objPleasePrint As frmChipAndPinProcess
        objPleasePrint = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, objRep.m_eReportType, objReportViewer, objDetailsRes.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
        objPleasePrint.AutoCloseTimeOut = 0
        ' Blocks until the terminal finishes, so the receipt viewer shows complete output.
        objPleasePrint.ShowDialog(m_ObjBaseForm)
        objPleasePrint.Dispose()

        If (Not objReceiptViewer Is Nothing) Then
            If (Not bUnattended) Then
                objReceiptViewer.ShowDialog(m_ObjBaseForm)
            End If

            'dispose of the receipt viewer
            objReceiptViewer.Dispose()
            objReceiptViewer = Nothing
        End If

        Return ret_struct

    End Function
#End Region

#Region "Auto Update Credit Cards"

    ''' <summary>
    ''' Starts the terminal application update. It uses the same device check as the reports, then
    ''' runs the process form in eEFTDLL mode with no report type. No receipt viewer is created,
    ''' output always goes to the engine's report view, and there is no unattended flag.
    ''' </summary>
    Private Function CommideaUpdateApp_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec) As KEYRETURN_STRUCT
        Dim ret_struct As New KEYRETURN_STRUCT
        ret_struct.szJournalText = String.Empty
        ret_struct.szText = String.Empty

        Dim objDetailsRes As cGetDeviceDetailsResult
        ' Same ECR-level device lookup and cancel handling as the card reports.
        objDetailsRes = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)

        'check that we have an EFT device to work with
        If objDetailsRes.m_objSelectedDevice Is Nothing Then
            ret_struct.iRetCode = eNumRetCode.ResultError
            If objDetailsRes.m_bCancel = False Then
                ret_struct.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
            ret_struct.bResetFunctionBarPage = False
            Return ret_struct
        End If

        'run the terminal application update
        Dim objPleasePrint As frmChipAndPinProcess
        ' The report argument is eOciusReportNone because this mode runs the update, not a report.
        ' m_objReportViewer is passed in every mode.
        objPleasePrint = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTDLL, cOciusReport.eOciusReports.eOciusReportNone, m_objReportViewer, objDetailsRes.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
        objPleasePrint.AutoCloseTimeOut = 0
        ' Waits for the update exchange to end before returning an empty success result.
        objPleasePrint.ShowDialog(m_ObjBaseForm)
        objPleasePrint.Dispose()

        Return ret_struct

    End Function

#End Region

#Region "Employee"
    ''' <summary>
    ''' Finds an employee and, when a transaction is supplied, adds an employee line to it. If
    ''' szEmployeeID is empty it is first collected interactively, by name search or by code entry
    ''' depending on eSearchType. It is then resolved through the loyalty web service, and scheme
    ''' data is copied into transaction types. Each failure sets ResultError on m_objKeyRet; later
    ''' steps run only while no error has been set. The service result and any new transaction item
    ''' are also returned.
    ''' </summary>
    Private Function GetEmployeeInfoProc(ByVal objThisEcr As EposDatabase.cECRRec, ByVal objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal szEmployeeID As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal eSearchType As EposDatabase.FunctionFlags.cEmployeeRewards.eEmployeeSearchType, ByVal objRearform As CustomControl.frmRearScreen, ByVal objKeyEventArgs As PosLinkKeyEventArgs, ByVal bAddToTransaction As Boolean, ByVal bunattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast) As cGetEmployeeInfoProcResult
        '*** search for the employee using the search types set against the function 
        '**************************************************************************************'
        Dim objResult As cGetEmployeeInfoProcResult = New cGetEmployeeInfoProcResult

        ' A supplied ID skips every dialog. Only an empty ID triggers the search modes below.
        If szEmployeeID.Length = 0 Then
            ' Unattended callers cannot answer dialogs, so an empty ID there fails immediately
            ' with "No Employee Id".
            If (bunattended = False) Then

                Select Case eSearchType
                    Case EposDatabase.FunctionFlags.cEmployeeRewards.eEmployeeSearchType.eEmployee_Name
                        '*** get the search fields from the user input 
                        Dim sEmployeeSearchForm As frmEmployeeSearch = New frmEmployeeSearch("Employee Search")
                        ' The dialog auto-closes after the global dialog timeout, so an abandoned
                        ' search does not block the till.
                        sEmployeeSearchForm.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                        Dim iEmpFSearch() As SoapApis.Loyalty.EmployeeSearchField = Nothing
                        sEmployeeSearchForm.ShowDialog(m_ObjBaseForm)
                        ' Any result other than OK, including a timeout close, counts as an error,
                        ' and the result list below is then skipped.
                        If sEmployeeSearchForm.DialogResult = DialogResult.OK Then
                            iEmpFSearch = sEmployeeSearchForm.m_arrSearchFields
                        Else
                            objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                        End If
                        sEmployeeSearchForm.Dispose()
                        sEmployeeSearchForm = Nothing

                        '*** get the search results from the web service 
                        If objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultOK Then
                            '*** show the user the list of results 
                            Dim objfSl As frmEmployeeSearchList = New frmEmployeeSearchList(iEmpFSearch, objCurrentClerk.ClerkID, frmEmployeeSearchList.eSystem.eEmployee, Nothing, False, False)
                            ' The list is sized to the base form's client area minus 50 pixels of
                            ' width and 150 of height. With a 1024 by 768 client area it becomes
                            ' 974 by 618.
                            objfSl.Width = m_ObjBaseForm.ClientSize.Width - 50
                            objfSl.Height = m_ObjBaseForm.ClientSize.Height - 150
                            objfSl.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                            objfSl.ShowDialog(m_ObjBaseForm)
                            If objfSl.DialogResult = DialogResult.OK Then
                                Dim objLi As SoapApis.Loyalty.SmallEmployeeRec = objfSl.SelectedItem
                                ' If OK comes back with nothing selected, the ID stays empty, and
                                ' the later length check turns that into ResultError.
                                If (objLi Is Nothing) = False Then
                                    '**** set the id
                                    szEmployeeID = objLi.m_szEmployeeID
                                End If
                            Else
                                ' Closing the list without OK fails the lookup even though search
                                ' fields were entered.
                                objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                            End If
                            objfSl.Dispose()
                            objfSl = Nothing
                        End If
                    Case EposDatabase.FunctionFlags.cEmployeeRewards.eEmployeeSearchType.eEmployee_Barcode
                        ' *** Get card id 
                        Dim objBarcodeForm = New frmEntry(EposDatabase.cUsrTxt.Txt("Enter Employee Code"), EposDatabase.cMagCardConfig.eNumCardTypes.eLoyalty, 0, False, False, String.Empty) With {.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds}

                        objBarcodeForm.ShowDialog(m_ObjBaseForm)
                        ' The typed value is read before the result is checked. On a cancel the
                        ' error code set below stops it from being used.
                        szEmployeeID = objBarcodeForm.ReturnString
                        If objBarcodeForm.DialogResult <> DialogResult.OK Then
                            ' *** Reset membership mode
                            objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                        End If

                        '*** clean up 
                        objBarcodeForm.Dispose()
                    Case Else
                        ' Search types other than name and code are rejected with "Not Supported"
                        ' before any service call.
                        objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                        objResult.m_objKeyRet.szText = "Not Supported"
                End Select
            Else
                objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                objResult.m_objKeyRet.szText = "No Employee Id"
            End If
        End If

        '*** if the keyret is ok then carry on 
        If objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultOK Then

            ' An empty ID at this point, such as a list confirmed with no selection, fails at the
            ' Else branch below without calling the service.
            If szEmployeeID.Length > 0 Then
                ' A request object is built from this ECR, company and location codes, web service
                ' credentials, licence, version and proxy settings, and disposed right after its
                ' single call.
                Dim objLoyaltyRequests As New cPosLinkLoyaltyRequests(objThisEcr, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                ' Details are fetched by employee ID, tagged with the current clerk and the ECR's
                ' business date.
                objResult.m_objServiceRes = objLoyaltyRequests.GetEmployeeDetails(szEmployeeID, objCurrentClerk.ClerkID, objThisEcr.BusinessDate)
                objLoyaltyRequests.Dispose()
                objLoyaltyRequests = Nothing

                ' Three levels of failure all end in ResultError with no text set here: a Nothing
                ' result at the outer Else, a result flagged m_bError, and an empty ID.
                If (objResult.m_objServiceRes Is Nothing) = False Then
                    If objResult.m_objServiceRes.m_bError = False Then
                        ' Without a transaction or an employee record nothing is added, and the
                        ' result stays successful, carrying only the service data.
                        If (objTrans Is Nothing) = False AndAlso (objResult.m_objServiceRes.m_objEmployeeRec Is Nothing) = False Then
                            '******************* add the employee to the transaction
                            Dim szMediaListString As String = String.Empty
                            Dim dtCash As Date
                            Dim dtPoints As Date

                            ' Without a scheme the employee is not added, and the Else branch
                            ' reports "Employee Not Linked To Scheme".
                            If (objResult.m_objServiceRes.m_objScheme Is Nothing) = False Then

                                ' The leaving-date prompt applies only when attended and when the
                                ' scheme sets a positive prompt window in days.
                                If bunattended = False AndAlso objResult.m_objServiceRes.m_objScheme.m_lPromptLeaveDays > 0 Then
                                    ' Builds the end date from the record's separate day, month
                                    ' and year fields.
                                    Dim dtEmpDate As Date = EposDatabase.cUtilities.MakeDate(objResult.m_objServiceRes.m_objEmployeeRec.m_iEndDate_Day, objResult.m_objServiceRes.m_objEmployeeRec.m_iEndDate_Month, objResult.m_objServiceRes.m_objEmployeeRec.m_iEndDate_Year)

                                    ' End dates in year 2000 or earlier are ignored, so no prompt
                                    ' appears for them.
                                    If dtEmpDate.Year > 2000 Then
                                        ' Days from the business date to the leaving date; the
                                        ' value is negative when the date has already passed.
                                        Dim totalDays As TimeSpan = dtEmpDate - objThisEcr.BusinessDate

                                        ' With a 14-day prompt window and a leaving date 9 days
                                        ' away, 14 is greater than 9 and the message shows. At
                                        ' exactly 14 days away it does not, and any past date
                                        ' always triggers it.
                                        If objResult.m_objServiceRes.m_objScheme.m_lPromptLeaveDays > totalDays.TotalDays Then
                                            If Not bunattended Then
                                                ' An informational popup with one OK button and a
                                                ' 30-second timeout; it does not stop the employee
                                                ' being added.
                                                SafeShowMsgBox("Employee", "Employee Leaving Date: " & dtEmpDate, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                                            End If
                                        End If
                                    End If
                                End If

                                If (objResult.m_objServiceRes.m_objScheme.m_arrMediaRestrictions Is Nothing) = False Then
                                    For Each objMedia As SoapApis.Loyalty.MediaRestrictionRec In objResult.m_objServiceRes.m_objScheme.m_arrMediaRestrictions
                                        ' Builds a comma-separated list of restricted media
                                        ' numbers. Media 3 then 7 produce "3,7", with no leading
                                        ' comma because the separator is added only once the list
                                        ' is non-empty.
                                        If szMediaListString.Length > 0 Then szMediaListString &= ","
                                        szMediaListString &= objMedia.m_lMediaNo
                                    Next
                                End If

                                If (objResult.m_objServiceRes.m_arrSpendLimits Is Nothing) = False Then
                                    For Each objSL As SoapApis.Loyalty.SpendResult In objResult.m_objServiceRes.m_arrSpendLimits
                                        ' Keeps the end date of the cash limit and of the points
                                        ' limit separately. If several limits share a value type,
                                        ' the last one in the array wins, and types other than
                                        ' cash and points are ignored.
                                        Select Case objSL.m_eValueType
                                            Case SoapApis.PosLinkLoyaltyWebService.eNumValueType.eCash
                                                dtCash = objSL.m_dtEndDate
                                            Case SoapApis.PosLinkLoyaltyWebService.eNumValueType.ePoints
                                                dtPoints = objSL.m_dtEndDate
                                        End Select
                                    Next
                                End If

                                '*** add membership to transaction 
                                Dim ObjMPrintText() As EposDatabase.cTransaction.cPrintText = Nothing
                                Dim objPPrintText() As EposDatabase.cTransaction.cPrintText = Nothing
                                Dim objSpendLimits() As EposDatabase.cTransaction.cEmployeeSpendLimit = Nothing

                                If (objResult.m_objServiceRes.m_objScheme Is Nothing) = False Then
                                    Dim idx As Integer


                                    If (objResult.m_objServiceRes.m_objScheme.m_arrCashText Is Nothing) = False AndAlso objResult.m_objServiceRes.m_objScheme.m_arrCashText.Length > 0 Then
                                        For Each objTI As SoapApis.Loyalty.TextItem In objResult.m_objServiceRes.m_objScheme.m_arrCashText
                                            ' Grows the array by one slot per text item. The first
                                            ' item gets index 0 and length 1, the second index 1
                                            ' and length 2, and so on. An empty source leaves the
                                            ' array as Nothing.
                                            If (ObjMPrintText Is Nothing) Then
                                                idx = 0
                                            Else
                                                idx = ObjMPrintText.Length
                                            End If

                                            ReDim Preserve ObjMPrintText(idx)
                                            ObjMPrintText(idx) = New EposDatabase.cTransaction.cPrintText
                                            ' Each print line keeps its text plus bold,
                                            ' double-height and double-width flags from the
                                            ' scheme's cash text.
                                            ObjMPrintText(idx).m_szText = objTI.m_szText
                                            ObjMPrintText(idx).m_bBold = objTI.m_bBold
                                            ObjMPrintText(idx).m_bDBLHeight = objTI.m_bDBLHeight
                                            ObjMPrintText(idx).m_bDBLWidth = objTI.m_bDBLWidth
                                        Next
                                    End If

                                    ' Points text is converted the same way into its own array, so
                                    ' cash and points lines stay separate on the transaction.
                                    If (objResult.m_objServiceRes.m_objScheme.m_arrPointsText Is Nothing) = False AndAlso objResult.m_objServiceRes.m_objScheme.m_arrPointsText.Length > 0 Then
                                        For Each objTI As SoapApis.Loyalty.TextItem In objResult.m_objServiceRes.m_objScheme.m_arrPointsText
                                            If (objPPrintText Is Nothing) Then
                                                idx = 0
                                            Else
                                                idx = objPPrintText.Length
                                            End If

                                            ReDim Preserve objPPrintText(idx)
                                            objPPrintText(idx) = New EposDatabase.cTransaction.cPrintText
                                            objPPrintText(idx).m_szText = objTI.m_szText
                                            objPPrintText(idx).m_bBold = objTI.m_bBold
                                            objPPrintText(idx).m_bDBLHeight = objTI.m_bDBLHeight
                                            objPPrintText(idx).m_bDBLWidth = objTI.m_bDBLWidth
                                        Next

                                    End If

                                    ' Every spend limit is copied, not just the last one per value
                                    ' type used for the end dates above. Only the service's
                                    ' m_bResets field is renamed, to m_bReset.
                                    If (objResult.m_objServiceRes.m_arrSpendLimits Is Nothing) = False AndAlso objResult.m_objServiceRes.m_arrSpendLimits.Length > 0 Then
                                        For Each objSpend As SoapApis.Loyalty.SpendResult In objResult.m_objServiceRes.m_arrSpendLimits

                                            If (objSpendLimits Is Nothing) Then
                                                idx = 0
                                            Else
                                                idx = objSpendLimits.Length
                                            End If

                                            ReDim Preserve objSpendLimits(idx)
                                            objSpendLimits(idx) = New EposDatabase.cTransaction.cEmployeeSpendLimit
                                            objSpendLimits(idx).m_dLimit = objSpend.m_dLimit
                                            objSpendLimits(idx).m_dtEndDate = objSpend.m_dtEndDate
                                            objSpendLimits(idx).m_dtStartDate = objSpend.m_dtStartDate
                                            objSpendLimits(idx).m_dValue = objSpend.m_dValue
                                            objSpendLimits(idx).m_eRuleType = objSpend.m_eRuleType
                                            objSpendLimits(idx).m_eValueType = objSpend.m_eValueType
                                            objSpendLimits(idx).m_bReset = objSpend.m_bResets
                                            objSpendLimits(idx).m_dAvailable = objSpend.m_dAvailable
                                        Next
                                    End If

                                End If

                                ' Adds the employee line using a name built from title, first and
                                ' last name, the cash and points balances and maximum spends, the
                                ' media list, the enforcement flags, the two end dates and the
                                ' converted arrays. bAddToTransaction is passed through so the
                                ' caller decides whether the line is added.
                                objResult.m_objTransItem = objTrans.AddEmployee(objJournal, CurrencySymbolFormatted, szEmployeeID, EposDatabase.cUtilities.MakeName(0, objResult.m_objServiceRes.m_objEmployeeRec.m_szTitle, objResult.m_objServiceRes.m_objEmployeeRec.m_szFirstName, objResult.m_objServiceRes.m_objEmployeeRec.m_szLastName), objThisEcr, objCurrentClerk, objRearform, objRearDisplay, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eoCustomerLoyaltyDisplayOnCustomerDisplay), False, objSalesBroadcast, objCCTVDevice, False, objResult.m_objServiceRes.m_objScheme.m_lSchemeNo, False, True, objKeyEventArgs.SecurityClerkOverride, EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eoPrintMemberNumberOnReceipt), String.Empty, objResult.m_objServiceRes.m_dCashBalance, objResult.m_objServiceRes.m_lPointsBalance, objResult.m_objServiceRes.m_dCashMaxSpend, objResult.m_objServiceRes.m_lPointsMaxSpend, szMediaListString, objResult.m_objServiceRes.m_bPointsMaxSpendEnforced, objResult.m_objServiceRes.m_bCashMaxSpendEnforced, dtCash, dtPoints, bAddToTransaction, ObjMPrintText, objPPrintText, objSpendLimits, objResult.m_objServiceRes.m_objScheme.m_szPointsDescription, objResult.m_objServiceRes.m_objScheme.m_szValueDescription)

                                ' Rewards are attached only when AddEmployee returned an item.
                                If (objResult.m_objTransItem Is Nothing) = False Then
                                    If (objResult.m_objServiceRes.m_objScheme.m_arrAdjustmentRules Is Nothing) = False Then
                                        For Each objel As SoapApis.Loyalty.EmployeeAdjustmentRulesRec In objResult.m_objServiceRes.m_objScheme.m_arrAdjustmentRules
                                            ' Rules not marked in use are skipped entirely.
                                            If objel.m_bInUse = True Then
                                                ' The date type starts at the enum's default value,
                                                ' and period types not listed below keep that
                                                ' default.
                                                Dim eD As EposDatabase.cTransactionItems.cLoyaltyInfo.eDateTypes = Nothing
                                                Select Case objel.m_ePeriodRestriction
                                                    Case SoapApis.Loyalty.ePeriodType.eAfterLastOccurance
                                                        eD = EposDatabase.cTransactionItems.cLoyaltyInfo.eDateTypes.eLastOccurance
                                                    Case SoapApis.Loyalty.ePeriodType.ePreAndPostPurchase
                                                        eD = EposDatabase.cTransactionItems.cLoyaltyInfo.eDateTypes.eAfterLastOccurancePlus
                                                    Case SoapApis.Loyalty.ePeriodType.ePrePurchase
                                                        eD = EposDatabase.cTransactionItems.cLoyaltyInfo.eDateTypes.ePrePurchase
                                                    Case SoapApis.Loyalty.ePeriodType.eSinceMidnight
                                                        eD = EposDatabase.cTransactionItems.cLoyaltyInfo.eDateTypes.eSinceMidnight
                                                End Select

                                                ' Passes the rule's number, date range, current and
                                                ' maximum quantity and value, and GUID, with empty
                                                ' strings, zero and False for the remaining
                                                ' arguments.
                                                objResult.m_objTransItem.AddLoyaltyReward(objel.m_lAdjustmentNo, objel.m_dtDateRangeFrom, objel.m_dtDateRangeTo, objel.m_lCurrentQty, objel.m_dCurrentValue, eD, objel.m_szRuleGUID, objel.m_iMaxQty, objel.m_dMaxValue, "", "", 0, False)
                                            End If
                                        Next
                                    End If
                                End If
                            Else
                                objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                                objResult.m_objKeyRet.szText = EposDatabase.cUsrTxt.Txt("Employee Not Linked To Scheme")
                            End If
                        End If
                    Else
                        objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                    End If
                Else
                    objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
                End If
            Else
                objResult.m_objKeyRet.iRetCode = eNumRetCode.ResultError
            End If
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Handles the employee rewards function key. It first refuses a second employee on the sale,
    ''' then delegates the search and linking to GetEmployeeInfoProc using the search type
    ''' configured on the function record.
    ''' </summary>
    Private Function EmployeeRewards_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal szEmployeeID As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, ByRef objRearform As CustomControl.frmRearScreen, ByRef objJournal As CustomControl.CustomJournal, ByVal bunattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast) As KEYRETURN_STRUCT
        Dim ret_struct As New KEYRETURN_STRUCT
        ret_struct.szJournalText = String.Empty
        ret_struct.szText = String.Empty
        ' Starts as ResultOK so that the duplicate check below is the only thing that can stop the
        ' lookup.
        ret_struct.iRetCode = eNumRetCode.ResultOK

        '*** get a class representation of the employee function record 
        Dim objFunction As EposDatabase.FunctionFlags.cEmployeeRewards = New EposDatabase.FunctionFlags.cEmployeeRewards(objRec)

        ' *** Make sure the transaction doesn't have other employees assigned 
        If (Not objTrans Is Nothing) AndAlso (objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.eEmployee).Count > 0) Then
            ret_struct.iRetCode = eNumRetCode.ResultError
            ret_struct.szText = "Employee Already Assigned"
        End If

        '*** link the employee to this transaction 
        If ret_struct.iRetCode = eNumRetCode.ResultOK Then
            ' bAddToTransaction is always True here. The whole returned key result replaces
            ' ret_struct, so its text and code reach the caller unchanged.
            ret_struct = GetEmployeeInfoProc(gblOptions.cThisECR, objJournal, objTrans, szEmployeeID, objCurrentClerk, objFunction.m_eSearchType, objRearform, objKeyEventArgs, True, bunattended, objRearDisplay, objCCTVDevice, objSalesBroadcast).m_objKeyRet
        End If

        ' *** Return results 
        Return ret_struct
    End Function

#End Region

#Region "PaySense"
    ''' <summary>
    ''' Runs the PaySense terminal report. Unlike the other reports, the report type is set as a
    ''' property on the process form, and the receipt viewer is shown only when the process result
    ''' is not an error.
    ''' </summary>
    Private Function PaySenseReport_Function(ByVal objRec As EposDatabase.cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim ret_struct As New KEYRETURN_STRUCT
        ret_struct.szJournalText = String.Empty
        ret_struct.szText = String.Empty

        Dim objDetailsRes As cGetDeviceDetailsResult
        ' Same ECR-level device lookup and cancel handling as the SagePay and Worldpay reports.
        objDetailsRes = GetDeviceDetails(gblOptions.cThisECR, False, Nothing)

        'check that we have an EFT device to work with
        If objDetailsRes.m_objSelectedDevice Is Nothing Then
            ret_struct.iRetCode = eNumRetCode.ResultError
            If objDetailsRes.m_bCancel = False Then
                ret_struct.szText = EposDatabase.cUsrTxt.Txt("No EFT Devices Configured")
            End If
            ret_struct.bResetFunctionBarPage = False
            Return ret_struct
        End If

        Dim objReportViewer As CustomControl.ReportView = Nothing
        Dim objReceiptViewer As frmViewReceipts = Nothing
        If (CurrentMode = eMode.eReportMode) Then
            'get report view
            objReportViewer = m_objReportViewer
        Else
            ' Created only outside report mode; it is disposed on both outcomes below.
            objReceiptViewer = New frmViewReceipts("Paysense Report")
            objReportViewer = objReceiptViewer.ReportViewControl
        End If

        Dim objResult As cChipPinResult = Nothing

        ' Reads the PaySense report type configured on the function record.
        Dim objRep As EposDatabase.FunctionFlags.cPaySenseReport = New EposDatabase.FunctionFlags.cPaySenseReport(objRec)

        'run the Paysense report function
        Dim objPleasePrint As frmChipAndPinProcess
        ' The report argument is eOciusReportNone because the PaySense type is supplied through
        ' the property set next, before the dialog is shown.
        objPleasePrint = New frmChipAndPinProcess(gblOptions.szAppPath, 0, False, Nothing, cChipAndPin.enumChipPinMode.eEFTReport, cOciusReport.eOciusReports.eOciusReportNone, objReportViewer, objDetailsRes.m_objSelectedDevice, False, gblOptions.cThisECR.EcrNo, Nothing, CurrencySymbol, Nothing, False, objCurrentClerk, gblOptions.cThisECR, False, False, gblOptions.cThisECR.BusinessDate, EposDatabase.cGlobalOptions.GetOption.LocationCode, m_objILinkServer, Me)
        ' Must be set before ShowDialog, since the exchange runs while the form is displayed.
        objPleasePrint.PaySenseReport = objRep.m_eReportType
        objPleasePrint.AutoCloseTimeOut = 0
        objPleasePrint.ShowDialog(m_ObjBaseForm)
        'check the result of the report process
        objResult = objPleasePrint.Result
        objPleasePrint.Dispose()

        ' The viewer is shown only for a result that is not an error, and only when attended.
        ' After an error, the ElseIf branch disposes the viewer unseen, so a failed run never
        ' shows an empty report window.
        If objResult.m_eErrorCode <> cChipPinResult.eErrorCode.eError Then

            If (Not objReceiptViewer Is Nothing) Then
                If (Not bUnattended) Then
                    objReceiptViewer.ShowDialog(m_ObjBaseForm)
                End If

                'dispose of the receipt viewer
                objReceiptViewer.Dispose()
                objReceiptViewer = Nothing
            End If

        ElseIf (Not objReceiptViewer Is Nothing) Then
            'dispose of the receipt viewer
            objReceiptViewer.Dispose()
            objReceiptViewer = Nothing
        End If

        ' The returned key result carries empty texts whatever the process result was; the outcome
        ' only decides whether the viewer is shown.
        Return ret_struct

    End Function

#End Region

#End Region

End Class
