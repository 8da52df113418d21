Option Strict Off
Option Explicit On
Imports EposComms
Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

    ''' <summary>
    ''' Only the EFT system, merchant credentials and reference text come from the caller.
    ''' Everything else comes from form fields such as m_objDevice, m_eMainMode, m_dAmountToProcess,
    ''' m_objTransaction and m_objGotCardDetails. Nothing is returned: the outcome is left in
    ''' m_objResult and on the form's label.
    ''' </summary>
    Private Sub HandleEFTConnectV3Transaction(ByVal eEftSystem As EposDatabase.cEFTDevices.eEFTSystem, ByVal szMerchantID As String, ByVal szClientID As String, ByVal szPassword As String, ByVal szReferenceText As String)
        Dim objConnectResult As EposComms.cSimpleTCPClient.ConnectResult
        Dim objPacket As EposComms.cSimpleTCPClient.cGetPacketResult

        ' Port for the local reply server. The same value is sent as ListenPortNo in every message
        ' and is joined into the listener error text, so changing it here changes all three.
        Dim iListenPortNo As Integer = 29001
        ' Passed to every SendAndGetReply call in this method, for the status handshake and the
        ' mode message alike. Its unit is whatever cSimpleTCPClient uses.
        Dim iIntKeyResponseTimout As Integer = 5

        ' An error already on m_objResult stops the method before any socket or label work, so a
        ' failed earlier step never reaches the helper.
        If m_objResult.m_eErrorCode <> cChipPinResult.eErrorCode.eNone Then Exit Sub

        'Ensure we're listening for replies
        Dim bStarted As Boolean
        ' Always eManual in this method. It is sent as EftMode in every message except end of day,
        ' which sends the device's own EftMode setting instead.
        Dim eEftMode As EposDatabase.cEFTDevices.eEftMode = EposDatabase.cEFTDevices.eEftMode.eManual

        ' The client lives in a form field and is created only once. Its STX (&H2) and EOT (&H4)
        ' markers and ASCII encoding are set only here, on creation, and later calls reuse the
        ' same object and possibly its open connection.
        If m_objEFTConnectv3Transaction Is Nothing Then
            m_objEFTConnectv3Transaction = New EposComms.cSimpleTCPClient
            m_objEFTConnectv3Transaction.StartMarker = &H2
            m_objEFTConnectv3Transaction.EndMarker = &H4
            m_objEFTConnectv3Transaction.Encoding = cSimpleTCPServer.eEncodingMethod.eAscii

        End If

        ' A new server leaves bStarted at its default False, so StartServer runs. An existing
        ' server is restarted only when it reports that it is no longer listening.
        If m_objEFTConnectv3TransactionStatus Is Nothing Then
            m_objEFTConnectv3TransactionStatus = New EposComms.cSimpleTCPServer
        Else
            bStarted = m_objEFTConnectv3TransactionStatus.IsListening
        End If
        If bStarted = False Then
            ' Passes port 29001, the app path and the &H4 and &H2 markers, in the reverse order
            ' from the one the client's StartMarker and EndMarker are set. A False result falls
            ' through to the listener error at the end of the method.
            bStarted = m_objEFTConnectv3TransactionStatus.StartServer(iListenPortNo, m_szAppPath, True, &H4, &H2, cSimpleTCPServer.eEncodingMethod.eAscii)
        End If

        If bStarted Then
            ' POS prompts run only when the customer is present; a customer-not-present flow skips
            ' them and goes straight on.
            If m_bCNP = False Then
                DoPosPrompts()
            End If
            ' Shown before the connect attempt whatever the mode, so report, end-of-day and upload
            ' requests also show Starting Transaction first.
            SafeUpdateLabel(String.Empty, "Starting Transaction")
            ' An open connection is reused. A blank ConnectResult with m_bError False is built so
            ' the code below treats reuse and a fresh connect the same way.
            If m_objEFTConnectv3Transaction.Connected = False Then
                objConnectResult = m_objEFTConnectv3Transaction.Connect("127.0.0.1", ILINK_PORT)
            Else
                objConnectResult = New EposComms.cSimpleTCPClient.ConnectResult
                objConnectResult.m_bError = False
            End If


            ' Only one recovery attempt is made: load the helper, then connect once more. If
            ' LoadApp reports it did not load, the failed result stays, carrying the message set
            ' below, and ends in the connect error branch.
            If objConnectResult.m_bError Then
                'Failed to connect.. lets spawn EFTConnectV3.exe and try again
                objConnectResult.m_szError = "Failed To Connect To EFTConnectV3.exe"


                ' LoadApp receives this form, the device, the same port the client connects to,
                ' and the app path.
                Dim objLoadResult As cChipAndPin.cLoadAppResult = cChipAndPin.LoadApp(Me, m_objDevice, ILINK_PORT, m_szAppPath)
                If objLoadResult.m_bLoaded Then
                    ' The retry replaces objConnectResult, so a success here clears the error
                    ' before the check below.
                    objConnectResult = m_objEFTConnectv3Transaction.Connect("127.0.0.1", ILINK_PORT)
                    If objConnectResult.m_bError = True Then
                        objConnectResult.m_szError = "Failed To Connect To EFTConnectV3.exe"

                    End If

                End If
            End If

            If objConnectResult.m_bError = False Then

                If eEftSystem = EposDatabase.cEFTDevices.eEFTSystem.WorldPay Then
                    If String.IsNullOrEmpty(m_objDevice.IP) Then

                    End If
                End If

                ' The first message is always a status request carrying the full device set-up.
                ' The mode-specific message is sent only after the status reply parses and reports
                ' connected as true.
                Dim szMessageText As String
                szMessageText = String.Empty
                szMessageText &= ChrW(2)
                szMessageText &= "{"
                ' For each field, the third argument is True for text values and False for numbers,
                ' Booleans and enums; an amount goes in as a Double, which AddJSONField writes in the
                ' invariant culture.
                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftType", CStr(eEftSystem), False, True)
                ' TerminalIP is text and may be empty. CStr on the enum fields writes their
                ' numbers, so EftType, CommsType, EftPrinting and the like go out as underlying
                ' enum values; renumbering those enums changes what the helper receives.
                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalIP", m_objDevice.IP, True, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftNo", CStr(m_objDevice.m_EFTNo), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("InstanceId", CStr(m_objDevice.WorldPayInstanceNo), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalPort", CStr(m_objDevice.PortNo), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("CommsType", CStr(m_objDevice.CommsType), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("ComPort", CStr(m_objDevice.m_iComPort), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("BaudRate", CStr(m_objDevice.m_iBaudRate), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantID", szMerchantID, True, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("ClientID", szClientID, True, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("Password", szPassword, True, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
                ' CStr of a Boolean gives True or False, and that is the text these four prompt
                ' flags carry.
                szMessageText &= EposDatabase.cUtilities.AddJSONField("CustomerReceipt", CStr(m_objDevice.PromptForEFTCustomerReceipt), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantReceipt", CStr(m_objDevice.PromptForEFTMerchantReceipt), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("PromptForCashBack", CStr(m_objDevice.PromptForCashBack), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", CStr(m_objDevice.m_bPromptForGratuityOnPED), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("CashMediaNo", CStr(m_iEftCashMediaNo), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftMode", CStr(eEftMode), False, True)
                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CStr(m_objDevice.m_eEftPrinting), False, True)

                ' MainMode is also sent in the status message, so the helper is told the mode
                ' before the mode's own message arrives.
                szMessageText &= EposDatabase.cUtilities.AddJSONField("MainMode", CStr(m_eMainMode), False, True)

                szMessageText &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", CStr(iListenPortNo), False, True)
                ' messagetype is the last field here and passes False as the fourth argument,
                ' where every earlier field passes True. Each message in this method ends this
                ' way, so keep that pattern when adding a field at the end.
                szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "status", True, False)
                szMessageText &= "}"
                szMessageText &= ChrW(4)

                ' The status exchange is one request and one framed reply. Any error code other
                ' than eNone goes to the Failed To Get Status branch, not to the connect branch.
                objPacket = m_objEFTConnectv3Transaction.SendAndGetReply(szMessageText, iIntKeyResponseTimout)

                If objPacket.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone Then
                    ' The packet text without CR is parsed as JSON. Only the connected flag and,
                    ' on refusal, the message field are read from it.
                    Dim objRead As New EposDatabase.cSimpleJSONRead(objPacket.DataNoCR)
                    If objRead.GetBool("connected") Then
                        ' Each case rebuilds szMessageText from scratch with its own field set and
                        ' sends it. The reply is checked only for a send error and its content is
                        ' not read here, so success just sets the label to Processing.
                        Select Case m_eMainMode
                            Case cChipAndPin.enumChipPinMode.eEFTReport

                                ' Report and task requests share this message: device and merchant
                                ' fields, the clerk, site and till numbers, then a messagetype and
                                ' reporttype chosen by the report number below.
                                szMessageText = String.Empty
                                szMessageText &= ChrW(2)
                                szMessageText &= "{"
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftType", CStr(eEftSystem), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalIP", m_objDevice.IP, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftNo", CStr(m_objDevice.m_EFTNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("InstanceId", CStr(m_objDevice.WorldPayInstanceNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalPort", CStr(m_objDevice.PortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantID", szMerchantID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ClientID", szClientID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Password", szPassword, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)

                                ' Merchant name, address lines and phone number are always sent as
                                ' empty strings in every message that carries them.
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantName", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address1", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address2", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address3", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address4", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("OperatorId", CStr(m_objClerk.ClerkID), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("PhoneNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("SiteNumber", m_szLocation, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TillNumber", CStr(m_iThisEcrNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftMode", CStr(eEftMode), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CStr(m_objDevice.m_eEftPrinting), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", CStr(iListenPortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MainMode", CStr(m_eMainMode), False, True)

                                Dim eReportType As SAGEPAY_REPORTHOOK_REPORTTYPE
                                Dim eTaskType As SAGEPAY_GUARDIAN_TASKTYPE
                                ' X and Z reports send a SAGEPAY_REPORTHOOK_REPORTTYPE value. The
                                ' three tasks send a SAGEPAY_GUARDIAN_TASKTYPE value under the
                                ' same reporttype key, and the last three reports send m_eReportNo
                                ' itself. A report number matching no case adds neither field, and
                                ' the message is still sent.
                                Select Case m_eReportNo
                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eXTransaction
                                        eReportType = SAGEPAY_REPORTHOOK_REPORTTYPE.REPORTHOOK_RT_XREPORT
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "startreport", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(eReportType), False, True)
                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eZTransaction
                                        eReportType = SAGEPAY_REPORTHOOK_REPORTTYPE.REPORTHOOK_RT_ZREPORT
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "startreport", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(eReportType), False, True)
                                    ' This is the same task value that the offline-upload mode
                                    ' sends, reached here through the report number instead of the
                                    ' main mode.
                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSAGEPAY_TASK_BACKOFFICEUPLOAD
                                        eTaskType = SAGEPAY_GUARDIAN_TASKTYPE.TASK_UPLOADOFFLINETRANSACTIONS
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "starttask", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(eTaskType), False, True)

                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSAGEPAY_TASK_TIMSCALL
                                        eTaskType = SAGEPAY_GUARDIAN_TASKTYPE.TASK_DOTIMSCALL
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "starttask", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(eTaskType), False, True)
                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSAGEPAY_TASK_CLOSEBATCH
                                        eTaskType = SAGEPAY_GUARDIAN_TASKTYPE.TASK_CLOSEBATCH
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "starttask", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(eTaskType), False, True)
                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSAGEPAY_REPORT_UNSETTLED
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "startreport", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(m_eReportNo), False, True)
                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSAGEPAY_REPORT_PERIOD
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "startreport", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(m_eReportNo), False, True)
                                    Case EposDatabase.FunctionFlags.cOciusReport.eOciusReports.eSAGEPAY_REPORT_BACKOFFICE
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "startreport", True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(m_eReportNo), False, True)
                                End Select
                                ' nullmarker is a fixed closing field. Every field added in the
                                ' Select above passes True as the fourth argument, so this one
                                ' supplies the closing False whichever case ran.
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("nullmarker", "X", True, False)
                                szMessageText &= "}"
                                szMessageText &= ChrW(4)

                                objPacket = m_objEFTConnectv3Transaction.SendAndGetReply(szMessageText, iIntKeyResponseTimout)

                                If objPacket.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone Then
                                    SafeUpdateLabel(String.Empty, "Processing")
                                Else
                                    ' Here ErrorText is set before the label is updated, so the
                                    ' label shows the translated text. The transaction cases below
                                    ' put the literal English text on the label first.
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Error Sending Transaction")
                                    SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
                                    SafeShowOKButton(20)
                                End If

                            ' Sends a pre-auth starttransaction for m_dAmountToProcess, with the
                            ' sign left as stored, and no gratuity or token fields.
                            Case cChipAndPin.enumChipPinMode.eGetTokenWithValue
                                Dim eTransactionType As eSagePayTransType = eSagePayTransType.INT_TT_PREAUTH 'Auth with token
                                Dim dAmountToProcess As Double = m_dAmountToProcess
                                szMessageText = String.Empty
                                szMessageText &= ChrW(2)
                                szMessageText &= "{"
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftType", CStr(eEftSystem), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalIP", m_objDevice.IP, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftNo", CStr(m_objDevice.m_EFTNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("InstanceId", CStr(m_objDevice.WorldPayInstanceNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalPort", CStr(m_objDevice.PortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantID", szMerchantID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ClientID", szClientID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Password", szPassword, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "starttransaction", True, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantName", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address1", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address2", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address3", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address4", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("OperatorId", CStr(m_objClerk.ClerkID), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("PhoneNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ReceiptNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("SiteNumber", m_szLocation, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TillNumber", CStr(m_iThisEcrNo), False, True)


                                szMessageText &= EposDatabase.cUtilities.AddJSONField("transactionType", CStr(eTransactionType), False, True)

                                ' The amount goes in as a Double, so 12.5 is written as 12.5
                                ' whatever the till's regional settings.
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TransactionAmount", dAmountToProcess, False, True)
                                ' CustomerNotPresent repeats the m_bCNP flag that earlier decided
                                ' whether the POS prompts ran.
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CustomerNotPresent", CStr(m_bCNP), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftMode", CStr(eEftMode), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CStr(m_objDevice.m_eEftPrinting), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", CStr(iListenPortNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MainMode", CStr(m_eMainMode), False, True)

                                ' Track fields are sent only when a transaction object exists.
                                ' Otherwise they are left out of the JSON rather than sent empty.
                                If m_objTransaction IsNot Nothing Then
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TrackType", CStr(m_objTransaction.TrackType), False, True)
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TrackOffset", CStr(m_objTransaction.Offset), False, True)
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TransPos", CStr(m_objTransaction.TransactionPos), False, True)
                                End If

                                ' ReferenceText closes the object with False as the fourth
                                ' argument. It follows the optional track fields so that the
                                ' closing field is present whether or not they were added.
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ReferenceText", szReferenceText, True, False)

                                szMessageText &= "}"
                                szMessageText &= ChrW(4)

                                objPacket = m_objEFTConnectv3Transaction.SendAndGetReply(szMessageText, iIntKeyResponseTimout)

                                If objPacket.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone Then
                                    SafeUpdateLabel(String.Empty, "Processing")
                                Else
                                    SafeUpdateLabel(String.Empty, "Error Sending Transaction")
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Error Sending Transaction")
                                    SafeShowOKButton(20)
                                End If

                            ' Sends the same pre-auth message as the token-with-value case. When
                            ' stored card details hold a non-empty token, it also sends the card's
                            ' token, expiry date and a PreAuthVal.
                            Case cChipAndPin.enumChipPinMode.eIncrementPreAuth
                                Dim eTransactionType As eSagePayTransType = eSagePayTransType.INT_TT_PREAUTH
                                Dim dAmountToProcess As Double = m_dAmountToProcess

                                szMessageText = String.Empty
                                szMessageText &= ChrW(2)
                                szMessageText &= "{"
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftType", CStr(eEftSystem), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalIP", m_objDevice.IP, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftNo", CStr(m_objDevice.m_EFTNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("InstanceId", CStr(m_objDevice.WorldPayInstanceNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalPort", CStr(m_objDevice.PortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantID", szMerchantID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ClientID", szClientID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Password", szPassword, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "starttransaction", True, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantName", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address1", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address2", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address3", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address4", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("OperatorId", CStr(m_objClerk.ClerkID), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("PhoneNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ReceiptNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("SiteNumber", m_szLocation, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TillNumber", CStr(m_iThisEcrNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("transactionType", CStr(eTransactionType), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TransactionAmount", dAmountToProcess, False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CustomerNotPresent", CStr(m_bCNP), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftMode", CStr(eEftMode), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CStr(m_objDevice.m_eEftPrinting), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", CStr(iListenPortNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MainMode", CStr(m_eMainMode), False, True)


                                If m_objTransaction IsNot Nothing Then
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TrackType", CStr(m_objTransaction.TrackType), False, True)
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TrackOffset", CStr(m_objTransaction.Offset), False, True)
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TransPos", CStr(m_objTransaction.TransactionPos), False, True)
                                End If
                                If m_objGotCardDetails IsNot Nothing Then
                                    If m_objGotCardDetails.Token.Length > 0 Then
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("Token", m_objGotCardDetails.Token, True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("ExpireDate", m_objGotCardDetails.CardExpiryDate, True, True)
                                        ' PreAuthVal here is m_dAmountToProcess, the same figure
                                        ' as TransactionAmount. The sale case takes it from the
                                        ' card details' AuthVal instead.
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("PreAuthVal", m_dAmountToProcess, False, True)
                                    End If
                                End If


                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ReferenceText", szReferenceText, True, False)

                                szMessageText &= "}"
                                szMessageText &= ChrW(4)

                                objPacket = m_objEFTConnectv3Transaction.SendAndGetReply(szMessageText, iIntKeyResponseTimout)

                                If objPacket.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone Then

                                    SafeUpdateLabel(String.Empty, "Processing")
                                Else
                                    SafeUpdateLabel(String.Empty, "Error Sending Transaction")
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Error Sending Transaction")
                                    SafeShowOKButton(20)
                                End If
                            ' End of day takes ClientID and Password from the device's UserID and
                            ' PIN rather than from the method's arguments. It sends the device's
                            ' EftMode, adds no EftPrinting or ReferenceText, and ends on MainMode
                            ' as its closing field.
                            Case cChipAndPin.enumChipPinMode.eEndOfDay
                                szMessageText = String.Empty
                                szMessageText &= ChrW(2)
                                szMessageText &= "{"
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftType", CStr(eEftSystem), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalIP", m_objDevice.IP, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftNo", CStr(m_objDevice.m_EFTNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("InstanceId", CStr(m_objDevice.WorldPayInstanceNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalPort", CStr(m_objDevice.PortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantID", szMerchantID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftMode", CStr(m_objDevice.EftMode), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", CStr(m_objDevice.m_bPromptForGratuityOnPED), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CashMediaNo", CStr(m_iEftCashMediaNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ClientID", m_objDevice.UserID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Password", m_objDevice.PIN, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "endofday", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("SiteNumber", m_szLocation, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TillNumber", CStr(m_iThisEcrNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", CStr(iListenPortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MainMode", CStr(m_eMainMode), False, False)
                                szMessageText &= "}"

                                szMessageText &= ChrW(4)

                                objPacket = m_objEFTConnectv3Transaction.SendAndGetReply(szMessageText, iIntKeyResponseTimout)

                                If objPacket.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone Then

                                    SafeUpdateLabel(String.Empty, "Processing")
                                Else
                                    SafeUpdateLabel(String.Empty, "Error Sending Transaction")
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Error Sending Transaction")
                                    SafeShowOKButton(20)
                                End If
                            Case cChipAndPin.enumChipPinMode.eTransaction

                                ' Sales default to INT_TT_SALE, with the amount and tip copied
                                ' into locals so that the form fields are never altered by the
                                ' sign change below.
                                Dim eTransactionType As eSagePayTransType = eSagePayTransType.INT_TT_SALE
                                Dim dAmountToProcess As Double = m_dAmountToProcess
                                Dim dTipsAmount As Double = m_dTipsAmount
                                If m_objTransaction IsNot Nothing Then
                                    ' A refund switches the type to INT_TT_REFUND and negates both
                                    ' amounts: 12.5 with a 1.0 tip goes out as TransactionAmount
                                    ' -12.5 and Gratuity -1. The negation applies to whatever sign
                                    ' the stored amounts carry, and with no transaction object the
                                    ' message is always a sale.
                                    If m_objTransaction.RefundFlags.IsRefund Then
                                        eTransactionType = eSagePayTransType.INT_TT_REFUND
                                        dAmountToProcess *= -1
                                        dTipsAmount *= -1
                                    End If
                                End If

                                szMessageText = String.Empty
                                szMessageText &= ChrW(2)
                                szMessageText &= "{"
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftType", CStr(eEftSystem), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalIP", m_objDevice.IP, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftNo", CStr(m_objDevice.m_EFTNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("InstanceId", CStr(m_objDevice.WorldPayInstanceNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalPort", CStr(m_objDevice.PortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantID", szMerchantID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("PromptForGratuityOnPED", CStr(m_objDevice.m_bPromptForGratuityOnPED), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CashMediaNo", CStr(m_iEftCashMediaNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ClientID", szClientID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Password", szPassword, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "starttransaction", True, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantName", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address1", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address2", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address3", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address4", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("OperatorId", CStr(m_objClerk.ClerkID), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("PhoneNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ReceiptNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("SiteNumber", m_szLocation, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TillNumber", CStr(m_iThisEcrNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("transactionType", CStr(eTransactionType), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TransactionAmount", dAmountToProcess, False, True)
                                ' Gratuity is sent only in this mode; the pre-auth messages carry
                                ' no tip field.
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Gratuity", dTipsAmount, False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CustomerNotPresent", CStr(m_bCNP), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftMode", CStr(eEftMode), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CStr(m_objDevice.m_eEftPrinting), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", CStr(iListenPortNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MainMode", CStr(m_eMainMode), False, True)

                                ' LastConnectedIp is sent only in the sale and refund message and
                                ' goes as text, so an empty value is still written.
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("LastConnectedIp", m_objDevice.LastConnectedIp, True, True)

                                If m_objTransaction IsNot Nothing Then
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TrackType", CStr(m_objTransaction.TrackType), False, True)
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TrackOffset", CStr(m_objTransaction.Offset), False, True)
                                    szMessageText &= EposDatabase.cUtilities.AddJSONField("TransPos", CStr(m_objTransaction.TransactionPos), False, True)
                                End If
                                ' With stored card details holding a non-empty token, the sale
                                ' carries that token and expiry date. It also sends the card
                                ' details' AuthVal as PreAuthVal, which can differ from
                                ' TransactionAmount.
                                If m_objGotCardDetails IsNot Nothing Then
                                    If m_objGotCardDetails.Token.Length > 0 Then
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("Token", m_objGotCardDetails.Token, True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("ExpireDate", m_objGotCardDetails.CardExpiryDate, True, True)
                                        szMessageText &= EposDatabase.cUtilities.AddJSONField("PreAuthVal", m_objGotCardDetails.AuthVal, False, True)
                                    End If
                                End If


                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ReferenceText", szReferenceText, True, False)
                                szMessageText &= "}"
                                szMessageText &= ChrW(4)

                                objPacket = m_objEFTConnectv3Transaction.SendAndGetReply(szMessageText, iIntKeyResponseTimout)

                                If objPacket.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone Then
                                    SafeUpdateLabel(String.Empty, "Processing")

                                Else
                                    SafeUpdateLabel(String.Empty, "Error Sending Transaction")
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Error Sending Transaction")
                                    SafeShowOKButton(20)
                                End If
                            ' Sends the same starttask with TASK_UPLOADOFFLINETRANSACTIONS as the
                            ' back-office upload report number above, but without OperatorId, and
                            ' it also ends on nullmarker.
                            Case cChipAndPin.enumChipPinMode.eSendOffLineTransactions
                                szMessageText = String.Empty
                                szMessageText &= ChrW(2)
                                szMessageText &= "{"
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftType", CStr(eEftSystem), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalIP", m_objDevice.IP, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftNo", CStr(m_objDevice.m_EFTNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("InstanceId", CStr(m_objDevice.WorldPayInstanceNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TerminalPort", CStr(m_objDevice.PortNo), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantID", szMerchantID, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ClientID", szClientID, True, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Password", szPassword, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("CurrencyCode", m_szCurrencyCode, True, True)


                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MerchantName", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address1", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address2", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address3", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("Address4", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("PhoneNumber", "", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("SiteNumber", m_szLocation, True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("TillNumber", CStr(m_iThisEcrNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftMode", CStr(eEftMode), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("EftPrinting", CStr(m_objDevice.m_eEftPrinting), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("ListenPortNo", CStr(iListenPortNo), False, True)

                                szMessageText &= EposDatabase.cUtilities.AddJSONField("MainMode", CStr(m_eMainMode), False, True)

                                Dim eTaskType As SAGEPAY_GUARDIAN_TASKTYPE
                                eTaskType = SAGEPAY_GUARDIAN_TASKTYPE.TASK_UPLOADOFFLINETRANSACTIONS
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("messagetype", "starttask", True, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("reporttype", CStr(eTaskType), False, True)
                                szMessageText &= EposDatabase.cUtilities.AddJSONField("nullmarker", "X", True, False)
                                szMessageText &= "}"
                                szMessageText &= ChrW(4)

                                objPacket = m_objEFTConnectv3Transaction.SendAndGetReply(szMessageText, iIntKeyResponseTimout)

                                If objPacket.m_eErrorCode = cSimpleTCPClient.eErrorCode.eNone Then
                                    SafeUpdateLabel(String.Empty, "Processing")
                                Else
                                    SafeUpdateLabel(String.Empty, "Error Sending Transaction")
                                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                    m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Error Sending Transaction")
                                    SafeShowOKButton(20)
                                End If
                            ' A mode without a case fails here after the status handshake has
                            ' already succeeded. Nothing further is sent to the helper.
                            Case Else
                                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                                m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Not Supported")
                                SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
                                SafeShowOKButton(20)
                        End Select
                    Else
                        ' On a refusal, the helper's own message becomes the error text. A fixed
                        ' translated string is used when the reply has no message.
                        m_objResult.ErrorText = objRead.GetString("message")
                        m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError

                        If String.IsNullOrEmpty(m_objResult.ErrorText) Then
                            m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Failed To Make Connection Back To POS")
                        End If

                        SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
                        SafeShowOKButton(20)
                    End If ' If objRead.GetBool("connected") Then
                Else
                    ' Reached when the status send or its reply fails, before any mode-specific
                    ' message has been built.
                    m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                    m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Failed To Get Status")
                    SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
                    SafeShowOKButton(20)
                End If
            Else
                ' The text comes from the connect step, which sets Failed To Connect To
                ' EFTConnectV3.exe on each failing path. Unlike the other errors, it is not passed
                ' through cUsrTxt.Txt.
                m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
                m_objResult.ErrorText = objConnectResult.m_szError
                SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
                SafeShowOKButton(20)
            End If
        Else
            ' The port is joined into the string before the Txt lookup, so the text looked up is
            ' the whole phrase with 29001 at its end.
            m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError
            m_objResult.ErrorText = EposDatabase.cUsrTxt.Txt("Failed To Start Listener On Port " & iListenPortNo)
            SafeUpdateLabel(String.Empty, m_objResult.ErrorText)
            SafeShowOKButton(20)
        End If

    End Sub

End Class
