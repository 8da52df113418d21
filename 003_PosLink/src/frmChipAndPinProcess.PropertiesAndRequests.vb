' The chip-and-pin popup's public face: properties a caller sets before a run or reads after it,
' and requests that drive the card terminal. SendOffLineTransactions, SendLogout and EndOfDay do
' this without showing the form, by setting m_eMainMode and calling HandleEFT. ReprintEFTReceipt
' sets the same kind of state and then shows the form modally. Every request shares the form's
' fields, such as m_eMainMode, m_objDevice, m_objResult and m_objEFTInfoRecord, so one request's
' state stays until the next overwrites it. The Safe* helpers can be called from worker threads:
' each sends itself to the form's thread through Invoke, then resets the layout and rebuilds the
' keypad. CloseForm, CloseDevices and CloseThreads end the form's links to the terminal.
Partial Public Class frmChipAndPinProcess
    Inherits frmPopupBase

#Region "Attributes"


#End Region

#Region "Properties"

    Public Property UnattendedMode() As Boolean
        Get
            Return m_bUnattendedMode
        End Get
        Set(ByVal value As Boolean)
            m_bUnattendedMode = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only from outside, so only code inside the class sets m_bCustomerReceiptPrinted;
    ''' callers read it once a run has finished.
    ''' </summary>
    Public ReadOnly Property CustomerReceiptPrinted() As Boolean
        Get
            Return m_bCustomerReceiptPrinted
        End Get
    End Property

    Public ReadOnly Property MerchantReceiptPrinted() As Boolean
        Get
            Return m_bMerchantReceiptPrinted
        End Get
    End Property
    Public Property LogoffAfterSale() As Boolean
        Get
            Return m_bLogoffAfterSale
        End Get
        Set(ByVal value As Boolean)
            m_bLogoffAfterSale = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the chip and pin result
    ''' </summary>
    Public ReadOnly Property Result() As cChipPinResult
        Get
            ' Returns the field itself, so the caller sees whatever object the last request left
            ' there. After EndOfDay that is the result of the last device handled, not a summary
            ' of all of them.
            Return m_objResult
        End Get
    End Property

    Public Property PaySenseReport() As ePaySenseReports
        Get
            Return m_ePaySenseReports
        End Get
        Set(ByVal value As ePaySenseReports)
            m_ePaySenseReports = value
        End Set
    End Property

    ''' <summary>
    ''' The Verifone Point report DoReport is asked for in report mode.
    ''' </summary>
    Public Property VerifonePointReport() As EposDatabase.FunctionFlags.cVerifonePointReport.eReport
        Get
            Return m_eVerifonePointReport
        End Get
        Set(ByVal value As EposDatabase.FunctionFlags.cVerifonePointReport.eReport)
            m_eVerifonePointReport = value
        End Set
    End Property
#End Region

