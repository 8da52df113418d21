' Runs one card-terminal request for the chip-and-pin popup. HandleEFT picks a branch from the
' device's configured EFT system, and inside most branches the main mode then picks sale, report,
' token or device-info work. Each branch writes its outcome into the shared m_objResult: the error
' code and ErrorText, plus amounts, references and card details copied from that system's reply
' record on success. The branch then closes the form through CloseForm, leaves an OK button for
' the operator, or leaves the form open while event handlers and the watchers started here finish
' the exchange. Sockets, sessions and helper objects are kept in form fields, so those handlers,
' CloseThreads and CloseSerialPort can still reach them after this method returns.
Imports System.Net.Sockets
Imports EposDatabase.FunctionFlags
Imports EposDatabase.cEFTDevices
Imports EposComms.cSimpleTCPClient
Imports EposDatabase.cDatabaseDefinitions.eTransactionTotalIndexes
Imports System.Runtime.InteropServices
Imports System.Threading
Imports EposDatabase.cCardDetails
Imports EposDatabase
Imports EposComms
Imports EposDatabase.FunctionFlags.cOciusReport
Imports System.Math
Imports EposDatabase.cDatabaseDefinitions.eTransFlags
Imports System.Xml
Imports EposDatabase.cGlobalOptions.ePrinterFontName

Partial Public Class frmChipAndPinProcess
    Inherits PosLink.frmPopupBase

