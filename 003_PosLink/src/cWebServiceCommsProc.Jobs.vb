' Runs one web-service job, chosen by m_eCommsType, either behind the comms form or directly when
' unattended. Start shows the form as a dialog, and the form's Shown handler starts RunJob on a
' background thread. RunJob sends the chosen request, stores the outcome in that job's parameter
' object and raises OnClose with OK or Cancel. Prompts reach the form only through events, and the
' job thread waits on two manual-reset events: one set by a keypad key or by the form closing, the
' other by a scanned code. m_bClosed tells the waiting code that the form has already gone.
Imports System.Threading
Imports EposDatabase

''' <summary>
''' Start and the jobs: each job reads its parameters, calls its service and leaves the result
''' in its parameters for the form's entry point to return.
''' </summary>
Partial Public Class cWebServiceCommsProc

    ''' <summary>
    ''' Set by a keypad key or by the form closing, and reset before each prompt that waits for a
    ''' key. Because it is manual-reset, it stays set after a key until the next reset, so more than
    ''' one check can see the same press.
    ''' </summary>
    Private ReadOnly m_objButtonPressed As New ManualResetEvent(False)
    Private ReadOnly m_objScanned As New ManualResetEvent(False)
    ''' <summary>
    ''' Written before m_objButtonPressed is set, so a thread that wakes on the event reads the key
    ''' that woke it.
    ''' </summary>
    Private m_eButtonPressed As CustomControl.Keypad.Keypadkey.enumButtonType
    ''' <summary>
    ''' Filled by HandleOnPacketRecieved and read by WaitForScan once m_objScanned is set.
    ''' </summary>
    Private m_szScannedCode As String = String.Empty
    ''' <summary>
    ''' True once the form has closed, so the job stops waiting and neither prompts nor raises
    ''' OnClose after that.
    ''' </summary>
    Private m_bClosed As Boolean

    ''' <summary>
    ''' Runs the job set in m_eCommsType. Attended, the form is shown as a dialog while the job runs
    ''' on its own thread, and the job closes it; unattended, the job runs here without the form.
    ''' </summary>
    Public Sub Start()
        ' Both events are reset so that a key press or scan left over from an earlier run cannot
        ' end this run's waits at once.
        m_bClosed = False
        m_objButtonPressed.Reset()
        m_objScanned.Reset()
        If m_bUnattended OrElse m_objForm Is Nothing Then
            RunJob()
            Exit Sub
        End If
        ' The job thread is started only from Shown, so its first prompt goes to a form that is
        ' already on screen.
        AddHandler m_objForm.Shown, AddressOf Form_Shown
        AddHandler m_objForm.FormClosed, AddressOf Form_Closed
        ' ShowDialog blocks this thread until the form closes, either through the job's OnClose or
        ' when the form times out.
        m_objForm.ShowDialog()
        ' The handlers are removed so that calling Start again on the same form does not attach
        ' them twice.
        RemoveHandler m_objForm.Shown, AddressOf Form_Shown
        RemoveHandler m_objForm.FormClosed, AddressOf Form_Closed
    End Sub

    Private Sub Form_Shown(ByVal sender As Object, ByVal e As EventArgs)
        Dim objThread As New Thread(AddressOf RunJob)
        ' As a background thread, a job still waiting on the network does not keep the process
        ' alive after the application ends.
        objThread.IsBackground = True
        objThread.Name = "WebServiceComms " & m_eCommsType.ToString
        objThread.Start()
    End Sub

    ''' <summary>A form closed under the job (its time out) cancels any wait.</summary>
    Private Sub Form_Closed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        m_bClosed = True
        ' Posing as a Cancel press lets any code polling CancelPressed, or waiting in ShowError,
        ' stop straight away.
        m_eButtonPressed = CustomControl.Keypad.Keypadkey.enumButtonType.Cancel
        m_objButtonPressed.Set()
    End Sub

    Private Sub RunJob()
        Dim bOK As Boolean = False
        Try
            ' A comms type that no case lists leaves bOK False, so the form closes with Cancel.
            Select Case m_eCommsType
                Case enumCommsType.eYOYOPayment, enumCommsType.eYOYOReversal
                    bOK = DoYOYO(m_eCommsType = enumCommsType.eYOYOReversal)
                Case enumCommsType.ePepperPayment, enumCommsType.ePepperAppPayment, enumCommsType.ePepperRefund, enumCommsType.ePepperRefundByItem, enumCommsType.eUpdatePepperOrder
                    bOK = DoPepper()
                Case enumCommsType.eLokePayment
                    bOK = DoLoke()
                Case enumCommsType.eMyCheckPayment
                    bOK = DoMyCheck()
                Case enumCommsType.eZapperQRScan
                    bOK = DoZapper()
                Case enumCommsType.ePaydientQRScan
                    bOK = DoPaydiant()
                Case enumCommsType.eSubmitWastage
                    bOK = DoWastage()
                Case enumCommsType.eSendFontsToStockLink
                    bOK = DoSendFonts()
                Case enumCommsType.eSendDataToDrinksExchange
                    bOK = DoDrinksExchange()
            End Select
        Catch ex As Exception
            ' Any exception from a job is logged and reported here and leaves bOK False, so the
            ' caller still gets a close with Cancel instead of a crash.
            cUtilities.DoAssert(ex, cLog.eLogType.General, gblOptions.szAppPath, "WebServiceComms " & m_eCommsType.ToString)
            ShowError(m_eCommsType.ToString, ex.Message)
        End Try
        ' No close is raised when unattended, because there is no form, or when the form has
        ' already closed.
        If Not m_bUnattended AndAlso Not m_bClosed Then
            RaiseEvent OnClose(Me, New CloseEventArgs(If(bOK, DialogResult.OK, DialogResult.Cancel)))
        End If
    End Sub

#Region "Prompts"

    Private Sub SetPrompt(ByVal szPrompt As String)
        ' Unattended runs drop progress prompts and keep no record of them.
        If Not m_bUnattended Then RaiseEvent ShowPrompt(Me, New PromptEventArgs(String.Empty, szPrompt))
    End Sub

    ''' <summary>Attended, shows the error with an OK key and waits for it; always logged.</summary>
    Private Sub ShowError(ByVal szTitle As String, ByVal szError As String)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.General, "WebServiceComms " & szTitle & ": " & szError)
        ' The message is logged first, so it is kept even when there is nobody to see it.
        If m_bUnattended OrElse m_bClosed Then Exit Sub
        ' The event is reset before the prompt is raised, so an earlier press cannot end this wait
        ' before the user has read the error.
        m_objButtonPressed.Reset()
        RaiseEvent ShowPromptWithOK(Me, New PromptEventArgs(szTitle, szError))
        ' The wait is capped by the dialog timeout, with a floor of one second: a setting of 0
        ' gives Max(0,1) × 1000 = 1000 ms, and 30 gives 30000 ms.
        m_objButtonPressed.WaitOne(Math.Max(cGlobalOptions.GetOption.DialogTimeoutSeconds, 1) * 1000)
    End Sub

    ''' <summary>Shows the prompt with a single Cancel key.</summary>
    Private Sub ShowPromptWithCancel(ByVal szTitle As String, ByVal szPrompt As String)
        ' This method does not wait; callers poll CancelPressed while they work, and resetting the
        ' event here ensures only keys pressed after this prompt count.
        m_objButtonPressed.Reset()
        Dim objCancel As New CustomControl.Keypad.KeypadEventArgs With {.Col = 1, .Row = 1, .ButtonNo = 1, .Text = cUsrTxt.Txt("Cancel"), .KeyType = CustomControl.Keypad.Keypadkey.enumButtonType.Cancel}
        RaiseEvent ShowPromptWithButtons(Me, New PromptEventArgs(szTitle, szPrompt, New CustomControl.Keypad.KeypadEventArgs() {objCancel}))
    End Sub

    ''' <summary>
    ''' WaitOne(0) tests the event without blocking. A non-Cancel key also sets the event, but the
    ''' key-type check means only Cancel, or a closed form, counts as cancelling.
    ''' </summary>
    Private ReadOnly Property CancelPressed As Boolean
        Get
            Return m_bClosed OrElse (m_objButtonPressed.WaitOne(0) AndAlso m_eButtonPressed = CustomControl.Keypad.Keypadkey.enumButtonType.Cancel)
        End Get
    End Property

    Private Sub m_objKeyPad_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles m_objKeyPad.OnButton
        m_eButtonPressed = e.KeyType
        m_objButtonPressed.Set()
    End Sub

    ''' <summary>A code read by the scanner while the job waits for one.</summary>
    Public Sub HandleOnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs)
        ' The code is taken from TrackData(1) when it has text, else from TrackData(2). If both
        ' are empty, the packet is ignored and the waiter keeps waiting.
        Dim szCode As String = e.TrackData(1)
        If szCode.Length = 0 Then szCode = e.TrackData(2)
        If szCode.Length = 0 Then Exit Sub
        m_szScannedCode = szCode.Trim
        m_objScanned.Set()
    End Sub

    ''' <summary>
    ''' Asks for a code to be scanned and waits for it, or for Cancel. Empty when none was read.
    ''' </summary>
    Private Function WaitForScan(ByVal szTitle As String) As String
        ' The code is cleared and the event reset before the prompt opens, so a scan from an
        ' earlier job is never returned.
        m_szScannedCode = String.Empty
        m_objScanned.Reset()
        RaiseEvent OpenKeyboard()
        ' The keyboard is resumed only for the time of the wait and suspended again on every way
        ' out, whether a scan arrives or Cancel is pressed.
        RaiseEvent SuspendKeyBoard(Me, New SuspendEventArgs(False))
        ShowPromptWithCancel(szTitle, cUsrTxt.Txt("Scan QR Code"))
        ' Polling every 250 ms bounds how long a Cancel press or a closed form takes to end the
        ' wait.
        Do Until m_objScanned.WaitOne(250)
            If CancelPressed Then Exit Do
        Loop
        RaiseEvent SuspendKeyBoard(Me, New SuspendEventArgs(True))
        ' After a Cancel this is normally empty, which DoPaydiant treats as cancelled; a scan that
        ' lands at the same moment is still returned.
        Return m_szScannedCode
    End Function

#End Region

#Region "Jobs"

    Private Function DoYOYO(ByVal bReversal As Boolean) As Boolean
        ' The result is written into the shared parameter object, so the caller reads it there
        ' after Start returns.
        Dim p As cYOYOParams = m_objYOYOParams
        Dim objInterface As cInterfaces.cYOYOInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.YOYOInterface), cInterfaces.cYOYOInterface)
        Dim szBaseCurrency As String = CType(New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency), cGlobalSettings.cCurrencySettings).BaseCurrency
        SetPrompt(cUsrTxt.Txt("Contacting YOYO"))
        Using objYOYO As New cYOYORequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterface.URL, objInterface.APIKey, objInterface.ClientID, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
            If bReversal Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.YOYOTrace, "Reverse YOYO " & p.m_lTransID & " Ref: " & p.m_szTransRef)
                ' A reversal also passes the transaction ID, which the payment call does not take.
                p.m_objResult = objYOYO.DoReversal(p.m_objMediaRec, p.m_objTrans, p.m_dValue, p.m_szSwipeNo, szBaseCurrency, p.m_arrTransItems, p.m_objCurrentClerk, p.m_lTransID)
            Else
                p.m_objResult = objYOYO.MakePayment(p.m_objMediaRec, p.m_objTrans, p.m_dValue, p.m_szSwipeNo, szBaseCurrency, p.m_arrTransItems, cYOYORequests.eYOYOBarcodeType.ePayment, p.m_objCurrentClerk)
            End If
        End Using
        If p.m_objResult.m_bError Then ShowError("YOYO", p.m_objResult.m_szError)
        ' The return value only chooses the OK or Cancel close; the full result, with its error
        ' text, stays in p.m_objResult.
        Return Not p.m_objResult.m_bError
    End Function

    Private Function DoPepper() As Boolean
        Dim p As cPepperParams = m_objPepperParams
        Dim objInterface As cInterfaces.cPepperInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ePepper), cInterfaces.cPepperInterface)
        ' A location ID set on the parameters takes precedence over the one in the interface
        ' settings; an empty one falls back to the settings.
        Dim szLocationID As String = If(p.m_szPepperLocationID.Length > 0, p.m_szPepperLocationID, objInterface.LocationID)
        Dim bError As Boolean
        Dim szError As String = String.Empty
        SetPrompt(cUsrTxt.Txt("Contacting Pepper"))
        Using objPepper As New cPepperRequests(gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.Description, gblOptions.cThisECR.PepperTerminalCode, gblOptions.szAppPath, objInterface.URL, objInterface.ApplicationID, objInterface.APIToken, szLocationID, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
            ' Payments and refunds fill m_objPepperResult, while both order-update types fill
            ' m_objUpdatePepperOrderResult, so the error is read from whichever field this comms
            ' type set.
            Select Case m_eCommsType
                Case enumCommsType.ePepperPayment
                    p.m_objPepperResult = objPepper.SendPaymentToPepper(p.m_szCustomerID, cPepperRequests.eNumPaymentType.eAPP, p.m_dValue, p.m_szPepperOrderID)
                Case enumCommsType.ePepperRefund
                    p.m_objPepperResult = objPepper.IssuePepperRefund(p.m_dValue, p.m_szTxnID, p.m_szCustomerID)
                Case enumCommsType.ePepperRefundByItem
                    p.m_objPepperResult = objPepper.RefundPepperItems(p.m_szCustomerID, p.m_dValue, p.m_szPepperOrderID, p.m_arrItems, objInterface.NotificationURL, gblOptions.cThisECR)
                Case enumCommsType.ePepperAppPayment
                    ' The app-payment update takes its notification URL, token and application ID
                    ' from the interface settings, whereas eUpdatePepperOrder takes them from the
                    ' parameters.
                    p.m_objUpdatePepperOrderResult = objPepper.UpdatePepperOrder(objInterface.NotificationURL, objInterface.NotificationAPIToken, objInterface.NotificationApplicationID, p.m_szPepperOrderID, p.m_szJSON, p.m_objPepperCustomer, gblOptions.cThisECR)
                Case enumCommsType.eUpdatePepperOrder
                    p.m_objUpdatePepperOrderResult = objPepper.UpdatePepperOrder(p.m_szNotificationURL, p.m_szAPIToken, p.m_szApplicationID, p.m_szPepperOrderID, p.m_szJSON, p.m_objPepperCustomer, gblOptions.cThisECR)
            End Select
        End Using
        Select Case m_eCommsType
            Case enumCommsType.ePepperAppPayment, enumCommsType.eUpdatePepperOrder
                bError = p.m_objUpdatePepperOrderResult.m_bError
                szError = p.m_objUpdatePepperOrderResult.ErrorMessage
            Case Else
                bError = p.m_objPepperResult.m_bError
                szError = p.m_objPepperResult.m_szError
        End Select
        If bError Then ShowError("Pepper", szError)
        Return Not bError
    End Function

    Private Function DoLoke() As Boolean
        Dim p As cLokeParams = m_objLokeParams
        Dim objInterface As cInterfaces.cLokeInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.LokeInterface), cInterfaces.cLokeInterface)
        SetPrompt(cUsrTxt.Txt("Contacting Loke"))
        Using objLoke As New cLokeRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterface.URL, objInterface.APIKey, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
            ' Any sale type other than eRefund is sent as a payment, and only a payment carries
            ' the user and tab IDs.
            If p.m_eSaleType = cLokeParams.eSaleType.eRefund Then
                ' The value is converted with CDec because these requests take a decimal amount.
                p.m_objLokeResult = objLoke.MakeRefund(CDec(p.m_dValue), p.m_objTrans, p.m_szPosRef)
            Else
                p.m_objLokeResult = objLoke.MakePayment(CDec(p.m_dValue), p.m_objTrans, p.m_szPosRef, p.m_szUserID, p.m_szTabID)
            End If
        End Using
        If p.m_objLokeResult.m_bError Then ShowError("Loke", p.m_objLokeResult.m_szError)
        Return Not p.m_objLokeResult.m_bError
    End Function

    ''' <summary>MyCheck's settings are those of the table reservation interface that runs MyCheck.</summary>
    Private Function DoMyCheck() As Boolean
        Dim p As cMyCheckParams = m_objMyCheckParams
        Dim objInterface As cInterfaces.cTableResInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTableReservation), cInterfaces.cTableResInterface)
        SetPrompt(cUsrTxt.Txt("Contacting MyCheck"))
        Using objMyCheck As New cMyCheckRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.cThisECR.PosLinkVersion, gblOptions.objProxyDetails, objInterface.Location, gblOptions.szVersionString)
            ' Payments and refunds both go through MakePayment, and m_bRefund tells them apart.
            p.m_objResult = objMyCheck.MakePayment(p.m_dValue, p.m_szCurrencyCode, p.m_arrItems, p.m_szPinCode, p.m_dtBusDate, p.m_objClerk, p.m_bRefund, p.m_objTrans)
        End Using
        If p.m_objResult.m_bError Then ShowError("MyCheck", p.m_objResult.m_szError)
        Return Not p.m_objResult.m_bError
    End Function

    ''' <summary>
    ''' Shows the payment's QR code on the panel and polls Zapper for a payment under its POS
    ''' reference until one comes or Cancel is pressed; the payment is then acknowledged.
    ''' </summary>
    Private Function DoZapper() As Boolean
        Dim p As cParams = m_objParams
        Dim objInterface As cInterfaces.cZapperInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ZapperInterface), cInterfaces.cZapperInterface)
        ' The error flag is set before any work, so every early return, including an exception,
        ' leaves the parameters marked as failed.
        p.m_bError = True
        Using objZapper As New cZapperRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterface.URL, objInterface.MechantID, objInterface.SiteID, objInterface.Key, objInterface.Secret, objInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString, gblOptions.cThisECR.MACAddress)
            Dim objQR As cZapperRequests.cMakeQRCodeResult = objZapper.MakeQRCode(p.m_dValue, p.m_objTrans, p.m_objCurrentClerk, objInterface.CurrencyCode, objInterface.RestaurantName, objInterface.TipOption, False, String.Empty)
            ' An empty QR code from MakeQRCode is read as the interface not being set up, and the
            ' job stops before showing anything.
            If objQR.m_szQrCode.Length = 0 Then
                p.m_szError = cUsrTxt.Txt("Zapper Is Not Set Up")
                ShowError("Zapper", p.m_szError)
                Return False
            End If
            ShowQRCode(p.m_objPanel, objQR.m_szQrCode)
            ShowPromptWithCancel("Zapper", cUsrTxt.Txt("Scan To Pay") & " " & p.m_dValue.ToString("0.00"))
            Dim objPaid As cZapperRequests.cPollPaymentRec = Nothing
            ' The service is polled once per pass for payments under the QR's POS reference, and a
            ' record counts only if its own POS reference matches.
            Do Until objPaid IsNot Nothing OrElse CancelPressed
                Dim objPoll As cZapperRequests.cPollPaymentsResult = objZapper.GetPaymentByPOSID(objQR.m_szPosReference)
                If Not objPoll.m_bError AndAlso objPoll.m_arrRecords IsNot Nothing Then
                    objPaid = Array.Find(objPoll.m_arrRecords, Function(r) r IsNot Nothing AndAlso r.m_szPosRef = objQR.m_szPosReference)
                End If
                ' Waiting on the button event instead of sleeping makes a key press cut the
                ' two-second pause short, so Cancel is noticed at once.
                If objPaid Is Nothing Then m_objButtonPressed.WaitOne(2000)
            Loop
            ' The QR code is cleared on both exits from the loop, so it never stays on the panel
            ' after a payment or a cancel.
            ShowQRCode(p.m_objPanel, String.Empty)
            If objPaid Is Nothing Then
                p.m_szError = cUsrTxt.Txt("Cancelled")
                Return False
            End If
            ' The payment is acknowledged as successful before the amounts are copied back.
            objZapper.AckPayment(objPaid.m_szPaymentId, String.Empty, cZapperRequests.eACKStatus.eSuccessful)
            p.m_bError = False
            p.m_szError = String.Empty
            ' The value becomes the amount actually paid as reported by the service, and the tip,
            ' voucher and discount amounts come from the same record.
            p.m_dValue = objPaid.m_dPaidAmount
            p.m_dTip = objPaid.m_dTipAmount
            p.m_dVoucherValue = objPaid.m_dTotalVoucherAmount
            p.m_dDiscountAmount = objPaid.m_dZapperDiscountAmount
            p.m_szTransRef = objPaid.m_szPaymentId
        End Using
        Return True
    End Function

    ''' <summary>Shows szText as a QR code filling the panel; an empty text takes it away.</summary>
    Private Sub ShowQRCode(ByVal objPanel As Panel, ByVal szText As String)
        If objPanel Is Nothing Then Exit Sub
        ' When called from the job thread, the call re-runs itself on the panel's UI thread
        ' through the synchronous Invoke, and so finishes before the job goes on.
        If objPanel.InvokeRequired Then
            objPanel.Invoke(New Action(Of Panel, String)(AddressOf ShowQRCode), objPanel, szText)
            Exit Sub
        End If
        ' ToArray takes a copy, so controls can be removed and disposed while the copy is walked;
        ' this removes every existing PictureBox, not only the last QR code.
        For Each objOld As PictureBox In objPanel.Controls.OfType(Of PictureBox)().ToArray()
            objPanel.Controls.Remove(objOld)
            objOld.Dispose()
        Next
        If szText.Length = 0 Then Exit Sub
        ' The image is square, sized to the panel's smaller side but at least 100: a 300×200 panel
        ' gives 200, and an 80×60 panel gives 100. Zoom mode then fits it to the panel.
        Dim iSize As Integer = Math.Max(Math.Min(objPanel.Width, objPanel.Height), 100)
        Dim objGen As cQRCodeUtility.cGenResult = New cQRCodeUtility().GenQRCode(szText, iSize, iSize)
        ' If generation fails the panel is left empty, because the old image was already removed,
        ' and no error is shown.
        If Not objGen.m_bOK Then Exit Sub
        Dim objPicture As New PictureBox With {.Image = objGen.m_objImage, .SizeMode = PictureBoxSizeMode.Zoom, .Dock = DockStyle.Fill}
        objPanel.Controls.Add(objPicture)
        objPanel.Visible = True
        objPicture.BringToFront()
    End Sub

    ''' <summary>
    ''' Reads the checkout code from the customer's phone (unless the caller has it) and charges
    ''' the value against it.
    ''' </summary>
    Private Function DoPaydiant() As Boolean
        Dim p As cParams = m_objParams
        Dim objInterface As cInterfaces.cPaydiantQRScanInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.PaydiantQR), cInterfaces.cPaydiantQRScanInterface)
        p.m_bError = True
        ' The scanner is used only when the caller gave no code.
        If p.m_szSwipeNo.Length = 0 Then p.m_szSwipeNo = WaitForScan("Paydiant")
        If p.m_szSwipeNo.Length = 0 Then
            p.m_szError = cUsrTxt.Txt("Cancelled")
            Return False
        End If
        ' With no reference supplied, the transaction's GUID is used as the reference for the
        ' update.
        If p.m_szTransRef.Length = 0 Then p.m_szTransRef = p.m_objTrans.TransactionGUID
        SetPrompt(cUsrTxt.Txt("Contacting Paydiant"))
        Using objPaydiant As New cPaydiantRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, objInterface.MerchantID, objInterface.MerchantKey, objInterface.StoreLocationID, gblOptions.objProxyDetails)
            Dim objReply As SoapApis.PaydiantReference.UpdateTransactionResponse = objPaydiant.UpdateTransaction(p.m_szSwipeNo, p.m_szTransRef, String.Empty, Nothing, p.m_dValue, cPaydiantRequests.eScanType.eCodeOnPhone)
            ' A Nothing reply means the call failed, and LastException supplies the text for the
            ' error.
            If objReply Is Nothing Then
                p.m_szError = objPaydiant.LastException
                ShowError("Paydiant", p.m_szError)
                Return False
            End If
        End Using
        p.m_bError = False
        p.m_szError = String.Empty
        ' The authorised value is taken as the value sent, because the reply is checked only for
        ' Nothing.
        p.m_dAuthValue = p.m_dValue
        Return True
    End Function

    ''' <summary>
    ''' DoWastage and DoSendFonts share this constructor, so both send with the same company,
    ''' location, credentials and proxy.
    ''' </summary>
    Private Function NewDataImportRequests() As cEPOSDataImportRequests
        Return New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
    End Function

    Private Function DoWastage() As Boolean
        Dim p As cWastageParams = m_objWastageParams
        SetPrompt(cUsrTxt.Txt("Sending Wastage"))
        Using objImport As cEPOSDataImportRequests = NewDataImportRequests()
            ' The date goes as separate day, month and year, and the fourth argument is always 0
            ' here.
            p.m_objResult = objImport.AddWastage(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR.EcrNo, 0, p.m_dtDate.Day, p.m_dtDate.Month, p.m_dtDate.Year, p.m_arrRecs, p.m_szDetails, p.m_lClerkID, p.m_lPosReference, p.m_szRequestGuid)
            If p.m_objResult Is Nothing Then
                ' A Nothing result becomes an error result carrying LastException, so the checks
                ' below and the caller never read a null result.
                p.m_objResult = New SoapApis.EposDataImport.cPosLinkWastageResult With {.m_bError = True, .m_szError = objImport.LastException}
            End If
        End Using
        ' A request that the service reports as already processing is not shown to the user, but
        ' still returns False.
        If p.m_objResult.m_bError AndAlso Not p.m_objResult.m_bAlreadyProcessing Then ShowError(cUsrTxt.Txt("Wastage"), p.m_objResult.m_szError)
        Return Not p.m_objResult.m_bError
    End Function

    ''' <summary>
    ''' Sends the font files of the fonts the till's options name (default, header, journal and
    ''' keypad text) from the system's font folder.
    ''' </summary>
    Private Function DoSendFonts() As Boolean
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        ' The fonts folder is taken as the Fonts folder beside the system folder's parent
        ' directory; registry entries holding only a file name are resolved against it.
        Dim szFontsFolder As String = IO.Path.GetDirectoryName(Environment.SystemDirectory) & "\Fonts\"
        Dim arrFiles As New List(Of String)
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts")
            ' Without the registry key the job fails with no error shown and sends nothing.
            If objKey Is Nothing Then Return False
            ' Distinct stops a font family named by more than one option from being searched
            ' twice.
            For Each szFamily As String In New String() {objOptions.DefaultFontName, objOptions.HeaderFontName, objOptions.m_JournalFontName, objOptions.m_KeyPadTextFontName}.Distinct()
                For Each szValueName As String In objKey.GetValueNames()
                    ' Matching the family name plus a space also picks up its styled entries, such
                    ' as the bold and italic faces listed under the same family.
                    If szValueName.StartsWith(szFamily & " ", StringComparison.OrdinalIgnoreCase) Then
                        Dim szFile As String = CStr(objKey.GetValue(szValueName))
                        If Not IO.Path.IsPathRooted(szFile) Then szFile = szFontsFolder & szFile
                        ' Only files that exist are sent, and each file is sent once even if
                        ' several entries point to it.
                        If IO.File.Exists(szFile) AndAlso Not arrFiles.Contains(szFile) Then arrFiles.Add(szFile)
                    End If
                Next
            Next
        End Using
        SetPrompt(cUsrTxt.Txt("Sending Fonts"))
        Using objImport As cEPOSDataImportRequests = NewDataImportRequests()
            ' If no file was found, nothing is sent and the job still returns True.
            For Each szFile As String In arrFiles
                ' A Nothing reply counts as failure and stops the loop, so any remaining files are
                ' not sent.
                If objImport.AddFont(IO.Path.GetFileName(szFile), IO.File.ReadAllBytes(szFile), False) Is Nothing Then
                    ShowError(cUsrTxt.Txt("Fonts"), objImport.LastException)
                    Return False
                End If
            Next
        End Using
        Return True
    End Function

    Private Function DoDrinksExchange() As Boolean
        Dim p As cDrinksExParams = m_objDrinksExParams
        SetPrompt(cUsrTxt.Txt("Sending To Drinks Exchange"))
        Dim objDrinks As New cDrinksExchange(gblOptions.szAppPath, p.m_szURL, p.m_iTimeOut, p.m_szToken, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szVersionString)
        ' Only the price level comes from the parameters at this step; the URL, timeout and token
        ' were set when the object was built.
        Dim objResult As cDrinksExchange.cResult = objDrinks.SendPlus(p.m_iPriceLevel)
        If objResult.m_bError Then ShowError("Drinks Exchange", objResult.m_szError)
        Return Not objResult.m_bError
    End Function

#End Region

End Class