#Region "Requests Made Without Showing The Form"

    ''' <summary>
    ''' Sends the device's stored offline transactions, without showing the form; the outcome is in
    ''' Result.
    ''' </summary>
    Public Sub SendOffLineTransactions()
        ' HandleEFT takes no arguments, so the mode field is how it learns which request to run;
        ' it must be set first.
        m_eMainMode = cChipAndPin.enumChipPinMode.eSendOffLineTransactions
        HandleEFT()
    End Sub

    ''' <summary>
    ''' Logs the device off, without showing the form; the outcome is in Result.
    ''' </summary>
    Public Sub SendLogout()
        ' Unlike EndOfDay, no new cChipPinResult is created here before HandleEFT runs.
        m_eMainMode = cChipAndPin.enumChipPinMode.eLogout
        HandleEFT()
    End Sub

    ''' <summary>
    ''' Asks the Ocius terminal for its details (REQINFO). A failure leaves its text in the record's
    ''' TransactionError.
    ''' </summary>
    Public Function GetEFTInfo() As cOciusEFTRecord
        ' The mode is recorded even though this path talks to the terminal directly through
        ' CommideaRequest rather than HandleEFT.
        m_eMainMode = cChipAndPin.enumChipPinMode.eGetEFTInfo
        ' With no device chosen, nothing is sent and the record is returned as it already was,
        ' with no error text added.
        If m_objDevice IsNot Nothing Then
            ' The second argument is True only when the device's system is eOciusHosted; the third
            ' is always passed as True.
            Dim objReply As TCP_REPLY_STRUCT = CommideaRequest(eOciusOperation.eRequestInfo, m_objDevice.m_eEftSystem = cEFTDevices.eEFTSystem.eOciusHosted, True)
            If objReply.eErrorCode = eTCPErrorCodes.eNOERROR Then
                ' On success the reply data is parsed into the form's own record.
                m_objEFTInfoRecord.DecodeReply(objReply.Data)
            Else
                ' On failure the reply's own text becomes the error; when the reply carries no
                ' text, a translated default is used instead.
                m_objEFTInfoRecord.TransactionError = If(String.IsNullOrEmpty(objReply.Data), cUsrTxt.Txt("Failed To Get Device Details"), objReply.Data)
            End If
        End If
        Return m_objEFTInfoRecord
    End Function

    ''' <summary>
    ''' The card terminals' end of day for dtBusDate: each device that runs through the EFTConnect
    ''' bridge is sent its end of day in turn, each with a result of its own.
    ''' </summary>
    Public Sub EndOfDay(ByVal dtBusDate As Date)
        ' A new cEFTDevices is built only to list the devices; a Nothing list skips the end of day
        ' entirely.
        Dim arrDevices As ArrayList = New cEFTDevices().GetAllDevices()
        If arrDevices Is Nothing Then Exit Sub
        For Each objDevice As cEFTDeviceRec In arrDevices
            ' Null entries in the list are passed over.
            If objDevice IsNot Nothing Then
                Select Case objDevice.m_eEftSystem
                    ' Only these four systems get an end of day. Any other system, eOciusHosted
                    ' for example, is skipped without a log line.
                    Case cEFTDevices.eEFTSystem.eGuardian, cEFTDevices.eEFTSystem.eIsGate, cEFTDevices.eEFTSystem.eVerifoneEngage, cEFTDevices.eEFTSystem.eVerifoneEngageHosted
                        ' The device and its EFT type are stored on the form before SetLogId and
                        ' HandleEFT run, because those calls work from the form's fields rather
                        ' than from arguments.
                        m_objDevice = objDevice
                        m_eEFTType = objDevice.m_eEftSystem
                        SetLogId()
                        m_eMainMode = cChipAndPin.enumChipPinMode.eEndOfDay
                        m_dtBusDate = dtBusDate
                        ' A new result for each device means the log line below reports only this
                        ' device's outcome, not text left over from the one before.
                        m_objResult = New cChipPinResult
                        HandleEFT()
                        ' This log line is the only per-device record kept. When the loop ends,
                        ' m_objDevice and m_objResult belong to the last device handled.
                        cLog.Log(m_szAppPath, m_eLogID, "EndOfDay " & objDevice.Description & ": " & m_objResult.ErrorText)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports the WorldPay configuration EasyVTerminal keeps on the root drive, one line an
    ''' instance, in szText. False when there is none.
    ''' </summary>
    Public Function Config(ByVal eEftSystem As cEFTDevices.eEFTSystem, ByRef szText As String) As Boolean
        ' GetRootDrive supplies just the drive letter, for example "C".
        Dim objConfig As cChipAndPin.cWorldPayConfig = cChipAndPin.GetWorldPayConfig(GetRootDrive())
        ' With no instances, the text still names the folder that was looked in, so the operator
        ' can see where the configuration was expected.
        If objConfig.m_arrInstances.Count = 0 Then
            szText = cUsrTxt.Txt("No Configuration Found") & " " & objConfig.m_szYesEFTFolder
            Return False
        End If
        ' eEftSystem is used only as the heading. Example: two instances give three lines, such as
        ' "Instance 1: Port 8000, Status 8001, Receipt 8002, Hosted". The labels go through
        ' cUsrTxt.Txt, so they may be translated.
        szText = eEftSystem.ToString() & " " & objConfig.m_szYesEFTFolder
        For Each objRec As cChipAndPin.cWorldPayConfig.cWorldPaySettingsRec In objConfig.m_arrInstances.Values
            szText &= vbCrLf & cUsrTxt.Txt("Instance") & " " & objRec.m_iInstanceNo & ": " & cUsrTxt.Txt("Port") & " " & objRec.m_lTransPort &
                      ", " & cUsrTxt.Txt("Status") & " " & objRec.m_lStatusPort & ", " & cUsrTxt.Txt("Receipt") & " " & objRec.m_lReceiptPort &
                      If(objRec.m_bHosted, ", " & cUsrTxt.Txt("Hosted"), String.Empty)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Shows the form over objBase while the terminal reprints its last customer or merchant
    ''' receipt.
    ''' </summary>
    Public Function ReprintEFTReceipt(ByVal objBase As Form, ByVal ePrintType As ReceiptType) As ReprintEFTReceiptResult
        Dim objRet As New ReprintEFTReceiptResult
        ' The mode and report number are set before ShowDialog, as they are the only inputs the
        ' dialog gets for this request.
        m_eMainMode = cChipAndPin.enumChipPinMode.eReprintEFTReceipt
        If ePrintType = ReceiptType.MERCHANT Then
            m_eReportNo = FunctionFlags.cOciusReport.eOciusReports.eMerchantEFTReceiptCopy
        Else
            m_eReportNo = FunctionFlags.cOciusReport.eOciusReports.eCustomerEFTReceiptCopy
        End If
        AutoCloseTimeOut = 0
        ShowDialog(objBase)
        ' Only eError counts as a failure; any other error code leaves m_bError at its default of
        ' False.
        If m_objResult.m_eErrorCode = cChipPinResult.eErrorCode.eError Then
            objRet.m_bError = True
            objRet.m_szError = m_objResult.ErrorText
        End If
        Return objRet
    End Function
#End Region

#Region "Support Delegates and functions"
    ''' <summary>
    ''' On a worker thread, Invoke sends the call to the form's thread with the same arguments and
    ''' blocks until it has run. An exception from Invoke is logged, not raised, so the worker
    ''' carries on.
    ''' </summary>
    Private Sub SafeUpdateLabel(ByVal szTitle As String, ByVal szText As String)
        If Me.InvokeRequired Then
            If szText Is Nothing Then
                szText = String.Empty
            End If
            If szTitle.Length = 0 And szText.Length = 0 Then
            End If
            Dim objUpdateLabel As DelegateUpdateLabel = AddressOf SafeUpdateLabel
            Try
                Me.Invoke(objUpdateLabel, New Object() {szTitle, szText})
            Catch ex As Exception
                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In SafeUpdateLabel EX: " & ex.Message, EposDatabase.cLog.SeverityLevel.seError)
                ' blow any errors with this
            End Try

        Else
            ' The size and location go back to their initial values first, so a form resized for
            ' buttons returns to its first layout before new text appears.
            Size = m_objInitSize
            Location = m_objInitLocation
            ' A Nothing text becomes an empty string, so the log line and Prompt always get a
            ' string.
            If szText Is Nothing Then
                szText = String.Empty
            End If
            If szTitle.Length = 0 And szText.Length = 0 Then
            End If
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In SafeUpdateLabel Title: " & szTitle & " Text: " & szText & " Size: " & m_objInitSize.Width & " x " & m_objInitSize.Height & " Loc: " & m_objInitLocation.X & " x " & m_objInitLocation.Y)
            Title = szTitle
            Prompt = szText
        End If
    End Sub
    ''' <summary>
    ''' Clears the title and prompt and puts the form back at its initial size and place, switching
    ''' to the form's thread the same way SafeUpdateLabel does.
    ''' </summary>
    Private Sub SafeSetOrigLocation()
        If Me.InvokeRequired Then
            Dim objSetOrigLocation As DelegateSetOrigLocation = AddressOf SafeSetOrigLocation
            Try
                Me.Invoke(objSetOrigLocation)
            Catch ex As Exception
                EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In SafeSetOrigLocation EX: " & ex.Message, EposDatabase.cLog.SeverityLevel.seError)
                ' blow any errors with this
            End Try

        Else

            Title = ""
            Prompt = ""
            Size = m_objInitSize
            Location = m_objInitLocation
        End If
    End Sub

    Public Overrides Sub CloseForm(ByVal objResult As DialogResult)
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "CloseForm Start")
        ' Devices are released before the base class closes the form, while the form can still
        ' take an Invoke.
        CloseDevices()
        MyBase.CloseForm(objResult)
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "CloseForm End")
    End Sub

    ''' <summary>
    ''' Clears only m_objButtonReplyStatus; the connections themselves are ended by CloseThreads. An
    ''' Invoke failure here is swallowed without a log entry.
    ''' </summary>
    Private Sub CloseDevices()
        EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In CloseDevices")

        If Me.InvokeRequired Then
            Dim objSetOrigLocation As DelegateCloseDevices = AddressOf CloseDevices
            Try
                Me.Invoke(objSetOrigLocation)
            Catch ex As Exception

                ' blow any errors with this
            End Try

        Else
            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "In CloseDevices Proc")

            m_objButtonReplyStatus = Nothing

            EposDatabase.cLog.Log(m_szAppPath, m_eLogID, "Out CloseDevices Proc")

        End If

    End Sub

    ''' <summary>
    ''' Ends the form's links to the terminal: the Ocius, WorldPay and Sagem connections and their
    ''' watchers, the PayScence and EFTConnect listeners, the Verifone Point polling, the Adyen
    ''' notifications, the eService link and the serial port. Safe to call more than once.
    ''' </summary>
    Private Sub CloseThreads()
        cLog.Log(m_szAppPath, m_eLogID, "In CloseThreads")
        m_bMonitorStatusRunning = False
        ' The six connection fields go into one array so a single loop can skip those that are
        ' Nothing; they are disconnected in array order.
        For Each objTCP As cTCP In New cTCP() {m_objOciusStatus, m_objOciusTransaction, m_objOciusLogon, m_objWorldPayStatus, m_objWorldPayPrinter, m_objSagemTransaction}
            If objTCP IsNot Nothing Then objTCP.Disconnect()
        Next
        If m_objPayScencePrintServer IsNot Nothing Then m_objPayScencePrintServer.StopServer()
        If m_objEFTConnectv3TransactionStatus IsNot Nothing Then m_objEFTConnectv3TransactionStatus.StopServer()
        If m_objEFTConnectv3Transaction IsNot Nothing Then m_objEFTConnectv3Transaction.Close()
        If m_objPayScenceSocket IsNot Nothing Then m_objPayScenceSocket.Close()
        ' The Verifone Point objects are kept, and only their polling is stopped.
        If m_objVerifonePoint IsNot Nothing Then m_objVerifonePoint.Polling = False
        If m_objVerifonePointSecond IsNot Nothing Then m_objVerifonePointSecond.Polling = False
        ' Adyen's fields are the only ones this method sets to Nothing.
        CloseAdyen()
        If m_objeServiceTransaction IsNot Nothing Then m_objeServiceTransaction.Close()
        CloseSerialPort()
    End Sub

    ''' <summary>
    ''' Closes the serial port a request opened; the port object is kept for the next request.
    ''' </summary>
    Private Sub CloseSerialPort()
        ' Without the IsSerialPortOpen check, Close could be called on a port that was never
        ' opened. A failure to close is only logged at debug level, so teardown goes on.
        If IsSerialPortOpen Then
            Try
                m_objPort.Close()
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogID, "In CloseSerialPort EX: " & ex.Message, cLog.SeverityLevel.eDebug)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Drops the Adyen request and closes its notification socket, so a new transaction starts
    ''' with new ones.
    ''' </summary>
    Private Sub CloseAdyen()
        If m_objAdyenNotifications IsNot Nothing Then
            m_objAdyenNotifications.Close()
            m_objAdyenNotifications = Nothing
        End If
        m_objAdyenRequest = Nothing
    End Sub

    ''' <summary>
    ''' The letter of the drive the till runs from, without its colon ("C" for C:\PosLink\), as
    ''' the EFT applications' folders (C:\YESEFT) are looked for there.
    ''' </summary>
    Private Function GetRootDrive() As String
        ' GetPathRoot turns "C:\PosLink\" into "C:\", and the first character gives "C". A path
        ' with no root, such as a relative one, falls back to "C".
        Dim szRoot As String = IO.Path.GetPathRoot(m_szAppPath)
        If String.IsNullOrEmpty(szRoot) Then Return "C"
        Return szRoot.Substring(0, 1)
    End Function

    ''' <summary>
    ''' Builds a one-by-one grid holding a single Cancel button. Keypad size and position are
    ''' restored first, and m_objButtonReplyStatus is cleared so no earlier reply stays set. Invoke
    ''' errors are swallowed silently.
    ''' </summary>
    Private Sub SafeShowCancelButton()
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShowCancelButton = AddressOf SafeShowCancelButton
            Try

                Me.Invoke(objSafeShowButton)
            Catch ex As Exception

            End Try

        Else
            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1
            m_objButtonReplyStatus = Nothing

            ButtonText(1, EposDatabase.cUsrTxt.Txt("Cancel"), eEnumButtonAction.eCancel)
            SafeSetKeyPadVisible(True)

        End If
    End Sub

    ''' <summary>
    ''' Same single-button layout as SafeShowCancelButton, but with the caller's text and action.
    ''' </summary>
    Private Sub SafeShowButton(ByVal szText As String, ByVal eActionType As eEnumButtonAction)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateSafeShowButton = AddressOf SafeShowButton
            Try
                Me.Invoke(objSafeShowButton, New Object() {szText, eActionType})
            Catch ex As Exception

            End Try

        Else
            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 1
            m_objButtonReplyStatus = Nothing

            ButtonText(1, szText, eActionType)
            SafeSetKeyPadVisible(True)

        End If
    End Sub

    ''' <summary>
    ''' Builds a one-row, two-column grid. Retry and Abort both use the eService button action, so
    ''' the button type passed to ButtonText is what tells them apart.
    ''' </summary>
    Private Sub SafeShowRetryAbortButtons(ByVal iTimeOut As Integer)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShowRetryAbortButtons = AddressOf SafeShowRetryAbortButtons
            Try
                Me.Invoke(objSafeShowButton, New Object() {iTimeOut})
            Catch ex As Exception

            End Try

        Else
            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 2
            m_objButtonReplyStatus = Nothing

            ButtonText(1, EposDatabase.cUsrTxt.Txt("Retry"), eEnumButtonAction.eeServiceButton, ceServiceEFT.eNumButtonType.eRetry)
            ButtonText(2, EposDatabase.cUsrTxt.Txt("Abort"), eEnumButtonAction.eeServiceButton, ceServiceEFT.eNumButtonType.eAbort)
            SafeSetKeyPadVisible(True)

        End If

    End Sub
    ''' <summary>
    ''' The Yes and No buttons carry the eService print-receipt types. The prompt follows the
    ''' receipt type: customer, merchant, or a general EFT prompt for any other value.
    ''' </summary>
    Private Sub SafeShoweServiceAskPrintErrorButtons(ByVal e As ceServiceEFT.EftPrintArgs)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShoweServiceAskPrintErrorButtons = AddressOf SafeShoweServiceAskPrintErrorButtons
            Try
                Me.Invoke(objSafeShowButton, New Object() {e})
            Catch ex As Exception

            End Try

        Else
            ' The display label is hidden and emptied so only the title, prompt and buttons show.
            lblDisplay.Visible = False
            lblDisplay.Text = String.Empty
            Size = m_objInitSize
            Location = m_objInitLocation
            Title = "Print EFT Receipt"

            Select Case e.ReceiptType
                Case ceServiceEFT.EndTransactionArgs.eReceiptType.eCustomer
                    Prompt = "Print Customer Receipt"
                Case ceServiceEFT.EndTransactionArgs.eReceiptType.eMerchant
                    Prompt = "Print Merchant Receipt"
                Case Else
                    Prompt = "Print EFT Receipt"
            End Select

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.ResetText()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 2

            ButtonText(1, EposDatabase.cUsrTxt.Txt("Yes"), eEnumButtonAction.eeServiceButton, ceServiceEFT.eNumButtonType.eeServicePrintReceiptYes)
            ButtonText(2, EposDatabase.cUsrTxt.Txt("No"), eEnumButtonAction.eeServiceButton, ceServiceEFT.eNumButtonType.eeServicePrintReceiptNo)

            SafeSetKeyPadVisible(True)
        End If
    End Sub

    ''' <summary>
    ''' The document is stored in m_objPrintDoc before the Retry, Cancel and Preview buttons appear.
    ''' The grid gets a third column only when gblOptions.bBeta is set.
    ''' </summary>
    Private Sub SafeShoweServicePrintErrorButtons(ByVal objDoc As cPrintDocument, ByVal e As ceServiceEFT.EftPrintArgs, ByVal szError As String)
        If Me.InvokeRequired Then
            Dim objSafeShowButton As DelegateShoweServicePrintErrorButtons = AddressOf SafeShoweServicePrintErrorButtons
            Try
                Me.Invoke(objSafeShowButton, New Object() {objDoc, e, szError})
            Catch ex As Exception

            End Try

        Else
            m_objPrintDoc = objDoc
            lblDisplay.Visible = False
            lblDisplay.Text = String.Empty
            Size = m_objInitSize
            Location = m_objInitLocation
            Title = "Print Error"
            ' The caller's error text becomes the prompt unchanged.
            Prompt = szError

            KeyPadControl1.Size = m_objInitKeypadSize
            KeyPadControl1.Location = m_objInitKeypadLocation

            KeyPadControl1.ResetButtons()
            KeyPadControl1.ResetText()
            KeyPadControl1.Rows = 1
            KeyPadControl1.Cols = 2
            If gblOptions.bBeta Then
                KeyPadControl1.Cols = 3
            End If
            ButtonText(1, EposDatabase.cUsrTxt.Txt("Retry"), eEnumButtonAction.eeServiceButton, ceServiceEFT.eNumButtonType.eRetryPrint)
            ButtonText(2, EposDatabase.cUsrTxt.Txt("Cancel"), eEnumButtonAction.eeServiceButton, ceServiceEFT.eNumButtonType.eServiceEndPrintReceipt)
            ButtonText(3, EposDatabase.cUsrTxt.Txt("Preview"), eEnumButtonAction.eeServiceButton, ceServiceEFT.eNumButtonType.ePreviewPrint)
            SafeSetKeyPadVisible(True)
        End If
    End Sub
#End Region

End Class