#Region "Private Functions"

    ''' <summary>
    ''' Runs one request for the configured EFT system and writes the outcome into m_objResult. Some
    ''' systems set the result here, while others only start the exchange and leave the form open
    ''' for later events.
    ''' </summary>
    Private Sub HandleEFT()
        ' The report font name is read once from the global options. It is reused for every column
        ' this method defines, in the WorldPay X and Z report layouts and in the Verifone Point
        ' report layout.
        Dim szFont As String = cGlobalOptions.GetOption.m_ReportFontName
        ' Shared by every branch that starts a payment application through cChipAndPin.LoadApp:
        ' PaySense, both WorldPay paths, hosted Ocius and both Sentinel paths. Its m_bLoaded flag
        ' decides whether the branch goes on, and m_szError gives the detail shown or logged when
        ' it does not.
        Dim objLoadResult As cChipAndPin.cLoadAppResult
        ' The guard values are filled only for Guardian and IsGate. Every other system passes them
        ' empty.
        Dim szGuard1 As String = String.Empty
        Dim szGuard2 As String = String.Empty
        Dim szGuard3 As String = String.Empty

        ' The bracketed [Size] refers to the form's own Size property. Size and location are saved
        ' into fields before any branch runs, so they hold the values from the moment this method
        ' starts.
        m_objInitSize = [Size]
        m_objInitLocation = Location

        ' The Ocius T record is cleared, and its terminate flag turned off, before any system
        ' runs, so decoded fields from an earlier request cannot appear in this result.
        m_objOciusTRecord.Reset()
        m_objOciusTRecord.IsTerminate = False

        ' Each EFT system has its own branch, and the branches share state only through the form's
        ' fields. Inside most branches a second Select on m_eMainMode chooses between sale,
        ' report, token and device-info work, and a mode that is not handled records "Not
        ' Supported".
        Select Case m_objDevice.m_eEftSystem


            ' GlobalPay runs through an in-process cIngenicoHosp host that the device connects to.
            ' This branch makes sure the host is running, finds the device's session by IP,
            ' attaches the session's event handlers and sends the sale. The outcome comes back
            ' through those handlers.
            Case eEFTSystem.eGlobalPay

                ' The form's log ID is also stored on the result object, so anything that reads
                ' the result can log under the same ID as this request.
                m_objResult.m_eLogID = m_eLogID
                ' The GlobalPay host object is kept across calls once made.
                If m_objGlobalPay Is Nothing Then
                    m_objGlobalPay = New cIngenicoHosp
                End If

                ' GBP is used when no currency object is given.
                Dim szCurCode As String = "GBP"
                If Not m_objCurrencyObject Is Nothing Then szCurCode = m_objCurrencyObject.Code
                ' The internal server is started only when it is not already running. The device's
                ' session is then looked up up to three times, one second apart, so about three
                ' seconds in all.
                If Not cIngenicoHosp.ServerRunning Then
                    ' InIt is given the application path, the engine, this till, the currency code
                    ' worked out above and the device's port number. The remaining numeric and
                    ' Boolean arguments are the same literals on every call from this method.
                    m_objGlobalPay.InIt(m_szAppPath, m_objEngine, gblOptions.cThisECR, szCurCode, m_objDevice.PortNo, 0, 0, False, False, 0, True, False, True)
                    ' Start runs only after InIt, and only when the host was not already running.
                    ' A host left running by an earlier call is reused as it is, without a new
                    ' InIt.
                    m_objGlobalPay.Start()
                    ' The loop exits as soon as FindSession returns a session, so a device that is
                    ' already connected causes no wait. Only a miss leads to the label update and
                    ' the one-second sleep.
                    For i As Integer = 1 To 3
                        m_objGlobalPaySession = m_objGlobalPay.FindSession(m_objDevice.IP)
                        If Not m_objGlobalPaySession Is Nothing Then Exit For
                        SafeUpdateLabel("GlobalPay", "Waiting For Device")
                        Thread.Sleep(1000)
                    Next
                End If

                ' The server is checked again and the session looked up again, so a running server
                ' is used even if the waits above found nothing.
                If cIngenicoHosp.ServerRunning Then
                    ' If the host was already running on entry, the waiting loop above is skipped
                    ' and this is the only lookup, with no retry. If the host was started here,
                    ' this lookup replaces whatever the loop found with a fresh result for the
                    ' same IP.
                    m_objGlobalPaySession = m_objGlobalPay.FindSession(m_objDevice.IP)
                    If Not m_objGlobalPaySession Is Nothing Then
                        ' The log ID is set on the session before any handler is attached and
                        ' before the send, so everything the session reports about this request is
                        ' logged under it.
                        m_objGlobalPaySession.SetLogId(m_eLogID)
                        ' Results, timeouts, questions and print requests arrive as session
                        ' events, not as the return value below.
                        AddHandler m_objGlobalPaySession.OnBroadCastPacket, AddressOf m_objGlobalPay_OnBroadCastPacketEvent
                        AddHandler m_objGlobalPaySession.OnTransactionResult, AddressOf m_objGlobalPay_OnTransactionResultEvent
                        AddHandler m_objGlobalPaySession.OnTimeOut, AddressOf m_objGlobalPay_OnTimeOut
                        AddHandler m_objGlobalPaySession.OnQuestion, AddressOf m_objGlobalPay_OnQuestion
                        AddHandler m_objGlobalPaySession.OnPrint, AddressOf m_objGlobalPay_OnPrint

                        ' A new EFT sequence number is taken for every send, including sends that
                        ' later fail.
                        Dim objControl As cControl = New cControl
                        ' The number drawn here is kept in m_lEFTSeqNo and passed to
                        ' SendTransaction along with the amount, the refund flag, this till's
                        ' number, the device and the currency object.
                        m_lEFTSeqNo = objControl.NextNumber(cControl.ControlTypes.eEFTSeqNo)

                        '<-- This could block while it is waiting for the operator to cancel the request on the terminal
                        Dim objResult = m_objGlobalPaySession.SendTransaction(m_dAmountToProcess, m_bIsRefund, m_iThisEcrNo, m_lEFTSeqNo, m_objDevice, m_objCurrencyObject)

                        ' Only a failed send is handled here. When SendTransaction reports no
                        ' error, the form stays open with no label or button change, and the
                        ' attached OnTransactionResult handler is left to settle m_objResult.
                        If objResult.m_bError Then
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = objResult.m_szError
                            SafeUpdateLabel(cUsrTxt.Txt("GlobalPay Error"), m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                            ' Every GlobalPay failure in this branch takes the same four steps:
                            ' set the error code, set ErrorText, show the text under the
                            ' "GlobalPay Error" title with an OK button, and write the same text
                            ' to the log.
                            cLog.Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)
                        End If
                    Else
                        ' Reached when the host is running but FindSession returned Nothing for
                        ' the device's IP. This happens either after the three waits, or after the
                        ' single lookup made when the host was already running.
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        ' A loopback IP gives "No Device Connected" instead of naming the IP.
                        If m_objDevice.IP <> "127.0.0.1" Then
                            m_objResult.ErrorText = "No Device Found For IP: " & m_objDevice.IP
                        Else
                            m_objResult.ErrorText = "No Device Connected"
                        End If
                        SafeUpdateLabel(cUsrTxt.Txt("GlobalPay Error"), m_objResult.ErrorText)
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                        cLog.Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)
                    End If
                Else
                    ' Reached only when the host was not running on entry and is still not running
                    ' after InIt and Start. A host that was running on entry always takes the
                    ' branch above.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = "Failed To Start Internal Server"
                    SafeUpdateLabel(cUsrTxt.Txt("GlobalPay Error"), m_objResult.ErrorText)
                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                    cLog.Log(m_szAppPath, m_eLogID, m_objResult.ErrorText)
                End If

            ' Adyen Cloud sends the sale as a web request through cAdyenRequests, after opening a
            ' notification web socket to the service named by the StockLink interface settings.
            ' Everything is set up again on each call, after CloseAdyen has released the objects
            ' from any earlier call.
            Case eEFTSystem.eAdyenCloud
                ' A terminal ID is required, and only transaction mode is supported.
                If Not m_objDevice.TerminalID Is Nothing Then
                    Select Case m_eMainMode
                        Case cChipAndPin.enumChipPinMode.eTransaction
                            Dim objInterfaces As cInterfaces = New cInterfaces
                            Dim objAdyeninterface As cInterfaces.cAdyen
                            ' The Adyen interface settings supply the URL, timeout and API key
                            ' passed to the request object below. The same cInterfaces instance is
                            ' used again to get the StockLink interface.
                            objAdyeninterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.eAdyen)
                            ' Any previous Adyen objects are closed before the new request and the
                            ' notification socket are made.
                            CloseAdyen()


                            ' The checksum is made from the web service user name and password,
                            ' and goes into the token parameters of both socket URLs. The connect
                            ' URL uses the "wss" scheme; the disconnect URL passes none.
                            Dim key As String = cGlobalOptions.GetOption.WebServiceUserName + ":" + cGlobalOptions.GetOption.WebServicePassword
                            Dim CheckSum As String = cUtilities.CreateSHA1Hash(key, "SALT_PLACEHOLDER")
                            ' The request object combines the Adyen URL, timeout and API key with
                            ' this till, the application path, the form's location, the company
                            ' code and the version string.
                            m_objAdyenRequest = New cAdyenRequests(m_objEcr, m_szAppPath, objAdyeninterface.URL, objAdyeninterface.TimeOut, objAdyeninterface.APIKey, m_szLocation, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                            Dim szHost As String = cUtilities.HostFromURL(cGlobalOptions.GetOption.WebOrdersServiceURL)
                            ' The socket is labelled "Adyen". Its connect and disconnect addresses
                            ' are both built with MakeUrl for the api/eftrequests/ws path, and
                            ' nothing is opened until Connect is called.
                            m_objAdyenNotifications = New cWebSocket("Adyen")
                            Dim objStockLinkInterface As cInterfaces.cStockLinkInterface = objInterfaces.GetInterFace(cInterfaces.eInterfaceType.eStockLink, gblOptions.szAppPath)
                            ' The token parameters carry the checksum, the company and location
                            ' codes, and this till's number, location, version, description,
                            ' master flag and IP address. They also carry the device's terminal ID
                            ' and an empty final value. FileImportServiceURL is passed as
                            ' MakeUrl's last argument.
                            m_objAdyenNotifications.ConnectionString = objStockLinkInterface.MakeUrl(cInterfaces.cStockLinkInterface.UrlType.eWebSocket, "wss", "api/eftrequests/ws?" & cWebSocket.CreateTokenParams(CheckSum, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.EcrLocation, gblOptions.cThisECR.PosLinkVersion, gblOptions.cThisECR.Description, gblOptions.cThisECR.IsMaster, gblOptions.cThisECR.IPAddress, m_objDevice.TerminalID, ""), cGlobalOptions.GetOption.FileImportServiceURL)
                            ' Apart from the scheme argument, this call matches the connect
                            ' address exactly. A change to the token parameters must be made in
                            ' both calls to keep the two addresses paired.
                            m_objAdyenNotifications.DisConnectionString = objStockLinkInterface.MakeUrl(cInterfaces.cStockLinkInterface.UrlType.eWebSocket, "", "api/eftrequests/ws?" & cWebSocket.CreateTokenParams(CheckSum, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.EcrLocation, gblOptions.cThisECR.PosLinkVersion, gblOptions.cThisECR.Description, gblOptions.cThisECR.IsMaster, gblOptions.cThisECR.IPAddress, m_objDevice.TerminalID, ""), cGlobalOptions.GetOption.FileImportServiceURL)
                            ' The notification socket has a 30-second timeout and no keep-alive.
                            m_objAdyenNotifications.TimeOut = 30
                            m_objAdyenNotifications.KeepAlive = False
                            SafeUpdateLabel("Adyen", "Connecting To Notification Server")
                            ' A failed notification connection is only shown to the operator. The
                            ' transaction still starts.
                            If Not m_objAdyenNotifications.Connect(m_szAppPath, m_eLogID).m_bError Then
                                SafeUpdateLabel("Adyen", "Connected")
                            Else
                                SafeUpdateLabel("Adyen", "Server Connection Failed")
                            End If

                            ' For refunds the sign is flipped and the refund flag is set, so an
                            ' incoming -10.00 goes out as 10.00.
                            Dim bIsRefund As Boolean = False
                            Dim dAmount As Double = m_dAmountToProcess
                            If IsRefundType Then
                                bIsRefund = True
                                dAmount *= -1
                            End If
                            SafeUpdateLabel("Adyen", "Starting Transaction")
                            ' The cancel button is offered unless the device disables it;
                            ' otherwise the buttons are cleared.
                            If Not m_objDevice.DisableCancelTransaction Then
                                SafeShowButton("Cancel Transaction", eEnumButtonAction.eCancelTransaction)
                            Else
                                SafeClearOciusButtons()
                            End If


                            ' The response is kept in m_AdyenObjResp, and m_objResult is not set
                            ' here.
                            m_AdyenObjResp = m_objAdyenRequest.DoTransaction(m_objDevice.TerminalID, dAmount, m_szCurrencyCode, bIsRefund, m_objDevice)

                        ' Any mode other than a transaction, including reports, is refused here
                        ' before CloseAdyen runs. No request object or notification socket is
                        ' made, and nothing is sent to Adyen.
                        Case Else
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = "Not Supported"
                            SafeUpdateLabel(cUsrTxt.Txt("Adyen Cloud Error"), m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                    End Select
                Else
                    ' The terminal ID check only tests for Nothing, so an empty terminal ID string
                    ' passes it and goes on to the mode check. When the check fails, nothing is
                    ' opened or sent.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = "No Terminal ID"
                    SafeUpdateLabel(cUsrTxt.Txt("Adyen Cloud Error"), m_objResult.ErrorText)
                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                End If

            ' PaymentSense Connect is handed entirely to HandlePaymentSenseConnectComms. This
            ' method adds no result handling, labels or buttons of its own for that system.
            Case eEFTSystem.ePaySenceConnect
                HandlePaymentSenseConnectComms()

            Case eEFTSystem.eDojo

                ' Dojo is also handed entirely to HandleDojoComms, with no further handling in
                ' this method.
                HandleDojoComms()


            ' The older PaySense path works through a local Windows service named "PS Connect".
            ' The service is installed if missing and then started, and the EFT application is
            ' loaded on PAYSCENCE_PORT. One request is then sent and answered synchronously
            ' through PayScenseEFTRequest before the result is judged.
            Case eEFTSystem.ePayScence

                Dim objResponse As cPayScenseEFTRequestResult = Nothing
                Dim bCont As Boolean = True
                Dim objService As cWindowsService = New cWindowsService("PS Connect", "", "", "")

                ' "PS Connect" is installed when missing, then checked again, because the install
                ' can return without the service existing.
                If Not objService.ServiceExists Then
                    ' bCont is changed only here. When the service already exists, no install is
                    ' offered and bCont stays True, so the flow goes straight to the second
                    ' existence check and on to starting the service.
                    bCont = InstallEFT(frmInstallSoftware.eInstallType.ePayScenceV1, False)
                End If

                If bCont Then
                    If Not objService.ServiceExists Then
                        SafeUpdateLabel("", cUsrTxt.Txt("PS Connect Not Installed"))
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("PS Connect Not Installed")
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                        cLog.Log(m_szAppPath, m_eLogID, "HandleEFT " & m_objResult.ErrorText)
                        ' Each PaySense setup failure shows an OK button and calls CloseThreads:
                        ' service still missing, start failed, application not loaded, or install
                        ' refused. The mode-level failures further down go to the shared check
                        ' after the mode Select instead, and do not call CloseThreads.
                        CloseThreads()
                    Else
                        ' The service is started before the app is loaded on PAYSCENCE_PORT.
                        If objService.StartService(True) Then
                            objLoadResult = cChipAndPin.LoadApp(Me, m_objDevice, PAYSCENCE_PORT, m_szAppPath)
                            If objLoadResult.m_bLoaded Then
                                Select Case m_eMainMode

                                    Case cChipAndPin.enumChipPinMode.eTransaction
                                        ' Terminal23 terminals cannot run transactions through
                                        ' this path.
                                        If Not m_objDevice.PaySenseTerminalType = cEFTDevices.ePaySenseTerminalType.Terminal23 Then

                                            ' The sale request passes the banking report type as
                                            ' its second argument. The reply may carry an error or
                                            ' a transaction result, and the result is read only
                                            ' when the call itself reported no error.
                                            objResponse = PayScenseEFTRequest(ePayScenceEFTOperation.eSendTransaction, cPayScenseRecord.eGetReportType.eBanking)
                                            If Not objResponse.m_bError Then
                                                If Not objResponse.m_objTransactionResult Is Nothing Then
                                                    ' The result fields are copied only when
                                                    ' TransactionOk.
                                                    If objResponse.m_objTransactionResult.TransactionOk Then
                                                        ' On an accepted sale, the auth code, total,
                                                        ' gratuity, cashback and card scheme come from the
                                                        ' transaction result. TransRef comes from the
                                                        ' response object itself, not from its transaction
                                                        ' result.
                                                        m_objResult.AuthCode = objResponse.m_objTransactionResult.m_szAuthCode
                                                        m_objResult.m_dValue = objResponse.m_objTransactionResult.m_dTotalAmount
                                                        m_objResult.TransRef = objResponse.m_lTransRef
                                                        m_objResult.m_dGratuityTotal = objResponse.m_objTransactionResult.m_dGratuity
                                                        m_objResult.m_dCashBackTotal = objResponse.m_objTransactionResult.m_dCashBack
                                                        m_objResult.CardType = objResponse.m_objTransactionResult.m_szNameOfCardScheme
                                                        ' The receipt-printed flags are read from the form's
                                                        ' own properties at this moment, not from the
                                                        ' PaySense reply, and the EFT type is the form's
                                                        ' m_eEFTType.
                                                        m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                                                        m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                                                        m_objResult.EFTType = m_eEFTType
                                                    Else
                                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                                        ' A sale that is not TransactionOk is an error, and
                                                        ' its text is the terminal's own response string.
                                                        ' None of the value fields are copied in that case.
                                                        m_objResult.ErrorText = objResponse.m_objTransactionResult.TransactionResponseString
                                                    End If
                                                Else
                                                    ' A reply with no error but also no transaction
                                                    ' result is still treated as a failure, reported
                                                    ' with the generic "Unknown Error" text.
                                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                                    m_objResult.ErrorText = cUsrTxt.Txt("Unknown Error")

                                                End If
                                            Else
                                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                                m_objResult.ErrorText = objResponse.m_szError
                                            End If
                                        Else
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Not Allowed With This Terminal Type")
                                        End If

                                    Case cChipAndPin.enumChipPinMode.eEFTReport
                                        ' The report type comes from PaySenseReport. The report
                                        ' result is only checked for being present; its content is
                                        ' not read or drawn by this method.
                                        objResponse = PayScenseEFTRequest(ePayScenceEFTOperation.GetReport, PaySenseReport)
                                        If Not objResponse.m_bError Then
                                            If objResponse.m_objReportResult Is Nothing Then
                                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                                m_objResult.ErrorText = cUsrTxt.Txt("Unknown Error")
                                            End If
                                        Else
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResponse.m_szError
                                        End If

                                    Case Else
                                        '<-- Not Handled
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = cUsrTxt.Txt("Not Supported")
                                        SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objResult.ErrorText)


                                End Select

                                ' Every PaySense mode ends at this check: any error shows an OK
                                ' button, and success closes the form.
                                If m_objResult.m_eErrorCode <> cChipPinResult.eErrorCode.eNOError Then
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                Else
                                    ' On success the label shows "Transaction Complete" with the
                                    ' result value formatted by FormatVal, and the form closes
                                    ' with OK at once, with no pause.
                                    SafeUpdateLabel("", cUsrTxt.Txt("Transaction Complete") & ": " & FormatVal(m_objResult.m_dValue))
                                    CloseForm(System.Windows.Forms.DialogResult.OK)
                                End If
                            Else
                                SafeUpdateLabel("", cUsrTxt.Txt("Failed To Load EFTConnect"))
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = cUsrTxt.Txt("Failed To Load EFTConnect")
                                SafeUpdateLabel("", m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                cLog.Log(m_szAppPath, m_eLogID, "HandleEFT " & m_objResult.ErrorText)
                                CloseThreads()
                            End If
                        Else
                            SafeUpdateLabel("", cUsrTxt.Txt("Failed To Start PS Connect"))
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = cUsrTxt.Txt("Failed To Start PS Connect")
                            SafeUpdateLabel("", m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                            cLog.Log(m_szAppPath, m_eLogID, "HandleEFT " & m_objResult.ErrorText)
                            CloseThreads()
                        End If
                    End If
                Else
                    ' A declined or failed install ends with an error that has an empty text.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = ""
                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                    cLog.Log(m_szAppPath, m_eLogID, "HandleEFT bCont = false")
                    CloseThreads()
                End If

            ' WorldPay at-table works through the EasyVTerminal application, whose config is read
            ' from the YESEFT folder on the root drive. Sales are handed to the cWorldPayHosp
            ' object and finish outside this method. Reports are requested, decoded and drawn
            ' here.
            Case eEFTSystem.eWorldPayAtTable
                ' The YESEFT folder path below is built by appending ":\YESEFT" to this drive
                ' letter, so a drive of "C" gives "C:\YESEFT". The same drive is then used to read
                ' the WorldPay config.
                Dim szDrive As String = GetRootDrive()
                Dim bCont As Boolean = True


                ' A device counts as local when its IP is loopback, empty, or this till's own
                ' address. Only then is the EasyVTerminal folder on the root drive checked, and
                ' installed if missing; remote devices skip the check.
                Dim bLocal As Boolean = False
                ' Without a device object, bLocal stays False, so the install check is skipped and
                ' the till is treated as talking to a remote EasyVTerminal.
                If Not m_objDevice Is Nothing Then
                    If m_objDevice.IP = "127.0.0.1" Then bLocal = True
                    If m_objDevice.IP = "" Then bLocal = True
                    ' Comparing with this till's own configured IP catches a device set up with
                    ' the till's LAN address instead of loopback. That case is also treated as
                    ' local and checked for an install.
                    If m_objDevice.IP = gblOptions.cThisECR.IPAddress Then bLocal = True
                End If

                If bLocal Then
                    If Not cUtilities.DirectoryExists(szDrive & ":\YESEFT") Then
                        bCont = InstallEFT(frmInstallSoftware.eInstallType.eWorldPayAtTable, False)
                    End If
                End If

                If bCont Then
                    ' The config always comes from this till's root drive, even for a remote
                    ' device, so the transaction port used below is the one configured locally.
                    Dim objEFTConfig As cChipAndPin.cWorldPayConfig = cChipAndPin.GetWorldPayConfig(szDrive)
                    ' Instance record 0 supplies the transaction port used to load and reach
                    ' EasyVTerminal. The device's own instance record is passed to the transaction
                    ' as its settings.
                    Dim objUseRec As cChipAndPin.cWorldPayConfig.cWorldPaySettingsRec = objEFTConfig.GetInstanceRec(0)
                    Dim objUsedRec As cChipAndPin.cWorldPayConfig.cWorldPaySettingsRec = objEFTConfig.GetInstanceRec(m_objDevice.WorldPayInstanceNo)
                    objLoadResult = cChipAndPin.LoadApp(Me, m_objDevice, objUseRec.m_lTransPort, m_szAppPath)

                    If objLoadResult.m_bLoaded Then
                        ' The hospitality host object is created on first use and kept on the
                        ' form, so later calls from the same form reuse it.
                        If m_objWorldPayHost Is Nothing Then m_objWorldPayHost = New cWorldPayHosp
                        Select Case m_eMainMode
                            Case cChipAndPin.enumChipPinMode.eTransaction
                                ' Before sending, the sale is marked as being processed with the
                                ' iLink server, and the returned tracking GUID is kept.
                                If Not m_objiLinkServer Is Nothing Then
                                    m_szTransGUID = m_objiLinkServer.ProcessingTrack(m_objTransaction.TransactionGUID, True)
                                End If
                                ' The sale call receives the device IP, instance 0's transaction
                                ' port, the device's own instance number, the amount, the refund
                                ' flag and the sale. It also receives the device's WorldPay type,
                                ' the device's instance record and the customer-not-present flag.
                                Dim objResult As cWorldPayHosp.cSendNoTableTransactionResult = m_objWorldPayHost.SendNoTableTransaction(m_szAppPath, m_objDevice.IP, objUseRec.m_lTransPort, m_objDevice.WorldPayInstanceNo, m_dAmountToProcess, IsRefundType, m_objTransaction, m_objDevice.m_eWorldPayType, objUsedRec, m_bCNP)
                                ' Only a send error is handled here. On success the form is left
                                ' open.
                                If objResult.m_bError Then
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.m_szError)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = objResult.m_szError
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Exit Sub
                                End If

                            ' Each report type below sends a single request on instance 0's
                            ' transaction port through WorldPayRequest. A transport error is shown
                            ' with the reply's Data and leaves the method at once, before anything
                            ' is decoded.
                            Case cChipAndPin.enumChipPinMode.eEFTReport

                                Select Case m_eReportNo
                                    Case eOciusReports.eXReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        objResult = WorldPayRequest(objUseRec.m_lTransPort)

                                        ' On a transport failure, the reply's Data is both what
                                        ' the operator sees and what becomes ErrorText, so the
                                        ' label and the result carry the same text.
                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If

                                        ' DecodeReply feeds the raw reply into the shared report
                                        ' object. ReportComplete then says whether a whole report
                                        ' was assembled, and only then is its XML read.
                                        m_objWorldPayReport.DecodeReply(objResult.Data)
                                        If m_objWorldPayReport.ReportComplete Then
                                            Dim objXML As XmlDocument = m_objWorldPayReport.XML

                                            ' The report view is made on first use, with the
                                            ' journal text and background colours from global
                                            ' options. Later reports reuse it, which is why it is
                                            ' cleared just below.
                                            If m_objReportView Is Nothing Then
                                                m_objReportView = New CustomControl.ReportView
                                                m_objReportView.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
                                                m_objReportView.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
                                            End If

                                            ' Clearing before the heading means a second report on
                                            ' the same view replaces the first, rather than being
                                            ' added after it.
                                            m_objReportView.ClearReport()

                                            Dim szCols() As String
                                            ' The width of sixteen X's sets the label column, so
                                            ' names of about sixteen characters fit before the
                                            ' right-aligned value column, which is 50 wide.
                                            Dim fCharWidth As Single = m_objReportView.GetCharWidth("XXXXXXXXXXXXXXXX", -1, System.Drawing.FontStyle.Regular)

                                            szCols = New String() {"WorldPay X Report"}
                                            ' The heading is a single 400-wide column, in bold at
                                            ' size 10.
                                            m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 400, StringAlignment.Near, 10, szFont))
                                            ' The heading is added as a normal line in the journal
                                            ' font colour, right after column 1 is set to the
                                            ' 400-wide layout. Later lines change column 1 again.
                                            m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal, False)


                                            ' The report XML is walked four levels deep. The name
                                            ' of the third-level element decides the layout, and
                                            ' each of its child nodes supplies the value. For a
                                            ' plain element that child is the text node, whose
                                            ' Value is what gets printed.
                                            For Each ob As XmlNode In objXML.ChildNodes
                                                For Each ob1 As XmlNode In ob.ChildNodes
                                                    For Each ob2 As XmlNode In ob1.ChildNodes
                                                        For Each ob3 As XmlNode In ob2.ChildNodes
                                                            ' The choice is made on the element's name but runs
                                                            ' once per child node. An element with several
                                                            ' children adds one report line per child, and an
                                                            ' element with no children adds no line.
                                                            Select Case ob2.Name.ToLower
                                                                ' A card scheme starts a new section: a blank line,
                                                                ' then the scheme name in bold and centred, in a
                                                                ' 200-wide column.
                                                                Case "cardscheme"
                                                                    m_objReportView.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.eSkipLine)
                                                                    szCols = New String() {ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 200, StringAlignment.Near, 10, szFont))
                                                                    m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eTextCentered, False)

                                                                ' Credit and debit totals arrive in minor units and
                                                                ' are shown with two decimals, so "12345" becomes
                                                                ' "123.45". CDbl throws on a value that is not
                                                                ' numeric.
                                                                Case "credittotals"
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    ' Column 2 starts at -1, is 50 wide and is
                                                                    ' right-aligned. Both columns are set again before
                                                                    ' every two-column line because a card-scheme line
                                                                    ' changes column 1 to 200 wide, and the next total
                                                                    ' must not inherit that width.
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                Case "debittotals"
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                ' Any other element prints its name and its raw
                                                                ' value, unchanged.
                                                                Case Else
                                                                    szCols = New String() {ob2.Name, ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)
                                                            End Select
                                                        Next
                                                    Next
                                                Next
                                            Next
                                            ' The view is invalidated once, after all lines have
                                            ' been added, rather than once per line.
                                            m_objReportView.SafeInvalidate()
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("X Report Complete"))
                                            ' On success, ErrorText is filled with the raw reply.
                                            ' A non-empty ErrorText does not mean failure; only
                                            ' m_eErrorCode tells.
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                            m_objResult.ErrorText = objResult.Data
                                            ' A complete X report always closes the form with OK,
                                            ' hosted or not. Only the incomplete case below looks
                                            ' at m_bWorldPayHosted.
                                            CloseForm(System.Windows.Forms.DialogResult.OK)

                                        Else
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("Failed To Get X Report"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = m_objWorldPayTRecord.TransactionError

                                            ' Many failure paths in this method still close the
                                            ' form with DialogResult.OK, so callers must read
                                            ' m_objResult.m_eErrorCode, not the dialog result. In
                                            ' hosted mode the operator sees the error and an OK
                                            ' button instead.
                                            If m_bWorldPayHosted Then
                                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Else
                                                CloseForm(System.Windows.Forms.DialogResult.OK)
                                            End If
                                        End If

                                    ' This builds the same layout as the X report above; only the
                                    ' title and completion text differ.
                                    Case eOciusReports.eZReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        ' As with the X report, a transport error leaves the
                                        ' method before the report view is touched, so the view
                                        ' keeps whatever it last showed.
                                        objResult = WorldPayRequest(objUseRec.m_lTransPort)

                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If

                                        m_objWorldPayReport.DecodeReply(objResult.Data)
                                        If m_objWorldPayReport.ReportComplete Then

                                            Dim objXML As XmlDocument = m_objWorldPayReport.XML

                                            If m_objReportView Is Nothing Then
                                                m_objReportView = New CustomControl.ReportView
                                                m_objReportView.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
                                                m_objReportView.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
                                            End If

                                            m_objReportView.ClearReport()
                                            Dim szCols() As String
                                            Dim fCharWidth As Single = m_objReportView.GetCharWidth("XXXXXXXXXXXXXXXX", -1, System.Drawing.FontStyle.Regular)

                                            ' The Z report heading uses the same 400-wide bold
                                            ' column as the X report.
                                            szCols = New String() {"WorldPay Z Report"}
                                            m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 400, StringAlignment.Near, 10, szFont))
                                            m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal, False)

                                            For Each ob As XmlNode In objXML.ChildNodes
                                                For Each ob1 As XmlNode In ob.ChildNodes
                                                    For Each ob2 As XmlNode In ob1.ChildNodes
                                                        For Each ob3 As XmlNode In ob2.ChildNodes
                                                            Select Case ob2.Name.ToLower
                                                                Case "cardscheme"
                                                                    m_objReportView.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.eSkipLine)
                                                                    szCols = New String() {ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 200, StringAlignment.Near, 10, szFont))
                                                                    m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eTextCentered, False)

                                                                Case "credittotals"
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                Case "debittotals"
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                Case Else
                                                                    szCols = New String() {ob2.Name, ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)
                                                            End Select
                                                        Next
                                                    Next
                                                Next
                                            Next
                                            m_objReportView.SafeInvalidate()
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("Z Report Complete"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                            m_objResult.ErrorText = objResult.Data
                                            CloseForm(System.Windows.Forms.DialogResult.OK)
                                        Else
                                            ' When the Z report is incomplete, the error text
                                            ' comes from the transaction record, not from the
                                            ' report reply.
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("Failed To Get Z Report"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = m_objWorldPayTRecord.TransactionError

                                            If m_bWorldPayHosted Then
                                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Else
                                                CloseForm(System.Windows.Forms.DialogResult.OK)
                                            End If
                                        End If

                                    ' Start-of-shift and end-of-shift reports only check that the
                                    ' request got through. The reply is not decoded.
                                    Case eOciusReports.eStartOfShiftSelectReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        objResult = WorldPayRequest(objUseRec.m_lTransPort)

                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If
                                        ' A successful shift request closes the form with OK
                                        ' without writing anything to m_objResult, so the result
                                        ' keeps the state it had before this call.
                                        CloseForm(System.Windows.Forms.DialogResult.OK)

                                    ' End of shift follows the same send-and-check steps as start
                                    ' of shift. Only the report number that reached this case
                                    ' differs.
                                    Case eOciusReports.eEndOfShiftSelectReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        objResult = WorldPayRequest(objUseRec.m_lTransPort)
                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If
                                        CloseForm(System.Windows.Forms.DialogResult.OK)

                                    ' Any other report number is refused without sending anything
                                    ' to EasyVTerminal, and the form stays open with an OK button.
                                    Case Else
                                        '<-- Not Handled
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = "Not Supported"
                                        SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)


                                End Select
                            ' Modes other than sale and report, including token modes and
                            ' reprints, are not offered through the at-table path and end as "Not
                            ' Supported".
                            Case Else
                                '<-- Not Handled
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Not Supported"
                                SafeUpdateLabel(cUsrTxt.Txt("WorldPay Hospitality Error"), m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)

                        End Select

                    Else
                        ' The label and the log show the load error from LoadApp, while ErrorText
                        ' gets the fixed "Failed To Load EasyVTerminal" text instead.
                        SafeUpdateLabel(cUsrTxt.Txt("WorldPay Hospitality Error"), objLoadResult.m_szError)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Failed To Load EasyVTerminal")
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                        cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & objLoadResult.m_szError)
                        CloseThreads()
                    End If

                Else
                    ' Reached only when the local install was offered and InstallEFT returned
                    ' False. A remote device never gets here, because bCont starts True and only
                    ' the local install can change it.
                    SafeUpdateLabel("", cUsrTxt.Txt("EasyVTerminal Not Installed"))
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("EasyVTerminal Not Installed")
                    SafeUpdateLabel("", m_objResult.ErrorText)
                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                    cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                    CloseThreads()

                End If

            ' The fixed-PED path is synchronous. EasyVTerminal is installed if needed and loaded,
            ' and the optional status and receipt sockets are opened. One request on the
            ' transaction port then returns the full reply, which is decoded and judged here.
            Case eEFTSystem.eWorldPayFixedPed
                Dim szDrive As String = GetRootDrive()
                Dim bCont As Boolean = True
                ' Unlike the at-table path, there is no local-device test here, so the YESEFT
                ' folder is checked on every call whatever the device's IP.
                If Not cUtilities.DirectoryExists(szDrive & ":\YESEFT") Then
                    bCont = InstallEFT(frmInstallSoftware.eInstallType.eWorldPayFixedPed, False)
                End If

                If bCont Then
                    Dim objEFTConfig As cChipAndPin.cWorldPayConfig = cChipAndPin.GetWorldPayConfig(szDrive)

                    ' This path always uses instance 0. Its hosted flag decides whether the status
                    ' port is opened and whether errors are shown or the form closes.
                    Dim objUsedRec As cChipAndPin.cWorldPayConfig.cWorldPaySettingsRec = objEFTConfig.GetInstanceRec(0)
                    m_bWorldPayHosted = objUsedRec.m_bHosted
                    objLoadResult = cChipAndPin.LoadApp(Me, m_objDevice, objUsedRec.m_lTransPort, m_szAppPath)

                    If objLoadResult.m_bLoaded Then
                        If m_bWorldPayHosted Then

                            ' The status record reads its message texts from the YESEFT folder
                            ' named in the config, before the status socket is connected.
                            m_objWorldPayStatusRec = New cWorldPayStatusRec
                            m_objWorldPayStatusRec.ReadMessages(objEFTConfig.m_szYesEFTFolder)


                            ' Status messages end with "99=0", with or without a trailing line
                            ' feed, so both forms are registered as packet terminators.
                            m_objWorldPayStatus = New cTCP(False, m_szAppPath, cLog.eLogType.eNone)
                            ' The status socket logs nothing (eLogType.eNone) and raises events.
                            ' Its port is instance 0's status port and its address is the device
                            ' IP.
                            m_objWorldPayStatus.Port = objUsedRec.m_lStatusPort
                            m_objWorldPayStatus.EnableEvents = True
                            m_objWorldPayStatus.AddPacketTerminator("99=0")
                            m_objWorldPayStatus.AddPacketTerminator("99=0" & vbLf)
                            SafeUpdateLabel("", cUsrTxt.Txt("Connecting To EasyVTerminal Status Port"))
                            ' A failed status or printer connection is only recorded in its flag.
                            ' The request below still goes ahead.
                            m_bWorldPayStatusConnected = m_objWorldPayStatus.Connect(objUsedRec.m_lStatusPort, m_objDevice.IP, 5)
                        End If


                        If objUsedRec.m_bSendReceipt Then

                            ' The receipt port is opened only when the config asks for receipts to
                            ' be sent. PushOnNoData is set on this socket only.
                            m_objWorldPayPrinter = New cTCP(False, m_szAppPath, cLog.eLogType.eNone)
                            m_objWorldPayPrinter.Port = objUsedRec.m_lReceiptPort
                            m_objWorldPayPrinter.EnableEvents = True
                            m_objWorldPayPrinter.PushOnNoData = True
                            SafeUpdateLabel("", cUsrTxt.Txt("Connecting To EasyVTerminal Printer Port"))
                            ' The receipt connect gets the same final argument of 5 as the status
                            ' connect, and its outcome is kept only in
                            ' m_bWorldPayPrinterConnected.
                            m_bWorldPayPrinterConnected = m_objWorldPayPrinter.Connect(objUsedRec.m_lReceiptPort, m_objDevice.IP, 5)

                        End If


                        ' Every mode below reads its whole answer from one synchronous
                        ' WorldPayRequest on instance 0's transaction port. The token and sale
                        ' modes decode it into m_objWorldPayTRecord, and the reports decode it
                        ' into m_objWorldPayReport.
                        Select Case m_eMainMode
                            Case cChipAndPin.enumChipPinMode.eGetTokenVerificationOnly
                                Dim objResult As TCP_REPLY_STRUCT
                                objResult = WorldPayRequest(objUsedRec.m_lTransPort)
                                If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = objResult.Data

                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Exit Sub
                                End If

                                ' The reply is parsed into the shared transaction record.
                                ' TransactionAccepted on that record then decides between the
                                ' success and decline branches.
                                m_objWorldPayTRecord.DecodeReply(m_szAppPath, objResult.Data)
                                If m_objWorldPayTRecord.TransactionAccepted Then
                                    ' On acceptance, each of these result fields is refilled from
                                    ' the record, so none of them keeps a value from an earlier
                                    ' request on this form.
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                    m_objResult.m_dValue = m_objWorldPayTRecord.TotalValue
                                    m_objResult.TransRef = m_objWorldPayTRecord.TransRef
                                    m_objResult.m_dGratuityTotal = m_objWorldPayTRecord.GratuityValue
                                    m_objResult.m_dCashBackTotal = m_objWorldPayTRecord.CashBackValue
                                    m_objResult.CardType = m_objWorldPayTRecord.CardType
                                    ' The token modes take the token from PGTRReferance and the
                                    ' card number from CardNumber. The sale path below uses Token
                                    ' and PAN instead, so keep each mode's mapping as it is.
                                    m_objResult.Token = m_objWorldPayTRecord.PGTRReferance
                                    m_objResult.MaskedCardNo = m_objWorldPayTRecord.CardNumber
                                    m_objResult.StartDate = m_objWorldPayTRecord.StartDate
                                    m_objResult.CardExpiryDate = m_objWorldPayTRecord.CardExpiryDate
                                    m_objResult.IssueNo = m_objWorldPayTRecord.IssueNo
                                    m_objResult.m_dCharityDonationValue = m_objWorldPayTRecord.CharityDonationValue
                                    ' On success the raw reply is kept in ErrorText next to the
                                    ' eNOError code, in the same way as the report paths.
                                    m_objResult.ErrorText = objResult.Data
                                    m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                                    m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                                    m_objResult.EFTType = m_eEFTType
                                    m_objResult.AuthCode = m_objWorldPayTRecord.AuthCode
                                    m_objResult.AuthDateTime = m_objWorldPayTRecord.AuthDateTime
                                    ' The stored currency is the record's converted-currency name,
                                    ' not the form's own currency code.
                                    m_objResult.EFTCurrency = m_objWorldPayTRecord.ConvertedCurrencyName

                                    m_objResult.CardIssueCode = m_objWorldPayTRecord.CardIssueCode
                                    m_objResult.CardIssueCodeDesc = m_objWorldPayTRecord.CardIssueCodeDesc
                                    ' Unless the device turns confirmation off, the completion
                                    ' text stays up for half a second before the form closes.
                                    If Not m_objDevice.DisableChipAndPinConfirm Then
                                        SafeUpdateLabel(m_objWorldPayTRecord.TransactionError, cUsrTxt.Txt("Transaction Complete") & ": " & FormatVal(m_objWorldPayTRecord.TotalValue))
                                        Thread.Sleep(500)
                                    End If
                                    CloseForm(System.Windows.Forms.DialogResult.OK)
                                Else
                                    ' A decline shows and stores the record's error text. The raw
                                    ' reply is stored only on acceptance.
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objWorldPayTRecord.TransactionError)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = m_objWorldPayTRecord.TransactionError
                                    If m_bWorldPayHosted Then
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Else
                                        CloseForm(System.Windows.Forms.DialogResult.OK)
                                        ' When not hosted, a declined token check closes the form
                                        ' with OK, so only the error code marks the failure.
                                        Exit Sub
                                    End If
                                End If

                            ' The same flow as token verification, with the same field mapping.
                            Case cChipAndPin.enumChipPinMode.eGetTokenWithValue
                                Dim objResult As TCP_REPLY_STRUCT
                                objResult = WorldPayRequest(objUsedRec.m_lTransPort)
                                If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = objResult.Data
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Exit Sub
                                End If

                                m_objWorldPayTRecord.DecodeReply(m_szAppPath, objResult.Data)
                                If m_objWorldPayTRecord.TransactionAccepted Then
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                    m_objResult.m_dValue = m_objWorldPayTRecord.TotalValue
                                    m_objResult.TransRef = m_objWorldPayTRecord.TransRef
                                    m_objResult.m_dGratuityTotal = m_objWorldPayTRecord.GratuityValue
                                    m_objResult.m_dCashBackTotal = m_objWorldPayTRecord.CashBackValue
                                    m_objResult.CardType = m_objWorldPayTRecord.CardType
                                    m_objResult.Token = m_objWorldPayTRecord.PGTRReferance
                                    m_objResult.MaskedCardNo = m_objWorldPayTRecord.CardNumber
                                    m_objResult.StartDate = m_objWorldPayTRecord.StartDate
                                    m_objResult.CardExpiryDate = m_objWorldPayTRecord.CardExpiryDate
                                    m_objResult.IssueNo = m_objWorldPayTRecord.IssueNo
                                    m_objResult.m_dCharityDonationValue = m_objWorldPayTRecord.CharityDonationValue
                                    m_objResult.ErrorText = objResult.Data
                                    m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                                    m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                                    m_objResult.EFTType = m_eEFTType
                                    m_objResult.AuthCode = m_objWorldPayTRecord.AuthCode
                                    m_objResult.AuthDateTime = m_objWorldPayTRecord.AuthDateTime
                                    m_objResult.EFTCurrency = m_objWorldPayTRecord.ConvertedCurrencyName

                                    m_objResult.CardIssueCode = m_objWorldPayTRecord.CardIssueCode
                                    m_objResult.CardIssueCodeDesc = m_objWorldPayTRecord.CardIssueCodeDesc
                                    If Not m_objDevice.DisableChipAndPinConfirm Then
                                        SafeUpdateLabel(m_objWorldPayTRecord.TransactionError, cUsrTxt.Txt("Transaction Complete") & ": " & FormatVal(m_objWorldPayTRecord.TotalValue))
                                        Thread.Sleep(500)
                                    End If
                                    CloseForm(System.Windows.Forms.DialogResult.OK)
                                Else
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objWorldPayTRecord.TransactionError)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = m_objWorldPayTRecord.TransactionError
                                    If m_bWorldPayHosted Then
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Else
                                        ' Unlike the other two modes there is no Exit Sub after
                                        ' this close, but nothing follows it in this case, so the
                                        ' method ends the same way.
                                        CloseForm(System.Windows.Forms.DialogResult.OK)
                                    End If
                                End If

                            Case cChipAndPin.enumChipPinMode.eTransaction
                                Dim objResult As TCP_REPLY_STRUCT = WorldPayRequest(objUsedRec.m_lTransPort)

                                If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = objResult.Data
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Exit Sub
                                End If

                                m_objWorldPayTRecord.DecodeReply(m_szAppPath, objResult.Data)
                                If m_objWorldPayTRecord.TransactionAccepted Then
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                    m_objResult.m_dValue = m_objWorldPayTRecord.TotalValue
                                    m_objResult.TransRef = m_objWorldPayTRecord.TransRef
                                    m_objResult.m_dGratuityTotal = m_objWorldPayTRecord.GratuityValue
                                    m_objResult.m_dCashBackTotal = m_objWorldPayTRecord.CashBackValue
                                    m_objResult.CardType = m_objWorldPayTRecord.CardType
                                    ' On the sale path, the token and masked card come from Token
                                    ' and PAN, not from the fields the token modes use.
                                    m_objResult.Token = m_objWorldPayTRecord.Token
                                    m_objResult.MaskedCardNo = m_objWorldPayTRecord.PAN
                                    m_objResult.StartDate = m_objWorldPayTRecord.StartDate
                                    m_objResult.CardExpiryDate = m_objWorldPayTRecord.CardExpiryDate
                                    m_objResult.IssueNo = m_objWorldPayTRecord.IssueNo
                                    m_objResult.m_dCharityDonationValue = m_objWorldPayTRecord.CharityDonationValue
                                    m_objResult.ErrorText = objResult.Data
                                    m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                                    m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                                    m_objResult.EFTType = m_eEFTType
                                    m_objResult.AuthCode = m_objWorldPayTRecord.AuthCode
                                    m_objResult.AuthDateTime = m_objWorldPayTRecord.AuthDateTime

                                    m_objResult.EFTCurrency = m_objWorldPayTRecord.ConvertedCurrencyName

                                    m_objResult.CardIssueCode = m_objWorldPayTRecord.CardIssueCode
                                    m_objResult.CardIssueCodeDesc = m_objWorldPayTRecord.CardIssueCodeDesc

                                    If Not m_objDevice.DisableChipAndPinConfirm Then
                                        SafeUpdateLabel(m_objWorldPayTRecord.TransactionError, cUsrTxt.Txt("Transaction Complete") & ": " & FormatVal(m_objWorldPayTRecord.TotalValue))
                                        Thread.Sleep(500)
                                    End If
                                    CloseForm(System.Windows.Forms.DialogResult.OK)
                                Else
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objWorldPayTRecord.TransactionError)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = m_objWorldPayTRecord.TransactionError
                                    If m_bWorldPayHosted Then
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Else
                                        CloseForm(System.Windows.Forms.DialogResult.OK)
                                        Exit Sub
                                    End If
                                End If

                            ' These reports match the At-Table reports above, but use instance 0's
                            ' transaction port.
                            Case cChipAndPin.enumChipPinMode.eEFTReport

                                Select Case m_eReportNo
                                    Case eOciusReports.eXReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        objResult = WorldPayRequest(objUsedRec.m_lTransPort)

                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If

                                        m_objWorldPayReport.DecodeReply(objResult.Data)
                                        If m_objWorldPayReport.ReportComplete Then
                                            Dim objXML As XmlDocument = m_objWorldPayReport.XML

                                            If m_objReportView Is Nothing Then
                                                m_objReportView = New CustomControl.ReportView
                                                m_objReportView.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
                                                m_objReportView.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
                                            End If

                                            m_objReportView.ClearReport()

                                            Dim szCols() As String
                                            Dim fCharWidth As Single = m_objReportView.GetCharWidth("XXXXXXXXXXXXXXXX", -1, System.Drawing.FontStyle.Regular)

                                            szCols = New String() {"WorldPay X Report"}
                                            m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 400, StringAlignment.Near, 10, szFont))
                                            m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal, False)


                                            For Each ob As XmlNode In objXML.ChildNodes
                                                For Each ob1 As XmlNode In ob.ChildNodes
                                                    For Each ob2 As XmlNode In ob1.ChildNodes
                                                        For Each ob3 As XmlNode In ob2.ChildNodes
                                                            Select Case ob2.Name.ToLower
                                                                Case "cardscheme"
                                                                    m_objReportView.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.eSkipLine)
                                                                    szCols = New String() {ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 200, StringAlignment.Near, 10, szFont))
                                                                    m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eTextCentered, False)

                                                                Case "credittotals"
                                                                    ' Worked values for the minor-unit format: "0"
                                                                    ' prints as "0.00", "7" as "0.07" and "-500" as
                                                                    ' "-5.00".
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                Case "debittotals"
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                Case Else
                                                                    szCols = New String() {ob2.Name, ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)
                                                            End Select
                                                        Next
                                                    Next
                                                Next
                                            Next
                                            m_objReportView.SafeInvalidate()
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("X Report Complete"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                            m_objResult.ErrorText = objResult.Data
                                            CloseForm(System.Windows.Forms.DialogResult.OK)
                                        Else
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("Failed To Get X Report"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = m_objWorldPayTRecord.TransactionError

                                            If m_bWorldPayHosted Then
                                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Else
                                                CloseForm(System.Windows.Forms.DialogResult.OK)
                                            End If
                                        End If

                                    ' This builds the same layout as the X report above; only the
                                    ' title and completion text differ.
                                    Case eOciusReports.eZReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        objResult = WorldPayRequest(objUsedRec.m_lTransPort)

                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If

                                        m_objWorldPayReport.DecodeReply(objResult.Data)
                                        If m_objWorldPayReport.ReportComplete Then
                                            Dim objXML As XmlDocument = m_objWorldPayReport.XML

                                            If m_objReportView Is Nothing Then
                                                m_objReportView = New CustomControl.ReportView
                                                m_objReportView.DefaultTextColor = cGlobalOptions.GetOption.JournalTextColour
                                                m_objReportView.BackColor = cGlobalOptions.GetOption.JournalBackGroundColour
                                            End If

                                            m_objReportView.ClearReport()

                                            Dim szCols() As String
                                            Dim fCharWidth As Single = m_objReportView.GetCharWidth("XXXXXXXXXXXXXXXX", -1, System.Drawing.FontStyle.Regular)

                                            szCols = New String() {"WorldPay Z Report"}
                                            m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 400, StringAlignment.Near, 10, szFont))
                                            m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal, False)


                                            For Each ob As XmlNode In objXML.ChildNodes
                                                For Each ob1 As XmlNode In ob.ChildNodes
                                                    For Each ob2 As XmlNode In ob1.ChildNodes
                                                        For Each ob3 As XmlNode In ob2.ChildNodes
                                                            Select Case ob2.Name.ToLower
                                                                Case "cardscheme"
                                                                    m_objReportView.AddLine(Nothing, CustomControl.ReportViewLine.enumPrinterLineTypes.eSkipLine)
                                                                    szCols = New String() {ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 200, StringAlignment.Near, 10, szFont))
                                                                    m_objReportView.AddLine(szCols, String.Empty, 10, System.Drawing.FontStyle.Bold, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eTextCentered, False)

                                                                Case "credittotals"
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                Case "debittotals"
                                                                    szCols = New String() {ob2.Name, Format(CDbl(ob3.Value) / 100, "#0.00")}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)

                                                                Case Else
                                                                    szCols = New String() {ob2.Name, ob3.Value}
                                                                    m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, fCharWidth, StringAlignment.Near, 8, szFont))
                                                                    m_objReportView.ColInfo(2, New CustomControl.ReportViewCol(-1, 50, StringAlignment.Far, 8, szFont))
                                                                    m_objReportView.AddLine(szCols, CustomControl.ReportViewLine.enumPrinterLineTypes.eTwoColumn)
                                                            End Select
                                                        Next
                                                    Next
                                                Next
                                            Next
                                            m_objReportView.SafeInvalidate()
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("Z Report Complete"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                            m_objResult.ErrorText = objResult.Data
                                            CloseForm(System.Windows.Forms.DialogResult.OK)
                                        Else
                                            SafeUpdateLabel(cUsrTxt.Txt("WorldPay Report"), cUsrTxt.Txt("Failed To Get Z Report"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = m_objWorldPayTRecord.TransactionError

                                            If m_bWorldPayHosted Then
                                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Else
                                                CloseForm(System.Windows.Forms.DialogResult.OK)
                                            End If
                                        End If

                                    Case eOciusReports.eStartOfShiftSelectReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        objResult = WorldPayRequest(objUsedRec.m_lTransPort)

                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If
                                        CloseForm(System.Windows.Forms.DialogResult.OK)

                                    Case eOciusReports.eEndOfShiftSelectReport
                                        Dim objResult As TCP_REPLY_STRUCT
                                        objResult = WorldPayRequest(objUsedRec.m_lTransPort)
                                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = objResult.Data
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            Exit Sub
                                        End If
                                        CloseForm(System.Windows.Forms.DialogResult.OK)

                                    Case Else
                                        '<-- Not Handled
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = "Not Supported"
                                        SafeUpdateLabel(cUsrTxt.Txt("WorldPay Hospitality Error"), m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)


                                End Select
                            ' Any mode other than the two token modes, sale and report, such as a
                            ' receipt reprint, is refused with "Not Supported".
                            Case Else
                                '<-- Not Handled
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Not Supported"
                                SafeUpdateLabel(cUsrTxt.Txt("WorldPay Hospitality Error"), m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)

                        End Select

                    Else
                        ' The label shows the fixed load-failure text as its title, with LoadApp's
                        ' own error beneath it. The log gets LoadApp's error, and ErrorText gets
                        ' the fixed text.
                        SafeUpdateLabel(cUsrTxt.Txt("Failed To Load EasyVTerminal"), objLoadResult.m_szError)
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Failed To Load EasyVTerminal")
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                        cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & objLoadResult.m_szError)
                        CloseThreads()
                    End If

                Else
                    ' Reached when the YESEFT folder was missing and InstallEFT returned False.
                    SafeUpdateLabel("", cUsrTxt.Txt("EasyVTerminal Not Installed"))
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("EasyVTerminal Not Installed")
                    SafeUpdateLabel("", m_objResult.ErrorText)
                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                    cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                    CloseThreads()
                End If

            ' Hosted Ocius is a synchronous exchange. A T record is sent through CommideaRequest,
            ' and its reply is decoded into m_objOciusTRecord, which was reset at the top of this
            ' method.
            Case eEFTSystem.eOciusHosted
                SafeUpdateLabel("", cUsrTxt.Txt("Connecting To Ocius"))
                ' At most two passes. If the first reply asks for a logon, a logon is sent and the
                ' second pass sends the T record again. Every other outcome leaves the loop.
                For i As Integer = 1 To 2
                    ' Both Boolean arguments are True on every send in this path. The plain
                    ' Verifone path further down passes False for the first one.
                    Dim objResult As TCP_REPLY_STRUCT = CommideaRequest(eOciusOperation.eSendTRecord, True, True)

                    If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                        ' If the operator pressed cancel, the failure ends quietly: the amounts
                        ' and card type are zeroed, no message is shown, and the form closes with
                        ' OK while the error code is set.
                        If m_bCancelPressed Then
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.m_dValue = 0
                            m_objResult.m_dGratuityTotal = 0
                            m_objResult.m_dCashBackTotal = 0
                            m_objResult.m_dCharityDonationValue = 0
                            m_objResult.CardType = String.Empty
                            m_objResult.ErrorText = String.Empty
                            CloseForm(System.Windows.Forms.DialogResult.OK)
                        Else
                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = objResult.Data
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                        End If
                        ' Any transport failure ends the loop after the first pass, so no logon or
                        ' resend is tried after it.
                        Exit For

                    End If

                    ' Decoding comes before NeedLogon and TransactionResult are read, because both
                    ' are taken from the decoded record.
                    m_objOciusTRecord.DecodeReply(objResult.Data)
                    ' The terminal wants a logon first. The logon is sent after DELAY_AFTERLOGON,
                    ' then there is a one-second pause before the T record is resent.
                    If m_objOciusTRecord.NeedLogon Then
                        Thread.Sleep(DELAY_AFTERLOGON)
                        ' The logon reply itself is not decoded. Only its transport error code is
                        ' checked before the resend pass.
                        objResult = CommideaRequest(eOciusOperation.eLogon, True, True)

                        If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                            SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            ' On a failed logon the stored error comes from the decoded T record,
                            ' not from the logon reply.
                            m_objResult.ErrorText = m_objOciusTRecord.TransactionError
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                            Exit For
                        Else
                            Thread.Sleep(1000)
                        End If
                    Else
                        ' A TransactionResult of 0 means success. Any other value is shown as the
                        ' terminal's error text.
                        If m_objOciusTRecord.TransactionResult = 0 Then
                            ' The completion text depends on the mode. A sale names the card type
                            ' and the total formatted by FormatVal, a report says "Report
                            ' Complete", and any other mode says "Complete".
                            Select Case m_eMainMode
                                Case cChipAndPin.enumChipPinMode.eTransaction
                                    SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("#1 Transaction Complete #2", m_objOciusTRecord.CardType, FormatVal(m_objOciusTRecord.TotalValue)))
                                Case cChipAndPin.enumChipPinMode.eEFTReport
                                    SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Report Complete"))
                                Case Else
                                    SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Complete"))
                            End Select
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                            ' TransRef is the record's merchant reference. CardNumberHash and
                            ' SuspectVersion are filled only by the Ocius-style paths in this
                            ' method, never by the WorldPay or PaySense paths.
                            m_objResult.m_dValue = m_objOciusTRecord.TotalValue
                            m_objResult.TransRef = m_objOciusTRecord.MerchantReferenceNumberInvoice
                            m_objResult.m_dGratuityTotal = m_objOciusTRecord.GratuityValue
                            m_objResult.m_dCashBackTotal = m_objOciusTRecord.CashBackValue
                            m_objResult.m_dCharityDonationValue = m_objOciusTRecord.CharityDonationValue
                            m_objResult.Token = m_objOciusTRecord.TokenID
                            m_objResult.CardNumberHash = m_objOciusTRecord.CardNumberHash
                            m_objResult.SuspectVersion = m_objOciusTRecord.SuspectIntegrationVersion
                            m_objResult.CardType = m_objOciusTRecord.CardType
                            m_objResult.StartDate = m_objOciusTRecord.StartDate
                            m_objResult.CardExpiryDate = m_objOciusTRecord.CardExpiryDate
                            m_objResult.AuthCode = m_objOciusTRecord.AuthCode
                            m_objResult.MaskedCardNo = m_objOciusTRecord.CardNumber
                            m_objResult.IssueNo = m_objOciusTRecord.IssueNo
                            m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                            m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                            m_objResult.EFTType = m_eEFTType
                            m_objResult.ErrorText = objResult.Data
                            ' The completion message stays on screen for a second before the form
                            ' closes.
                            Thread.Sleep(1000)
                            CloseForm(System.Windows.Forms.DialogResult.OK)

                        Else
                            ' A non-zero TransactionResult is shown with the record's error text
                            ' and an OK button. There is no pause, and the form stays open for the
                            ' operator.
                            SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objOciusTRecord.TransactionError)
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = m_objOciusTRecord.TransactionError
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                        End If
                        ' Every outcome of a decoded reply, except a logon request, ends the loop.
                        ' A second pass therefore only ever follows a successful logon.
                        Exit For

                    End If
                Next
                ' The serial port is closed whichever way the loop ends.
                CloseSerialPort()

            ' Verifone Point works through a cVerifonePoint object. A sale may ask the operator
            ' for cashback and a tip before DoTransaction is called, and a report is fetched and
            ' drawn into the report view here.
            Case eEFTSystem.eVerifonePoint
                Dim bTraining As Boolean = False
                ' With no sale object, the request counts as non-training. Otherwise the sale's
                ' training flag is used.
                If Not m_objTransaction Is Nothing Then
                    bTraining = m_objTransaction.TrainingTrack
                End If
                ' This object is made once and reused on later calls. Port 5015, the IP and the
                ' training flag are fixed when it is built.
                If m_objVerifonePoint Is Nothing Then m_objVerifonePoint = New cVerifonePoint(m_szAppPath, m_iThisEcrNo, m_szLocation, m_dtBusDate, m_objDevice.IP, 5015, m_objClerk.ClerkID, bTraining)

                Select Case m_eMainMode
                    Case cChipAndPin.enumChipPinMode.eTransaction
                        ' The customer-not-present flag is set on every sale, because the object
                        ' is reused.
                        m_objVerifonePoint.CustomerNotPresent = m_bCNP
                        SafeUpdateLabel("Verifone Point", cUsrTxt.Txt("Performing Transaction"))
                        ' Refunds skip the cashback and tip prompts. The sequence number is built
                        ' without a date.
                        If IsRefundType Then
                            ' Sale and refund both take their sequence number from the sale object
                            ' through GenerateVerifoneSeqNo_NoDate, so m_objTransaction must be
                            ' set for a transaction here. The tax amount m_dTax is sent with both.
                            m_objVerifonePoint.DoTransaction(cVerifonePoint.eTransType.eRefund, m_dAmountToProcess, IsRefundType, m_objTransaction.GenerateVerifoneSeqNo_NoDate(m_iThisEcrNo), m_dTax)
                        Else
                            Dim bWantCashBack As Boolean = False
                            ' When the device does not prompt for cashback, a half-second pause
                            ' replaces the question and cashback stays off.
                            If m_objDevice.PromptForCashBack Then
                                ' The question box is modal. Its answer is read from
                                ' ButtonSelected after ShowDialog returns, and the box is disposed
                                ' straight after.
                                Dim objMsgBox As frmMsgBox = New frmMsgBox("Cashback", "CashBack Required ?")
                                objMsgBox.initYesNo()
                                ' The cashback question picks the second button by itself after 40
                                ' seconds, which leaves cashback off. Only the first button turns
                                ' cashback on.
                                objMsgBox.SetAutoCloseTimeOut(40, frmPopupBase.eButtonSelected.eButton2)
                                objMsgBox.ShowDialog()
                                If objMsgBox.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then bWantCashBack = True
                                objMsgBox.Dispose()
                            Else
                                Thread.Sleep(500)
                                bWantCashBack = False
                            End If

                            Dim bUserCancelled As Boolean = False
                            If bWantCashBack Then
                                Dim dCashBack As Double
                                ' Cancelling the cashback amount cancels the whole sale. No tip is
                                ' asked for, the threads close, and the form closes with Cancel.
                                dCashBack = GetCashBackAmount(bUserCancelled, 0, 0)
                                If Not bUserCancelled Then
                                    ' A cashback amount is set on the object only when the entry
                                    ' was not cancelled. A cancel leaves bUserCancelled True,
                                    ' which skips both the tip and the sale.
                                    m_objVerifonePoint.CashBackValue = dCashBack
                                End If
                            End If

                            If Not bUserCancelled Then
                                ' The tip prompt appears only when the device asks for gratuity on
                                ' the till, and only after any cashback entry was completed.
                                If m_objDevice.m_bPromptForGratuityOnPOS Then
                                    Dim objEntryForm As frmEntry

                                    ' Tip entry takes up to nine characters with two decimals, and
                                    ' uses the global dialog timeout. Closing it any way other
                                    ' than OK leaves TipValue unset.
                                    objEntryForm = New frmEntry("Enter Tip", cMagCardConfig.eNumCardTypes.eNoLength, 4, False, False, String.Empty)
                                    objEntryForm.TopMost = True
                                    objEntryForm.DecimalPlaces = 2
                                    objEntryForm.MaxEntryLength = 9
                                    objEntryForm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                    objEntryForm.BringToFront()
                                    objEntryForm.ShowDialog()
                                    If objEntryForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                                        m_objVerifonePoint.TipValue = objEntryForm.ReturnValue
                                    End If
                                    objEntryForm.Dispose()
                                    objEntryForm = Nothing
                                End If
                            End If
                            If Not bUserCancelled Then
                                ' The sale is sent with the same arguments as the refund, but as
                                ' eSale. Its return value is not read here, and the form stays
                                ' open.
                                m_objVerifonePoint.DoTransaction(cVerifonePoint.eTransType.eSale, m_dAmountToProcess, IsRefundType, m_objTransaction.GenerateVerifoneSeqNo_NoDate(m_iThisEcrNo), m_dTax)
                            Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = String.Empty
                                CloseThreads()
                                ' This is the only place in the Verifone Point branch that closes
                                ' with DialogResult.Cancel. Other outcomes close with OK, show an
                                ' OK button, or leave the form open.
                                CloseForm(System.Windows.Forms.DialogResult.Cancel)
                            End If

                        End If

                    Case cChipAndPin.enumChipPinMode.eEFTReport
                        SafeUpdateLabel("Verifone Point", cUsrTxt.Txt("Performing Report"))

                        Dim objVerifoneResult As cVerifonePoint.cReportResult

                        ' VerifonePointReport chooses which report is requested. DoReport returns
                        ' an error flag and text, an optional title, and the report lines with
                        ' their columns.
                        objVerifoneResult = m_objVerifonePoint.DoReport(VerifonePointReport)

                        ' Report errors are shown with an OK button, and the threads are closed
                        ' here.
                        If Not objVerifoneResult.m_bError Then

                            If Not objVerifoneResult.m_arrReportLines Is Nothing Then

                                ' Without a report view the lines are not drawn, but the form
                                ' still closes with OK.
                                If Not m_objReportView Is Nothing Then
                                    Dim fScale As Single
                                    Dim sBuf() As String
                                    Dim iX As Integer
                                    Dim iStartX As Integer
                                    Dim iColWidth As Integer
                                    Dim objRepColumn As cVerifonePoint.cReportLine.cReportCol
                                    Dim fColWidth As Single



                                    m_objReportView.ClearReport()

                                    ' fScale is the width of one character at size 10, taken as
                                    ' the average over ten X's. The terminal gives column widths
                                    ' in characters, and they are multiplied by this to get
                                    ' drawing widths.
                                    fScale = m_objReportView.GetCharWidth("XXXXXXXXXX", 10, FontStyle.Regular) / 10

                                    If Not objVerifoneResult.m_szTitle Is Nothing Then
                                        ' The title gets 40 characters of width, centred, in size
                                        ' 12.
                                        m_objReportView.ColInfo(1, New CustomControl.ReportViewCol(0, 40 * fScale, StringAlignment.Center, 12, szFont))
                                        m_objReportView.AddHeading(objVerifoneResult.m_szTitle, szFont)
                                    End If

                                    ' Each report line sets its own column layout, and the columns
                                    ' sit side by side. For example, with fScale 7 and column
                                    ' widths of 10, 20 and 8 characters, the columns start at 0,
                                    ' 70 and 210 and are 70, 140 and 56 wide.
                                    For Each objLine As cVerifonePoint.cReportLine In objVerifoneResult.m_arrReportLines
                                        ' Column numbers restart at 1, and the running start at 0,
                                        ' for every line, so each line is laid out from the left
                                        ' edge with its own widths.
                                        iX = 1
                                        iStartX = 0
                                        iColWidth = 0
                                        fColWidth = 0
                                        sBuf = Nothing
                                        For Each objRepColumn In objLine.m_arrCols
                                            fColWidth = objRepColumn.m_iColWidth * fScale
                                            m_objReportView.ColInfo(iX, New CustomControl.ReportViewCol(iStartX, fColWidth, objRepColumn.m_eJustify, 10, szFont))
                                            iX += 1
                                            ' iStartX is an Integer, so each running start is
                                            ' rounded as the Single width is added. Fractional
                                            ' widths can shift later columns by a pixel.
                                            iStartX += fColWidth
                                            ' sBuf grows by one slot per column, so its entries
                                            ' line up with the column numbers set above. Column 1
                                            ' is at index 0.
                                            If sBuf Is Nothing Then
                                                iColWidth = 0
                                            Else
                                                iColWidth = sBuf.Length
                                            End If
                                            ' ReDim Preserve keeps the earlier cells. When sBuf
                                            ' already holds two entries, iColWidth is 2, the array
                                            ' grows to three slots, and sBuf(2) takes this
                                            ' column's text.
                                            ReDim Preserve sBuf(iColWidth)
                                            sBuf(iColWidth) = objRepColumn.m_szText
                                        Next
                                        ' Every Verifone line is drawn at size 10, in regular
                                        ' style and the journal font colour, whatever its column
                                        ' count.
                                        m_objReportView.AddLine(sBuf, String.Empty, 10, System.Drawing.FontStyle.Regular, m_objJournalFontColour, CustomControl.ReportViewLine.enumPrinterLineTypes.eNormal, False)
                                    Next

                                    m_objReportView.SafeInvalidate()
                                End If
                            End If
                            ' A successful report closes with OK, whether or not it had lines to
                            ' show.
                            CloseForm(System.Windows.Forms.DialogResult.OK)
                        Else
                            '<-- Some Kind Of Error
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = objVerifoneResult.m_szError
                            SafeUpdateLabel(cUsrTxt.Txt("Verifone Point Error"), m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                            cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                            CloseThreads()
                        End If



                    ' Modes other than sale and report are refused and logged, the threads are
                    ' closed, and the operator gets an OK button.
                    Case Else
                        '<-- Not Handled
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Not Supported")
                        SafeUpdateLabel(cUsrTxt.Txt("Verifone Point Error"), m_objResult.ErrorText)
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                        cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                        CloseThreads()

                End Select

            ' Hosted Ocius through the Engage terminal first asks the terminal for its logon state
            ' with REQINFO and logs on when needed. It then connects the status port and starts
            ' its event watcher. The exchange carries on through HandleTransactionReadyStatus and
            ' the status events.
            Case eEFTSystem.eHosted
                ' An integration version below 1 means it has not been read yet. It is fetched
                ' from the Commidea settings and stored on the device object for this and later
                ' calls; if the lookup returns Nothing, the value stays as it was.
                If m_objDevice.m_dIntegrationVersion < 1 Then
                    Dim objcGetIntegrationVersionResult = GetCommideaSettings(m_objDevice.m_eEftSystem)
                    If Not objcGetIntegrationVersionResult Is Nothing Then
                        m_objDevice.m_dIntegrationVersion = objcGetIntegrationVersionResult.m_dIntegrationVersion
                    End If
                End If
                GetRootDrive()

                ' The transaction and logon sockets are only set up here, not connected.
                m_objOciusTransaction = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusTransaction.EnableEvents = False
                m_objOciusTransaction.IP = m_objDevice.IP
                m_objOciusTransaction.Port = OCIUS_TRANS_PORT

                m_objOciusLogon = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusLogon.EnableEvents = False
                m_objOciusLogon.IP = m_objDevice.IP
                ' The logon socket gets the same address and transaction port as the transaction
                ' socket. Neither socket is connected in this method.
                m_objOciusLogon.Port = OCIUS_TRANS_PORT

                ' If cancel was already pressed, nothing beyond these two sockets is set up, and
                ' the branch ends without touching m_objResult.
                If Not m_bCancelPressed Then
                    If Not m_objOciusTransaction Is Nothing Then
                        If Not m_bCancelPressed Then
                            m_objOciusStatus = New cTCP(False, m_szAppPath, m_eLogID)
                            ' Only the status socket asks for fail-over. Like the other two
                            ' sockets, it raises no events.
                            m_objOciusStatus.WantFailOver = True
                            m_objOciusStatus.EnableEvents = False
                            ' The payment application is loaded against the status port before any
                            ' terminal query.
                            objLoadResult = cChipAndPin.LoadApp(Me, m_objDevice, OCIUS_STATUS_PORT, m_szAppPath)
                            If objLoadResult.m_bLoaded Then
                                ' bLoggedOn gates everything after the logon check.
                                ' bNeedOciusLogon marks a logon made during this call, and its
                                ' only effect is a one-second wait before the status port is
                                ' flushed.
                                Dim bNeedOciusLogon As Boolean = False
                                Dim bLoggedOn As Boolean = False
                                Dim objUserRQuestReply As cVerifoneEngageHosp.cSession.REQINFOResult

                                objUserRQuestReply = New cVerifoneEngageHosp.cSession.REQINFOResult

                                Dim objResult As cSimpleTCPClient.cGetPacketResult
                                ' REQINFO asks the terminal for its logon state, with a
                                ' five-second timeout.
                                objResult = SendMessage("REQINFO,3", 5, m_objDevice.IP, "Connecting To " & m_objDevice.IP)
                                If objResult.m_eErrorCode = cSimpleTCPClient.eErrorCode.eSuccess Then
                                    SafeUpdateLabel("Status", "Connected OK")

                                    ' Decode fills the reply's Code and Message, which the retry
                                    ' and logon checks below rely on.
                                    objUserRQuestReply.Decode(objResult.DataNoCR)
                                    ' A reply code of -90 gets one retry after half a second. The
                                    ' second reply replaces the first only if it arrived.
                                    If objUserRQuestReply.Code = -90 Then
                                        Thread.Sleep(500)
                                        objResult = SendMessage("REQINFO,3", 5, m_objDevice.IP, "Connecting To " & m_objDevice.IP)
                                        If objResult.m_eErrorCode = cSimpleTCPClient.eErrorCode.eSuccess Then
                                            objUserRQuestReply.Decode(objResult.DataNoCR)
                                        End If
                                    End If
                                    ' "NOTLOGGEDIN" means a logon is needed, using the user ID and
                                    ' PIN stored on the device. Both must be non-empty, or the
                                    ' operator is told they are not set.
                                    If objUserRQuestReply.Message.Contains("NOTLOGGEDIN") Then

                                        If m_objDevice.UserID.Length > 0 And m_objDevice.PIN.Length > 0 Then
                                            ' The login record takes the device's stored user ID
                                            ' and PIN, and its SendString is what goes to the
                                            ' terminal below.
                                            Dim obLON As cOciusLoginRecord = New cOciusLoginRecord
                                            obLON.m_szUserID = m_objDevice.UserID
                                            obLON.m_szPIN = m_objDevice.PIN
                                            ' The menu options offered after logon are new
                                            ' transaction, select bill and log off.
                                            obLON.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eNewTransaction)
                                            obLON.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eSelectBill)
                                            obLON.AddMainMenuOption(cOciusLoginRecord.eMainMenuOption.eLogoff)
                                            ' The logon gets a 30-second timeout, longer than the
                                            ' status query.
                                            objResult = SendMessage(obLON.SendString, 30, m_objDevice.IP, "Logging On")
                                            If objResult.m_eErrorCode = cSimpleTCPClient.eErrorCode.eSuccess Then
                                                ' The logon reply is decoded into the same record,
                                                ' and its LoggedIn flag decides the outcome. A
                                                ' refusal shows the record's LogonError.
                                                obLON.DecodeReply(objResult.DataNoCR)
                                                If obLON.LoggedIn Then
                                                    bLoggedOn = True
                                                    bNeedOciusLogon = True

                                                    ' A half-second pause follows a successful logon,
                                                    ' before the status port is connected.
                                                    Thread.Sleep(500)
                                                Else
                                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                                    m_objResult.ErrorText = obLON.LogonError
                                                    SafeUpdateLabel("", m_objResult.ErrorText)
                                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                                End If
                                            Else
                                                ' A failure to send the logon shows the TCP client's
                                                ' own error message, not a logon error.
                                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                                m_objResult.ErrorText = objResult.ErrorMessage
                                                SafeUpdateLabel("", m_objResult.ErrorText)
                                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                            End If
                                        Else
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = " User And/Or Pin Not Set On EFT Device"
                                            SafeUpdateLabel("", m_objResult.ErrorText)
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                        End If


                                    ElseIf objUserRQuestReply.Message.ToUpper.StartsWith("IN;") Then
                                        bLoggedOn = True
                                    Else
                                        ' Any other REQINFO message is taken as an error and shown
                                        ' to the operator as it stands.
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = objUserRQuestReply.Message
                                        SafeUpdateLabel("", m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    End If

                                Else
                                    ' Either failure text is copied from the reply object into
                                    ' ErrorText and shown on the label with an OK button.
                                    objUserRQuestReply.IsError = True
                                    ' A timeout is reported as a failure to connect; other errors
                                    ' pass the client's own message through.
                                    If objResult.m_eErrorCode = cSimpleTCPClient.eErrorCode.eTimeOut Then
                                        objUserRQuestReply.Message = cUsrTxt.Txt("Failed To Connect To Device")
                                    Else
                                        objUserRQuestReply.Message = objResult.ErrorMessage
                                    End If
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = objUserRQuestReply.Message
                                    SafeUpdateLabel("", m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                End If

                                ' Every failure above leaves bLoggedOn False, so the status port
                                ' is never connected after an error has already been shown.
                                If bLoggedOn Then
                                    ' On a successful connect, the socket's timeout is raised to
                                    ' 30 seconds. On failure, the status-port error includes the
                                    ' device IP and its DeviceConnectError text.
                                    If m_objOciusStatus.Connect(OCIUS_STATUS_PORT, m_objDevice.IP, 5) Then
                                        SafeUpdateLabel("", cUsrTxt.Txt("Connected To Engage PAT Complete"))
                                        m_objOciusStatus.TimeOutSeconds = 30
                                        ' After a fresh logon, there is an extra one-second wait
                                        ' before the status port is flushed.
                                        If bNeedOciusLogon Then
                                            Thread.Sleep(1000)
                                        End If
                                        ' Status data is flushed before and after the event
                                        ' watcher starts, so only status from this request is
                                        ' read.
                                        m_objOciusStatus.Flush()
                                        ' StartEventWatcher reports whether the watcher began.
                                        ' False ends the request with "Failed To Start Event
                                        ' Watchers" and an OK button.
                                        Dim bState1 As Boolean = m_objOciusStatus.StartEventWatcher()
                                        Dim bState2 As Boolean = True
                                        If Not bState1 Or Not bState2 Then
                                            SafeUpdateLabel("", cUsrTxt.Txt("Failed To Start Event Watchers"))
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Failed To Start Event Watchers")
                                            SafeUpdateLabel("", m_objResult.ErrorText)
                                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                                        Else
                                            m_objOciusStatus.Flush()

                                            ' HandleTransactionReadyStatus runs only after the
                                            ' second flush, once the watcher is running.
                                            HandleTransactionReadyStatus()

                                            ' In unattended mode this method does not wait.
                                            ' Otherwise the transaction, report and reprint modes
                                            ' wait for the status exchange.
                                            If Not m_bUnattendedMode Then
                                                If m_eMainMode = cChipAndPin.enumChipPinMode.eTransaction Then
                                                    WaitForComms()
                                                End If
                                                If m_eMainMode = cChipAndPin.enumChipPinMode.eEFTReport Then
                                                    WaitForComms()
                                                End If
                                                If m_eMainMode = cChipAndPin.enumChipPinMode.eReprintEFTReceipt Then
                                                    WaitForComms()
                                                End If
                                            End If
                                        End If

                                    Else
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To Status Port") & vbCrLf & "On IP: " & m_objDevice.IP & vbCrLf & m_objDevice.DeviceConnectError
                                        SafeUpdateLabel(cUsrTxt.Txt("Failed To Connect"), m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                        cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                                        CloseThreads()
                                    End If

                                Else
                                    ' When bLoggedOn is False, the text stored by whichever check
                                    ' failed is kept. The generic status-port text is used only if
                                    ' ErrorText is still empty.
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    If String.IsNullOrEmpty(m_objResult.ErrorText) Then m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To Status Port") & vbCrLf & "On IP: " & m_objDevice.IP & vbCrLf & m_objDevice.DeviceConnectError
                                    ' No label or OK button is added here, because each check
                                    ' above that leaves bLoggedOn False has already shown its own.
                                    CloseThreads()
                                End If

                            Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Failed To Load Payment Application" & vbCrLf & objLoadResult.m_szError
                                SafeUpdateLabel(cUsrTxt.Txt("Failed To Load Payment Application"), m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                                CloseThreads()
                            End If
                        End If
                    End If
                End If

            ' This is the same setup as the hosted path above, but without the REQINFO logon
            ' check. It waits in transaction, report and reprint modes.
            Case eEFTSystem.eSentinelHosted
                If m_objDevice.m_dIntegrationVersion < 1 Then
                    Dim objcGetIntegrationVersionResult = GetCommideaSettings(m_objDevice.m_eEftSystem)
                    If Not objcGetIntegrationVersionResult Is Nothing Then
                        m_objDevice.m_dIntegrationVersion = objcGetIntegrationVersionResult.m_dIntegrationVersion
                    End If
                End If
                GetRootDrive()

                m_objOciusTransaction = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusTransaction.EnableEvents = False
                m_objOciusTransaction.IP = m_objDevice.IP
                m_objOciusTransaction.Port = OCIUS_TRANS_PORT
                m_objOciusLogon = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusLogon.EnableEvents = False
                m_objOciusLogon.IP = m_objDevice.IP
                m_objOciusLogon.Port = OCIUS_TRANS_PORT

                If Not m_bCancelPressed Then
                    If Not m_objOciusTransaction Is Nothing Then
                        If Not m_bCancelPressed Then
                            m_objOciusStatus = New cTCP(False, m_szAppPath, m_eLogID)
                            m_objOciusStatus.WantFailOver = True
                            m_objOciusStatus.EnableEvents = False

                            objLoadResult = cChipAndPin.LoadApp(Me, m_objDevice, OCIUS_STATUS_PORT, m_szAppPath)
                            If objLoadResult.m_bLoaded Then
                                ' The label names the device IP while the status port is being
                                ' connected.
                                SafeUpdateLabel(cUsrTxt.Txt("Connecting"), "Connecting To " & m_objDevice.IP)
                                If m_objOciusStatus.Connect(OCIUS_STATUS_PORT, m_objDevice.IP, 5) Then
                                    SafeUpdateLabel("", cUsrTxt.Txt("Connected To Sentinel Complete"))
                                    m_objOciusStatus.TimeOutSeconds = 30
                                    ' Unlike the hosted Ocius path, the status port is not flushed
                                    ' here, and HandleTransactionReadyStatus is not called before
                                    ' waiting.
                                    Dim bState1 As Boolean = m_objOciusStatus.StartEventWatcher()
                                    Dim bState2 As Boolean = True
                                    If Not bState1 Or Not bState2 Then
                                        SafeUpdateLabel("", cUsrTxt.Txt("Failed To Start Event Watchers"))
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = cUsrTxt.Txt("Failed To Start Event Watchers")
                                        SafeUpdateLabel("", m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Else
                                        If Not m_bUnattendedMode Then
                                            If m_eMainMode = cChipAndPin.enumChipPinMode.eTransaction Then
                                                WaitForComms()
                                            End If
                                            If m_eMainMode = cChipAndPin.enumChipPinMode.eEFTReport Then
                                                WaitForComms()
                                            End If
                                            If m_eMainMode = cChipAndPin.enumChipPinMode.eReprintEFTReceipt Then
                                                WaitForComms()
                                            End If
                                        End If
                                    End If
                                Else
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To Status Port") & vbCrLf & "On IP: " & m_objDevice.IP & vbCrLf & m_objDevice.DeviceConnectError
                                    SafeUpdateLabel(cUsrTxt.Txt("Failed To Connect"), m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                                    CloseThreads()
                                End If

                            Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Failed To Load Payment Application" & vbCrLf & objLoadResult.m_szError
                                SafeUpdateLabel(cUsrTxt.Txt("Failed To Load Payment Application"), m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                                CloseThreads()
                            End If
                        End If
                    End If
                End If

            ' The plain Verifone path is a synchronous T-record exchange like hosted Ocius. The
            ' difference is that a timeout is recovered by asking for the terminal's last message,
            ' instead of failing at once.
            Case eEFTSystem.eVerifone
                GetRootDrive()
                SafeUpdateLabel("", cUsrTxt.Txt("Connecting To Ocius"))
                ' At most two passes. Only the logon case loops back to resend.
                For i As Integer = 1 To 2
                    ' This path passes False as CommideaRequest's first Boolean argument, where
                    ' hosted Ocius passes True.
                    Dim objResult As TCP_REPLY_STRUCT = CommideaRequest(eOciusOperation.eSendTRecord, False, True)
                    Dim iLen As Integer = objResult.Data.Length

                    Select Case objResult.eErrorCode

                        ' On a timeout the request is not sent again. Instead the terminal's last
                        ' message is requested and decoded as the reply.
                        Case eTCPErrorCodes.eTimeOut
                            objResult = CommideaRequest(eOciusOperation.eRequestLastMessage, False, True)
                            If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = m_objOciusTRecord.TransactionError
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                Exit Sub
                            End If

                            ' The recovered last message is decoded exactly as a direct reply
                            ' would be, and a TransactionResult of 0 again means success.
                            m_objOciusTRecord.DecodeReply(objResult.Data)
                            If m_objOciusTRecord.TransactionResult = 0 Then
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                m_objResult.m_dValue = m_objOciusTRecord.TotalValue
                                m_objResult.TransRef = m_objOciusTRecord.MerchantReferenceNumberInvoice
                                m_objResult.m_dGratuityTotal = m_objOciusTRecord.GratuityValue
                                m_objResult.m_dCashBackTotal = m_objOciusTRecord.CashBackValue
                                m_objResult.m_dCharityDonationValue = m_objOciusTRecord.CharityDonationValue
                                m_objResult.Token = m_objOciusTRecord.TokenID
                                m_objResult.CardNumberHash = m_objOciusTRecord.CardNumberHash
                                m_objResult.SuspectVersion = m_objOciusTRecord.SuspectIntegrationVersion
                                m_objResult.CardType = m_objOciusTRecord.CardType
                                m_objResult.StartDate = m_objOciusTRecord.StartDate
                                m_objResult.CardExpiryDate = m_objOciusTRecord.CardExpiryDate
                                m_objResult.AuthCode = m_objOciusTRecord.AuthCode
                                m_objResult.MaskedCardNo = m_objOciusTRecord.CardNumber
                                m_objResult.IssueNo = m_objOciusTRecord.IssueNo
                                m_objResult.ErrorText = objResult.Data
                                m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                                m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                                m_objResult.EFTType = m_eEFTType
                                ' Unless the device turns confirmation off, a completion text
                                ' matching the mode is shown for half a second before closing.
                                If Not m_objDevice.DisableChipAndPinConfirm Then
                                    Select Case m_eMainMode
                                        Case cChipAndPin.enumChipPinMode.eTransaction
                                            SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("#1 Transaction Complete #2", m_objOciusTRecord.CardType, FormatVal(m_objOciusTRecord.TotalValue)))

                                        Case cChipAndPin.enumChipPinMode.eEFTReport
                                            SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Report Complete"))

                                        ' The Verifone path is the only one in this method with a
                                        ' separate "Reprint Complete" text.
                                        Case cChipAndPin.enumChipPinMode.eReprintEFTReceipt
                                            SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Reprint Complete"))

                                        Case Else
                                            SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Complete"))

                                    End Select
                                    Thread.Sleep(500)
                                End If
                                CloseForm(System.Windows.Forms.DialogResult.OK)
                                Exit Sub
                            Else
                                SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objOciusTRecord.TransactionError)
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = m_objOciusTRecord.TransactionError
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                Exit Sub
                            End If


                        Case eTCPErrorCodes.eNOERROR
                            m_objOciusTRecord.DecodeReply(objResult.Data)
                            ' The logon is sent after 700 ms, followed by a one-second pause
                            ' before the second pass.
                            If m_objOciusTRecord.NeedLogon Then
                                Thread.Sleep(700)
                                objResult = CommideaRequest(eOciusOperation.eLogon, False, True)
                                If objResult.eErrorCode <> eTCPErrorCodes.eNOERROR Then
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = m_objOciusTRecord.TransactionError
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Exit Sub
                                Else
                                    Thread.Sleep(1000)
                                End If
                            Else
                                If m_objOciusTRecord.TransactionResult = 0 Then

                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                    m_objResult.m_dValue = m_objOciusTRecord.TotalValue
                                    m_objResult.TransRef = m_objOciusTRecord.MerchantReferenceNumberInvoice
                                    m_objResult.m_dGratuityTotal = m_objOciusTRecord.GratuityValue
                                    m_objResult.m_dCashBackTotal = m_objOciusTRecord.CashBackValue
                                    m_objResult.m_dCharityDonationValue = m_objOciusTRecord.CharityDonationValue
                                    m_objResult.Token = m_objOciusTRecord.TokenID
                                    m_objResult.CardNumberHash = m_objOciusTRecord.CardNumberHash
                                    m_objResult.SuspectVersion = m_objOciusTRecord.SuspectIntegrationVersion
                                    m_objResult.CardType = m_objOciusTRecord.CardType
                                    m_objResult.StartDate = m_objOciusTRecord.StartDate
                                    m_objResult.CardExpiryDate = m_objOciusTRecord.CardExpiryDate
                                    m_objResult.AuthCode = m_objOciusTRecord.AuthCode
                                    m_objResult.MaskedCardNo = m_objOciusTRecord.CardNumber
                                    m_objResult.IssueNo = m_objOciusTRecord.IssueNo
                                    m_objResult.ErrorText = objResult.Data
                                    m_objResult.CustomerEFTPrinted = CustomerReceiptPrinted
                                    m_objResult.MerchantEftPrinted = MerchantReceiptPrinted
                                    m_objResult.EFTType = m_eEFTType
                                    If Not m_objDevice.DisableChipAndPinConfirm Then
                                        Select Case m_eMainMode
                                            Case cChipAndPin.enumChipPinMode.eTransaction
                                                SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("#1 Transaction Complete #2", m_objOciusTRecord.CardType, FormatVal(m_objOciusTRecord.TotalValue)))

                                            Case cChipAndPin.enumChipPinMode.eEFTReport
                                                SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Report Complete"))

                                            Case cChipAndPin.enumChipPinMode.eReprintEFTReceipt
                                                SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Reprint Complete"))

                                            Case Else
                                                SafeUpdateLabel(m_objOciusTRecord.TransactionError, cUsrTxt.Txt("Complete"))

                                        End Select
                                        Thread.Sleep(500)
                                    End If
                                    CloseForm(System.Windows.Forms.DialogResult.OK)
                                    Exit Sub

                                Else
                                    SafeUpdateLabel(cUsrTxt.Txt("Error"), m_objOciusTRecord.TransactionError)
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = m_objOciusTRecord.TransactionError
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Exit Sub
                                End If
                            End If


                        ' Any other transport error ends the request, with the reply's Data as
                        ' ErrorText.
                        Case Else
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = objResult.Data
                            ' When the operator pressed cancel, the error is recorded without a
                            ' message or an OK button.
                            If m_bCancelPressed Then
                            Else
                                SafeUpdateLabel(cUsrTxt.Txt("Error"), objResult.Data)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                            End If
                            Exit Sub
                    End Select
                Next

            ' Ocius connects its status port directly, before loading any application, and then
            ' starts the event watcher. Unlike the other Ocius-style paths it never calls
            ' WaitForComms, so this method returns once the watcher is started.
            Case eEFTSystem.eOcius
                If m_objDevice.m_dIntegrationVersion < 1 Then
                    Dim objcGetIntegrationVersionResult = GetCommideaSettings(m_objDevice.m_eEftSystem)
                    If Not objcGetIntegrationVersionResult Is Nothing Then
                        m_objDevice.m_dIntegrationVersion = objcGetIntegrationVersionResult.m_dIntegrationVersion
                    End If
                End If
                GetRootDrive()

                m_objOciusTransaction = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusTransaction.EnableEvents = False
                m_objOciusTransaction.IP = m_objDevice.IP
                m_objOciusTransaction.Port = OCIUS_TRANS_PORT
                m_objOciusLogon = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusLogon.EnableEvents = False
                m_objOciusLogon.IP = m_objDevice.IP
                m_objOciusLogon.Port = OCIUS_TRANS_PORT

                If Not m_bCancelPressed Then
                    If Not m_objOciusTransaction Is Nothing Then
                        If Not m_bCancelPressed Then
                            m_objOciusStatus = New cTCP(False, m_szAppPath, m_eLogID)
                            m_objOciusStatus.WantFailOver = True
                            m_objOciusStatus.EnableEvents = False
                            SafeUpdateLabel("", cUsrTxt.Txt("Connecting To Ocius Status Port"))
                            Dim bConnected As Boolean = m_objOciusStatus.Connect(OCIUS_STATUS_PORT, m_objDevice.IP, 5)
                            ' If the status port does not answer and cancel was not pressed, the
                            ' payment application is started with port 0. This call still reports
                            ' the connection failure below.
                            If Not bConnected AndAlso Not m_bCancelPressed Then
                                cChipAndPin.LoadApp(Me, m_objDevice, 0, m_szAppPath)
                            End If
                            If bConnected Then
                                SafeUpdateLabel("", cUsrTxt.Txt("Connected To Ocius Status Port"))
                            Else
                                SafeUpdateLabel("", cUsrTxt.Txt("Failed To Connect To Ocius Status Port"))
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To Ocius Status") & vbCrLf & cUsrTxt.Txt("On IP #1", m_objDevice.IP) & vbCrLf & m_objDevice.DeviceConnectError
                                SafeUpdateLabel("", m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                                CloseThreads()
                            End If

                            If Not m_objOciusStatus Is Nothing Then
                                SafeUpdateLabel("", cUsrTxt.Txt("Connected To Ocius Complete"))
                                m_objOciusStatus.TimeOutSeconds = 30
                                ' The event watcher starts even after a failed connect, because
                                ' the status object is always set at this point.
                                Dim bState1 As Boolean = m_objOciusStatus.StartEventWatcher()
                                Dim bState2 As Boolean = True
                                If Not bState1 Or Not bState2 Then
                                    SafeUpdateLabel("", cUsrTxt.Txt("Failed To Start Event Watchers"))
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = cUsrTxt.Txt("Failed To Start Event Watchers")
                                    SafeUpdateLabel("", m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                End If
                            Else
                                SafeUpdateLabel("", cUsrTxt.Txt("Failed To Connect To Ocius") & vbCrLf & "On IP: " & m_objDevice.IP & vbCrLf & m_objDevice.DeviceConnectError)
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To Ocius") & vbCrLf & "On IP: " & m_objDevice.IP & vbCrLf & m_objDevice.DeviceConnectError
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                            End If
                        End If
                    End If
                End If

            Case eEFTSystem.eeService
                ' A new eService object is made on every call, so no link from an earlier call is
                ' reused.
                m_objeServiceTransaction = New ceServiceEFT
                Dim szAddress As String = String.Empty
                Dim iPort As Integer = 0

                Select Case m_objDevice.CommsType
                    ' A serial link addresses the port as "COM" plus the number, so port 3 becomes
                    ' "COM3"; the TCP port stays 0.
                    Case cEFTDevices.eCommsType.eSerial
                        m_objeServiceTransaction.CommsType = ceServiceEFT.eCommsType.eSerial
                        szAddress = "COM" & CStr(m_objDevice.m_iComPort)

                    Case cEFTDevices.eCommsType.eTCPIP
                        m_objeServiceTransaction.CommsType = ceServiceEFT.eCommsType.eTCPIP
                        szAddress = m_objDevice.IP
                        iPort = m_objDevice.PortNo
                        ' TCP defaults: port 3000 when the setting is below 1, and loopback when
                        ' no IP is set.
                        If iPort < 1 Then iPort = 3000
                        If szAddress.Length = 0 Then szAddress = "127.0.0.1"

                    Case Else
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Not Supported")
                        SafeUpdateLabel("", m_objResult.ErrorText)
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                        CloseThreads()
                End Select

                ' An unsupported comms type has already set an error, which skips the connect.
                If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then
                    SafeUpdateLabel("eService", "Connecting..")
                    ' Connect also receives this till's number, the application path and the
                    ' device record. Its m_bError decides between the mode work and "Failed To
                    ' Connect To eService".
                    If Not m_objeServiceTransaction.Connect(szAddress, iPort, m_iThisEcrNo, m_szAppPath, m_objDevice).m_bError Then
                        SafeUpdateLabel("eService", "Connected")
                        Select Case m_eMainMode
                            Case cChipAndPin.enumChipPinMode.eEFTReport
                                Dim objReportResult As ceServiceEFT.cReportResult = m_objeServiceTransaction.DoReport(m_eReportNo)
                                ' The error code follows the report's m_bError, and ErrorText is
                                ' set from the report's error string on both outcomes.
                                m_objResult.m_eErrorCode = If(objReportResult.m_bError, cChipPinResult.eErrorCode.eError, cChipPinResult.eErrorCode.eNOError)
                                m_objResult.ErrorText = objReportResult.m_szError
                                If objReportResult.m_bError Then
                                    SafeUpdateLabel("", objReportResult.m_szError)
                                Else
                                    If Not m_objReportView Is Nothing AndAlso Not objReportResult.m_objReportArgs Is Nothing Then
                                        ' The report is drawn only when both a report view and
                                        ' report data exist. The operator always gets an OK button
                                        ' afterwards.
                                        objReportResult.m_objReportArgs.ProduceReport(m_objReportView)
                                    End If
                                    SafeUpdateLabel("", "OK")
                                End If
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                ' Report mode calls CloseThreads on both outcomes and never closes
                                ' the form itself.
                                CloseThreads()

                            Case cChipAndPin.enumChipPinMode.eTransaction
                                ' Only a failure is handled here. On success the form is left
                                ' open.
                                Dim objTransResult As ceServiceEFT.cTransactionResult = m_objeServiceTransaction.DoTransaction(m_dAmountToProcess, IsRefundType)
                                If objTransResult.m_bError Then
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = objTransResult.m_szError
                                    SafeUpdateLabel("", m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    CloseThreads()
                                End If

                            Case cChipAndPin.enumChipPinMode.eGetEFTInfo
                                SafeUpdateLabel("", cUsrTxt.Txt("Getting Device Info"))
                                ' TerminalInfoRead returns the terminal ID that is written to this
                                ' device's row below.
                                Dim objTerminalInfo As ceServiceEFT.cTerminalInfoData = m_objeServiceTransaction.TerminalInfoRead()
                                If Not objTerminalInfo.m_bError Then
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                    m_objResult.ErrorText = String.Empty
                                    Dim objEFTDevices As cRecordset = New cEFTDevices
                                    ' The terminal ID read from the device is written back to this
                                    ' device's EFTDevices row. The row is updated only if the
                                    ' value changed, and nothing is written if the row is missing.
                                    If objEFTDevices.Open("Select * From EFTDevices Where EFTNo=" & m_objDevice.m_EFTNo, False) AndAlso Not objEFTDevices.EOF Then
                                        objEFTDevices.Edit()
                                        objEFTDevices.SetFields("TerminalID", objTerminalInfo.m_szTID)
                                        If objEFTDevices.DataHasChanged Then
                                            objEFTDevices.Update()
                                        End If
                                    End If
                                    ' The recordset is closed whether or not the row was found or
                                    ' updated.
                                    objEFTDevices.Close()
                                Else
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = objTerminalInfo.m_szError
                                    SafeUpdateLabel("", m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                End If
                                ' Info mode calls CloseThreads on both outcomes. On success it
                                ' shows no OK button and does not close the form here.
                                CloseThreads()

                            Case Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = cUsrTxt.Txt("Not Supported")
                                SafeUpdateLabel("", m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                CloseThreads()
                        End Select
                    Else
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To eService")
                        SafeUpdateLabel("", m_objResult.ErrorText)
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                        CloseThreads()
                    End If
                End If

            Case eEFTSystem.eGuardian
                ' Guardian and IsGate share this path: SagePay is set up, three values are read
                ' from the Guardian config, and they are passed to the V3 handler.
                InitSagePay()
                ' The three strings declared empty at the top are passed to ReadGuardianConfig,
                ' then on to the V3 handler with an empty user request.
                ReadGuardianConfig(szGuard1, szGuard2, szGuard3)
                HandleEFTConnectV3Transaction(eEFTSystem.eGuardian, szGuard1, szGuard2, szGuard3, "")

            Case eEFTSystem.eIsGate
                InitSagePay()
                ReadGuardianConfig(szGuard1, szGuard2, szGuard3)
                ' IsGate differs from Guardian only in the system value passed to the V3 handler.
                HandleEFTConnectV3Transaction(eEFTSystem.eIsGate, szGuard1, szGuard2, szGuard3, "")

            ' This is the same setup as Sentinel hosted, but it waits only in transaction mode.
            Case eEFTSystem.eSentinel
                If m_objDevice.m_dIntegrationVersion < 1 Then
                    Dim objcGetIntegrationVersionResult = GetCommideaSettings(m_objDevice.m_eEftSystem)
                    If Not objcGetIntegrationVersionResult Is Nothing Then
                        m_objDevice.m_dIntegrationVersion = objcGetIntegrationVersionResult.m_dIntegrationVersion
                    End If
                End If
                GetRootDrive()

                m_objOciusTransaction = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusTransaction.EnableEvents = False
                m_objOciusTransaction.IP = m_objDevice.IP
                m_objOciusTransaction.Port = OCIUS_TRANS_PORT
                m_objOciusLogon = New cTCP(True, m_szAppPath, m_eLogID)
                m_objOciusLogon.EnableEvents = False
                m_objOciusLogon.IP = m_objDevice.IP
                m_objOciusLogon.Port = OCIUS_TRANS_PORT

                If Not m_bCancelPressed Then
                    If Not m_objOciusTransaction Is Nothing Then
                        If Not m_bCancelPressed Then
                            m_objOciusStatus = New cTCP(False, m_szAppPath, m_eLogID)
                            m_objOciusStatus.WantFailOver = True
                            m_objOciusStatus.EnableEvents = False


                            ' As in the hosted Sentinel path, the payment application is loaded
                            ' against the status port before the connect.
                            objLoadResult = cChipAndPin.LoadApp(Me, m_objDevice, OCIUS_STATUS_PORT, m_szAppPath)
                            If objLoadResult.m_bLoaded Then
                                If m_objOciusStatus.Connect(OCIUS_STATUS_PORT, m_objDevice.IP, 5) Then
                                    SafeUpdateLabel("", cUsrTxt.Txt("Connected To Sentinel Complete"))
                                    m_objOciusStatus.TimeOutSeconds = 30
                                    Dim bState1 As Boolean = m_objOciusStatus.StartEventWatcher()
                                    Dim bState2 As Boolean = True
                                    If Not bState1 Or Not bState2 Then
                                        SafeUpdateLabel("", cUsrTxt.Txt("Failed To Start Event Watchers"))
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = cUsrTxt.Txt("Failed To Start Event Watchers")
                                        SafeUpdateLabel("", m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Else
                                        If Not m_bUnattendedMode Then
                                            If m_eMainMode = cChipAndPin.enumChipPinMode.eTransaction Then
                                                WaitForComms()
                                            End If
                                        End If
                                    End If
                                Else
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError

                                    m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To Sentinel Status") & vbCrLf & "On IP: " & m_objDevice.IP & vbCrLf & m_objDevice.DeviceConnectError

                                    SafeUpdateLabel(cUsrTxt.Txt("Failed To Load Sentinel"), m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                                    CloseThreads()
                                End If

                            Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Failed To Load Sentinel" & vbCrLf & objLoadResult.m_szError
                                SafeUpdateLabel(cUsrTxt.Txt("Failed To Load Sentinel"), m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                                cLog.Log(m_szAppPath, m_eLogID, "HandleEFT - " & m_objResult.ErrorText)
                                CloseThreads()
                            End If
                        End If
                    End If
                End If

            ' The Sagem path speaks a framed control-character protocol, over a serial port or
            ' over TCP to the device on port 5188. It decodes the terminal's result frame with
            ' DecodeSagem and closes the form itself on success.
            Case eEFTSystem.eSagem
                Dim szAmount As String = String.Empty
                ' The terminal takes the amount in minor units with no sign, so a refund's
                ' negative amount is made positive first. Both 12.50 and -12.50 become 1250, and
                ' zero becomes 0.
                If m_dAmountToProcess > 0 Then
                    szAmount = m_dAmountToProcess * 100
                Else
                    szAmount = (m_dAmountToProcess * -1) * 100
                End If
                ' The amount is padded to the fixed eight-digit field, so 1250 becomes "00001250".
                ' Anything still longer than eight digits (1,000,000.00 and up) cannot be framed
                ' and stops here, before any port is opened.
                szAmount = szAmount.PadLeft(8, "0"c)
                If szAmount.Length > 8 Then
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = cUsrTxt.Txt("EFT Cannot Handle Amount") & " " & m_dAmountToProcess
                    SafeUpdateLabel("", m_objResult.ErrorText)
                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                    Exit Sub
                End If

                ' A COM port number above zero selects the serial link. Zero or less uses TCP to
                ' the device IP on port 5188 instead.
                If m_objDevice.m_iComPort > 0 Then
                    ' The serial port object is made once and kept on the form. Later calls reuse
                    ' it and set every property again before opening.
                    If m_objPort Is Nothing Then m_objPort = New System.IO.Ports.SerialPort
                    ' Each setup step records its own error, and later steps run only while
                    ' m_eErrorCode is still eNOError. So the first failure is the one reported,
                    ' and the port is never opened after a bad name or baud rate.
                    Try
                        m_objPort.PortName = "COM" & CStr(m_objDevice.m_iComPort)
                    Catch ex As Exception
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Com Port Error") & vbCrLf & ex.Message
                        SafeUpdateLabel("", m_objResult.ErrorText)
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                    End Try
                    If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then
                        Try
                            m_objPort.BaudRate = m_objDevice.m_iBaudRate
                        Catch ex As Exception
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = cUsrTxt.Txt("Baud Rate Error") & vbCrLf & ex.Message
                            SafeUpdateLabel("", m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                        End Try
                    End If
                    If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then
                        Try
                            ' Fixed line settings: 7 data bits, even parity, one stop bit,
                            ' XOn/XOff flow control, 4096-byte buffers and one-second read and
                            ' write timeouts. Only the port name and baud rate come from the
                            ' device record.
                            m_objPort.Handshake = System.IO.Ports.Handshake.XOnXOff
                            m_objPort.ReceivedBytesThreshold = 4096
                            m_objPort.ReadBufferSize = 4096
                            m_objPort.WriteBufferSize = 4096
                            m_objPort.ReadTimeout = 1000
                            m_objPort.WriteTimeout = 1000
                            m_objPort.DtrEnable = True
                            m_objPort.RtsEnable = True
                            m_objPort.Parity = System.IO.Ports.Parity.Even
                            m_objPort.StopBits = System.IO.Ports.StopBits.One
                            m_objPort.DataBits = 7
                            m_objPort.Open()
                        Catch ex As Exception
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = cUsrTxt.Txt("Port Open Error") & vbCrLf & ex.Message
                            SafeUpdateLabel("", m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                        End Try
                    End If
                Else
                    ' The TCP link logs nothing, raises no events, and is made anew on every call.
                    m_objSagemTransaction = New cTCP(False, m_szAppPath, cLog.eLogType.eNone)
                    m_objSagemTransaction.EnableEvents = False

                    ' The TCP connect uses the device IP with the same final argument of 5 as the
                    ' other connects in this method. Its failure message includes the IP and
                    ' DeviceConnectError.
                    If Not m_objSagemTransaction.Connect(5188, m_objDevice.IP, 5) Then
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Failed To Connect To Device") & vbCrLf & "On IP: " & m_objDevice.IP & vbCrLf & m_objDevice.DeviceConnectError
                        SafeUpdateLabel("", m_objResult.ErrorText)
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                    End If
                End If
                ' None of the exchange below runs if any setup step recorded an error. The port
                ' close and the final success check after it still run.
                If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then
                    If m_objDevice.m_iComPort > 0 Then
                        ' Stale bytes from an earlier exchange are dropped so that the first byte
                        ' read below belongs to this transaction.
                        If IsSerialPortOpen Then
                            m_objPort.DiscardInBuffer()
                            m_objPort.DiscardOutBuffer()
                        End If
                    End If

                    Dim szPacket As String = String.Empty
                    Dim szECR As String
                    Dim szSpare As String = String.Empty
                    ' Padding the empty string to width 10 with spaces gives exactly ten spaces.
                    szSpare = szSpare.PadLeft(10, " "c)
                    ' The frame holds a two-digit till number. Tills numbered 99 and up are sent
                    ' as 1, so till 7 goes as "07" and till 120 goes as "01".
                    If gblOptions.cThisECR.EcrNo < 99 Then
                        szECR = gblOptions.cThisECR.EcrNo
                    Else
                        szECR = 1
                    End If
                    Dim arrByte() As Char
                    Dim szTransPacket As String = String.Empty
                    ' The exchange opens with ENQ and needs an ACK back. Any other answer ends the
                    ' session with EOT and reports "Device Not Ready".
                    If LogonSendAndReply(ChrW(5), ChrW(6)) Then
                        ' A 10 ms pause separates each handshake step from the next write in this
                        ' exchange.
                        Thread.Sleep(10)
                        szPacket = String.Empty
                        ' Frame layout, in order: till number (2), amount (8), TT, FC and FC2 (one
                        ' character each), currency (3), ten spaces, "A010", "B010", then ETX.
                        ' That is 34 characters before ETX.
                        szPacket += szECR.PadLeft(2, "0"c)
                        szPacket += szAmount
                        szPacket += "1"           '<--- TT
                        szPacket += "0"            '<--- FC
                        If IsRefundType Then
                            szPacket += "1"    '<-- FC2 If TT = 1 and Duplicate Ticket Flag if T = 0
                        Else
                            szPacket += "0"    '<-- FC2 If TT = 1 and Duplicate Ticket Flag if T = 0
                        End If
                        szPacket += "826"    '<-- For Great United Kingdom
                        szPacket += szSpare  '<--- Toll Character
                        szPacket += "A010"       '<--- LS
                        szPacket += "B010"       '<--- CS
                        szPacket += ChrW(3)
                        ' The checksum covers everything from the till number through ETX, but not
                        ' STX. STX is put in front only after the checksum is added, so moving STX
                        ' earlier would change the checksum the terminal checks.
                        szPacket += CalcChecksum(szPacket)
                        szTransPacket = ChrW(2) & szPacket
                        ' The terminal must ACK the frame. EOT then closes the sending side before
                        ' the terminal starts its own exchanges.
                        If SendAndReply(szTransPacket, ChrW(6)) Then
                            Thread.Sleep(10)
                            WriteData(ChrW(4))

                            Dim arrRespByte() As Byte = Nothing
                            Dim szResp As String
                            ' The terminal may open a short exchange of its own with ENQ within
                            ' two seconds. It is ACKed, read up to ETX plus one trailing byte,
                            ' then ACKed again and closed with EOT. The text read here does not
                            ' feed the result; the result comes from the exchange below.
                            If ReadData(arrRespByte, 2, 1) Then
                                If arrRespByte(0) = &H5 Then
                                    WriteData(ChrW(6))
                                    Dim szBuff As String = String.Empty
                                    If ReadString(szBuff, 2, ChrW(3)) Then
                                        arrRespByte = Nothing
                                        If ReadData(arrRespByte, 2, 1) Then
                                            SendAndReply(ChrW(6), ChrW(4))

                                        End If
                                    End If

                                End If
                            End If
                            SafeUpdateLabel("", cUsrTxt.Txt("Waiting For Terminal"))
                            ' Only a serial link has its input discarded here. A TCP link's input
                            ' is left as it is.
                            If IsSerialPortOpen Then m_objPort.DiscardInBuffer()
                            ' The result exchange only goes ahead when the first byte from the
                            ' terminal is ENQ. Anything else is reported as "Device Did Not Send
                            ' Data".
                            arrByte = GetByteShowButton(55)
                            szResp = String.Empty
                            If arrByte(0) = ChrW(5) Then
                                Thread.Sleep(10)
                                WriteData(ChrW(6))
                                ' Up to three tries to receive the result frame: STX, then text up
                                ' to ETX, then one checksum byte. A good checksum is ACKed and
                                ' ends the loop. A bad one is NAKed and szResp is cleared, so the
                                ' terminal sends the frame again.
                                For i As Integer = 1 To 3
                                    ' A fresh one-character buffer before each read means a read
                                    ' that times out leaves the character 0. That never equals
                                    ' STX, so the pass sends nothing and moves on.
                                    arrByte = New Char(0) {}
                                    Try
                                        ' Read timeouts are swallowed here. The following byte
                                        ' test then decides the outcome on its own.
                                        m_objPort.Read(arrByte, 0, 1) ' Read To Get STX 
                                    Catch ex As Exception
                                    End Try
                                    If arrByte(0) = ChrW(2) Then
                                        Thread.Sleep(10)
                                        ' GetBytes is asked for the text up to ETX, with 2 as its
                                        ' second argument. That text becomes szResp and is what
                                        ' the checksum is tested against.
                                        arrByte = GetBytes(ChrW(3), 2)
                                        szResp = New String(arrByte)
                                        arrByte = New Char(0) {}
                                        Try
                                            m_objPort.Read(arrByte, 0, 1) ' Get The Checksum 
                                        Catch ex As Exception
                                        End Try
                                        If ValidChecksum(szResp, arrByte(0)) Then
                                            WriteData(ChrW(6))
                                            Exit For
                                        Else
                                            szResp = String.Empty
                                            WriteData(ChrW(21))
                                        End If
                                    End If
                                Next

                                ' This reads the EOT that closes the reply. A timeout here is
                                ' swallowed and does not affect the result.
                                arrByte = New Char(0) {}
                                Try
                                    m_objPort.Read(arrByte, 0, 1) ' Read To Get Any EOT 
                                Catch ex As Exception
                                End Try
                                ' A reply must be at least 28 characters before DecodeSagem is
                                ' given it. If all three frames failed the checksum, szResp is
                                ' empty and ends in the too-short branch.
                                If szResp.Length >= 28 Then
                                    '<-- Full Reply
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError
                                    m_objResult.ErrorText = cUsrTxt.Txt("Process OK")
                                    m_objResult.DecodeSagem(szResp, IsRefundType)
                                    ' DecodeSagem sets the status. Only accepted and authorised
                                    ' leave the result as success; every other listed status
                                    ' becomes an error with its own text.
                                    Select Case m_objResult.m_eTransStat
                                        Case cChipPinResult.eTransStat.eCancelledByOperator
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Cancelled By Operator")

                                        Case cChipPinResult.eTransStat.eCardProhibited
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Card Prohibited")

                                        Case cChipPinResult.eTransStat.eOperationImpossible
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Operation Impossible")

                                        Case cChipPinResult.eTransStat.ePhoneCall
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Phone Call Required")

                                        Case cChipPinResult.eTransStat.eRequestTakenIntoAccount
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Request Taken Into Account")

                                        Case cChipPinResult.eTransStat.eTransactionNOTCompleted
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Transaction Not Completed")

                                        Case cChipPinResult.eTransStat.eTransactionRefused
                                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                            m_objResult.ErrorText = cUsrTxt.Txt("Transaction Refused")

                                        Case cChipPinResult.eTransStat.eTransactionAccepted
                                        Case cChipPinResult.eTransStat.eTransactionAuthorised

                                    End Select
                                    If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError Then
                                        SafeUpdateLabel("", m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Else
                                        ' On success, the label shows the card type and value for
                                        ' one second. The form is closed by the check after
                                        ' CloseSerialPort, not here.
                                        SafeUpdateLabel("", cUsrTxt.Txt("#1 Transaction Complete #2", m_objResult.CardType, FormatVal(m_objResult.m_dValue)))
                                        Thread.Sleep(1000)
                                    End If
                                Else
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    ' For example, a 20-character reply gives "Packet Length (20)
                                    ' To Short From Terminal", and an empty reply after three bad
                                    ' checksums gives a length of 0.
                                    m_objResult.ErrorText = "Packet Length (" & szResp.Length & ") To Short From Terminal"
                                    SafeUpdateLabel("", m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                End If
                            Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = cUsrTxt.Txt("Device Did Not Send Data")
                                SafeUpdateLabel("", m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                            End If
                        Else
                            ' EOT is still sent when the frame is not ACKed, so the session is
                            ' closed before the error is shown.
                            WriteData(ChrW(4))
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = cUsrTxt.Txt("Device Not Ready For Data")
                            SafeUpdateLabel("", m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                        End If
                    Else
                        WriteData(ChrW(4))
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                        m_objResult.ErrorText = cUsrTxt.Txt("Device Not Ready")
                        SafeUpdateLabel("", m_objResult.ErrorText)
                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                    End If
                End If
                ' The serial port is closed on every path through this case. The form is closed
                ' only on success, so on error it stays open with the OK button for the operator.
                CloseSerialPort()
                If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then CloseForm(System.Windows.Forms.DialogResult.OK)

            ' Verifone Engage goes through the shared V3 handler with the three empty guard
            ' strings.
            Case eEFTSystem.eVerifoneEngage
                Dim szUserRQuest As String = String.Empty
                ' A user request sequence is made only for transactions that have a transaction
                ' object. Other modes pass it empty.
                If m_eMainMode = cChipAndPin.enumChipPinMode.eTransaction Then
                    If Not m_objTransaction Is Nothing Then szUserRQuest = m_objTransaction.GenerateLongMediaSeqNo(m_iThisEcrNo)
                End If
                HandleEFTConnectV3Transaction(eEFTSystem.eVerifoneEngage, szGuard1, szGuard2, szGuard3, szUserRQuest)

            Case eEFTSystem.eVerifoneEngageHosted
                ' Of the two Engage variants, only the hosted one stores the log ID on the result
                ' before handing over.
                m_objResult.m_eLogID = m_eLogID

                Dim szUserRQuest As String = String.Empty
                If m_eMainMode = cChipAndPin.enumChipPinMode.eTransaction Then
                    If Not m_objTransaction Is Nothing Then szUserRQuest = m_objTransaction.GenerateLongMediaSeqNo(m_iThisEcrNo)
                End If
                ' Hosted Engage passes the device's user ID and PIN where the Guardian values
                ' would go.
                HandleEFTConnectV3Transaction(eEFTSystem.eVerifoneEngageHosted, szGuard1, m_objDevice.UserID, m_objDevice.PIN, szUserRQuest)

            ' GuestPay looks up its service address and key through the file-import web service,
            ' picks a terminal, and sends a payment or refund. On success no result fields are
            ' filled here, and the form stays open.
            Case eEFTSystem.eGuestPay
                cLog.Log(m_szAppPath, m_eLogID, "Starting HandleEft")
                ' objDevice starts as an empty device and is replaced only when no terminal ID is
                ' stored for this device.
                Dim objDevice As cGuestPayRequests.GuestPayDevice = New cGuestPayRequests.GuestPayDevice
                Dim objGuestPayInterface As cInterfaces.cGuestPayInterface
                Dim objGetInterface As cInterfaces = New cInterfaces()
                objGuestPayInterface = objGetInterface.GetInterFace(cInterfaces.eInterfaceType.eGuestPay)
                Dim objPaymentResult As cGuestPayRequests.ProcessPaymentResult = New cGuestPayRequests.ProcessPaymentResult()

                SafeUpdateLabel("GuestPay", "Starting GuestPay")
                cLog.Log(m_szAppPath, m_eLogID, "Begin GetGuestLineInfo")
                Dim objFileImport As cEPOSFileImportRequests = New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
                ' The interface environment selects the GuestLine info. Its URL and key are then
                ' used to build the GuestPay requests.
                Dim objGuestLineInfo As cEPOSFileImportRequests.GuestLineInfoResult = objFileImport.GetGuestLineInfo(objGuestPayInterface.Enviroment)
                cLog.Log(m_szAppPath, m_eLogID, "End GetGuestLineInfo")
                If Not objGuestLineInfo.IsError Then

                    cLog.Log(m_szAppPath, m_eLogID, "Begin GuestPayRequests")
                    ' The GuestPay client takes its URL and key from the GuestLine info, but its
                    ' timeout and site ID from the local interface settings.
                    m_objGuestPay = New cGuestPayRequests(gblOptions.cThisECR, m_szAppPath, objGuestLineInfo.Url, objGuestPayInterface.TimeOut, objGuestLineInfo.Key, objGuestPayInterface.SiteID, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                    Dim szTID As String = m_objDevice.TerminalID
                    ' Without a stored terminal ID, the device list is fetched. A single device is
                    ' used directly; several devices make the operator choose one.
                    If szTID.Length = 0 Then
                        cLog.Log(m_szAppPath, m_eLogID, "No TID So Getting List")
                        Dim objGetDevicesResult As cGuestPayRequests.GetApplicableDevicesResult = m_objGuestPay.GetApplicableDevices()
                        If Not objGetDevicesResult.m_bError Then
                            If Not objGetDevicesResult.m_arrGuestPayDevices Is Nothing Then
                                If objGetDevicesResult.m_arrGuestPayDevices.Count > 0 Then
                                    If objGetDevicesResult.m_arrGuestPayDevices.Count = 1 Then
                                        SafeUpdateLabel("GuestPay", "Connecting To GuestPay Device")
                                        objDevice = objGetDevicesResult.m_arrGuestPayDevices(0)
                                    Else
                                        ' GetGuestPayDeviceTID is used when there are several
                                        ' devices, and a Nothing return is handled just below.
                                        objDevice = GetGuestPayDeviceTID(objGetDevicesResult)
                                    End If
                                    ' If no device is chosen, this ends quietly: the error code is
                                    ' set, the text is empty, and the form closes with OK.
                                    If Not objDevice Is Nothing Then
                                        ' The chosen device's serial number becomes the terminal
                                        ' ID for the send.
                                        szTID = objDevice.SerialNumber
                                    Else
                                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                        m_objResult.ErrorText = ""
                                        CloseForm(System.Windows.Forms.DialogResult.OK)
                                    End If
                                Else
                                    ' An empty device list is reported with the same text as a
                                    ' missing list.
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = "Failed To Get GuestPay Devices List"
                                    SafeUpdateLabel(cUsrTxt.Txt("GuestPay Error"), m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                End If
                            Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = "Failed To Get GuestPay Devices List"
                                SafeUpdateLabel(cUsrTxt.Txt("GuestPay Error"), m_objResult.ErrorText)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                            End If
                        Else
                            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                            m_objResult.ErrorText = objGetDevicesResult.m_szError
                            SafeUpdateLabel(cUsrTxt.Txt("GuestPay Error"), m_objResult.ErrorText)
                            SafeShowOKButton(eEnumButtonAction.eClickOK)
                        End If
                    End If
                    ' The payment or refund goes ahead only while no error has been recorded
                    ' above.
                    If Not m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then
                    Else
                        cLog.Log(m_szAppPath, m_eLogID, "Ok No Error so far IsRefundType = " & IsRefundType)
                        If IsRefundType Then
                            ' The refund amount's sign is flipped, then capped at the reference's
                            ' maximum. Asking for 50.00 against a reference that allows 30.00
                            ' sends 30.00.
                            Dim dAmount As Decimal = m_dAmountToProcess * -1
                            Dim objRefundReference As cGuestPayRequests.GuestPayMaxRefundAmount
                            ' SelectRefundReference receives the sale and the positive amount. It
                            ' returns either Nothing or the reference whose Amount caps the refund
                            ' and whose TransactionId is sent.
                            objRefundReference = SelectRefundReference(m_objTransaction, dAmount)
                            If Not objRefundReference Is Nothing Then
                                If dAmount > objRefundReference.Amount Then dAmount = CType(objRefundReference.Amount, Decimal)
                                SafeUpdateLabel("GuestPay", "Refunding Payment from GuestPay")
                                objPaymentResult = m_objGuestPay.RefundPayment(szTID, CType(dAmount, Double), m_szCurrencyCode, objRefundReference.TransactionId)
                                If Not objPaymentResult.m_bError Then
                                    '<--- Don't Care About Result Just The Event
                                    Dim objDetailsResult As cGuestPayRequests.GetTransactionDetailsResult = m_objGuestPay.GetTransactionDetails(objPaymentResult.m_objGuestPayPaymentResult.TransactionId)
                                Else
                                    ' On a failed call, ErrorText is left empty and the message
                                    ' appears only on the label.
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = ""
                                    SafeUpdateLabel("GuestPay Error", objPaymentResult.m_szError)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                End If
                            Else
                                ' Reaching here with an error already set means
                                ' SelectRefundReference recorded it. With no text, the form closes
                                ' quietly; otherwise the text is shown.
                                If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eNOError Then
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = "No Reference Found To Refund"
                                    SafeUpdateLabel(cUsrTxt.Txt("GuestPay Error"), m_objResult.ErrorText)
                                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                                Else
                                    If m_objResult.ErrorText.Length > 0 Then
                                        SafeUpdateLabel(cUsrTxt.Txt("GuestPay Error"), m_objResult.ErrorText)
                                        SafeShowOKButton(eEnumButtonAction.eClickOK)
                                    Else
                                        CloseThreads()
                                        CloseForm(System.Windows.Forms.DialogResult.OK)
                                    End If
                                End If
                            End If
                        Else
                            '<-- Transaction
                            cLog.Log(m_szAppPath, m_eLogID, "Start SendPayment")
                            SafeUpdateLabel("GuestPay", "Sending Payment to GuestPay")
                            ' A sale sends the amount as it stands, with no sign change or cap.
                            objPaymentResult = m_objGuestPay.SendPayment(szTID, m_dAmountToProcess, m_szCurrencyCode)
                            cLog.Log(m_szAppPath, m_eLogID, "Out SendPayment")
                            If Not objPaymentResult.m_bError Then
                                '<--- Don't Care About Result Just The Event
                                Dim objDetailsResult As cGuestPayRequests.GetTransactionDetailsResult = m_objGuestPay.GetTransactionDetails(objPaymentResult.m_objGuestPayPaymentResult.TransactionId)
                            Else
                                ' On a failed payment, ErrorText is left empty and the message
                                ' appears only on the label.
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = ""
                                SafeUpdateLabel("GuestPay Error", objPaymentResult.m_szError)
                                SafeShowOKButton(eEnumButtonAction.eClickOK)
                            End If
                        End If
                    End If
                Else
                    ' A failed GuestLine lookup stops before any GuestPay client is made.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = objGuestLineInfo.ErrorMessage
                    SafeUpdateLabel(cUsrTxt.Txt("GuestPay Error"), m_objResult.ErrorText)
                    SafeShowOKButton(eEnumButtonAction.eClickOK)
                End If
                ' This is disposed on every GuestPay path, including the failures above.
                objFileImport.Dispose()

            ' EFT systems with no case here report "EFT System Not Setup".
            Case Else
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = cUsrTxt.Txt("EFT System Not Setup")
                SafeUpdateLabel("", m_objResult.ErrorText)
                SafeShowOKButton(eEnumButtonAction.eClickOK)
        End Select

    End Sub


#End Region
End Class
