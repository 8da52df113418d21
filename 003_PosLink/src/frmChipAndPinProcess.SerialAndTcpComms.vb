' Runs a chip-and-pin payment popup and the low-level comms it uses to talk to a payment terminal
' over a serial port or a TCP socket. The constructor copies the transaction, device, clerk and
' till settings into fields, resolves the currency, and styles the keypad before the form is
' shown. The serial helpers poll m_objPort one character at a time against deadlines that restart
' whenever a character arrives. When m_objSagemTransaction is set, WriteData and LogonSendAndReply
' go through it instead of the port. SendTCPDataWaitForCRLF writes to a socket and then, depending
' on the device's EFT system, waits either for a CR/LF-terminated reply or for a single byte of
' value 6. Several routines clear m_bCancelPressed on entry, and their read loops stop early when
' it becomes True.
Imports System.Threading
Imports System.Text
Imports System.ServiceProcess
Imports System.Windows.Forms
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Drawing
Imports EposDatabase
Imports PayScenceApi
Imports System.Net.Sockets
Imports HoneywellDriver
Imports System.IO.Ports

Partial Public Class frmChipAndPinProcess
    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' Stores every argument in a field for later use; objReportView is passed ByRef but is only
    ''' stored here, never reassigned. Fields whose source argument is Nothing keep their prior
    ''' values.
    ''' </summary>
    Public Sub New(ByVal szAppPath As String, ByVal dAmountToProcess As Double, ByVal bRefund As Boolean, ByVal objTransaction As cTransaction, ByVal eMainMode As cChipAndPin.enumChipPinMode, ByVal eReportNo As FunctionFlags.cOciusReport.eOciusReports, ByRef objReportView As CustomControl.ReportView, ByVal objDevice As cEFTDeviceRec, ByVal bCNP As Boolean, ByVal iThisEcrNo As Integer, ByVal objMediaRec As cMediaRec, szCurrencySymbol As String, ByVal objGotCardDetails As cCreditCardDetails, ByVal bKioskMode As Boolean, ByVal objClerkRec As cClerkRec, ByVal objThisEcr As cECRRec, ByVal bSuppressEFTCharitableDonation As Boolean, ByVal bSuppressEFTGratuity As Boolean, ByVal dtBusDate As Date, ByVal szLocation As String, objiLinkServer As cBillManager, ByVal objEngine As cEposEngine)
        MyBase.new()

        InitializeComponent()

        btnCancel.SetCancelImage()
        m_objiLinkServer = objiLinkServer
        
        m_objJournalFontColour = cGlobalOptions.GetOption.JournalTextColour

        m_objReportView = objReportView
        m_dAmountToProcess = dAmountToProcess
        m_objTransaction = objTransaction
        m_bIsRefund = bRefund
        m_eMainMode = eMainMode

        ' The cash media number is only taken when a till record is supplied; otherwise
        ' m_iEftCashMediaNo is left unchanged.
        If objThisEcr IsNot Nothing Then m_iEftCashMediaNo = objThisEcr.BillManagerCashMediaNo

        m_eReportNo = eReportNo
        m_objDevice = objDevice
        m_iThisEcrNo = iThisEcrNo
        m_dtBusDate = dtBusDate
        m_szLocation = szLocation
        m_objGotCardDetails = objGotCardDetails
        m_bCNP = bCNP
        m_bKioskMode = bKioskMode
        m_objClerk = objClerkRec
        m_objEcr = objThisEcr
        m_bSuppressEFTCharitableDonation = bSuppressEFTCharitableDonation
        m_bSuppressEFTGratuity = bSuppressEFTGratuity
        m_szAppPath = szAppPath
        m_objEngine = objEngine
        m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBeep)

        m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme

        If objMediaRec IsNot Nothing Then m_lMediaNo = objMediaRec.m_lMediaNo

        If m_objTransaction IsNot Nothing Then
            ' Only the add-on part of the transaction's tax total is kept; with no transaction, or
            ' no tax rates, m_dTax is not set here.
            Dim objTaxRates As cTaxRatesRec = m_objTransaction.TaxTotal(False)
            If objTaxRates IsNot Nothing Then m_dTax = objTaxRates.TotalAddOnTax
        End If

        If m_objDevice IsNot Nothing Then m_eEFTType = m_objDevice.m_eEftSystem

        ' SetLogId runs only when the device reports an EFT system other than EFTNone; with no
        ' device, m_eEFTType keeps its prior value.
        If m_eEFTType <> cEFTDevices.eEFTSystem.EFTNone Then SetLogId()

        m_szCurrencySymbol = szCurrencySymbol

        Dim objGlobalSettings As New cGlobalSettings
        ' The base currency from global settings is the default; the media record below can
        ' override both the symbol and the currency code.
        m_objCurrencyRec = objGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.Currency)
        m_szCurrencyCode = m_objCurrencyRec.BaseCurrency

        If objMediaRec IsNot Nothing Then
            ' A media symbol replaces the passed-in symbol only when it is non-empty, so an empty
            ' media symbol keeps the caller's value.
            If objMediaRec.CurrencySymbol.Length > 0 Then m_szCurrencySymbol = objMediaRec.CurrencySymbol
            If objMediaRec.OtherCurrency = True Then m_szCurrencyCode = objMediaRec.OtherCurrencyType
        End If

        Dim objCurrency As New cCurrency
        ' The currency object is looked up after any media override, so it matches the media's
        ' currency rather than always the base one.
        m_objCurrencyObject = objCurrency.GetCurrencyObject(m_szCurrencyCode)

        ' The keypad is set to a one-by-one grid and hidden further down.
        KeyPadControl1.Rows = 1
        KeyPadControl1.Cols = 1

        ' Captures the form's starting size and position.
        m_objInitSize = Me.Size
        m_objInitLocation = Me.Location

        m_Colour1 = cGlobalOptions.GetOption.m_BackGround1
        m_Colour2 = cGlobalOptions.GetOption.m_BackGround2
        m_ButtonColour = cGlobalOptions.GetOption.m_ButtonColour

        AutoCloseTimeOut = 0

        ' The till's own button theme is used only when its AppSpecificTheme flag is set;
        ' otherwise, or when there is no till record, the global default theme applies.
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.AppSpecificTheme) = True Then
                KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
        Else
            KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyPadControl1.FontSize = GetDefaultFontSize()

        KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
        If gblOptions.cThisECR IsNot Nothing Then
            KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBeep)
        End If
        ' The keypad and the list view both start hidden.
        SafeSetKeyPadVisible(False)

        Me.RoundedListview1.Visible = False

    End Sub

    ''' <summary>
    ''' Returns False both when no port exists and when reading IsOpen throws, so callers treat a
    ''' faulted port as closed. Every serial helper checks this before reading and again inside its
    ''' loop, so a port closed mid-read ends the wait.
    ''' </summary>
    Private ReadOnly Property IsSerialPortOpen() As Boolean
        Get
            Dim bOpen As Boolean = False
            If m_objPort IsNot Nothing Then
                Try
                    bOpen = m_objPort.IsOpen
                Catch ex As Exception
                    bOpen = False
                End Try
            End If

            Return bOpen

        End Get
    End Property

    ''' <summary>
    ''' Waits for one character with no overall deadline. iTimeOutSeconds only controls when the
    ''' Cancel button appears; the loop ends only on a successful read, on cancel, or when the port
    ''' closes. The returned array always has exactly one element.
    ''' </summary>
    Private Function GetByteShowButton(ByVal iTimeOutSeconds As Integer) As Char()

        Dim objBuffer As Char() = Nothing

        m_bCancelPressed = False
        Dim bCancelShown As Boolean = False
        Dim dtTimeOut As Date = Now.AddSeconds(iTimeOutSeconds)
        Dim iReadBytes As Integer = 0

        If Me.IsSerialPortOpen = True Then

            ' Read exceptions, such as a serial read timeout, are treated as no data, and polling
            ' simply continues.
            Do Until m_bCancelPressed = True

                If Me.IsSerialPortOpen = False Then
                    objBuffer = New Char(0) {}
                    Return objBuffer
                End If

                'Display Cancel Button once the timeout has passed
                If bCancelShown = False AndAlso Now > dtTimeOut Then
                    Me.SafeShowCancelButton()
                    bCancelShown = True
                End If

                ' A fresh one-element buffer on each pass, so a failed read cannot leave the
                ' previous character in place.
                objBuffer = New Char(0) {}

                Try
                    iReadBytes = m_objPort.Read(objBuffer, 0, 1)
                Catch ex As Exception
                    iReadBytes = -1
                End Try

                If iReadBytes > 0 Then Exit Do

            Loop

        End If

        If objBuffer Is Nothing Then objBuffer = New Char(0) {}

        Return objBuffer

    End Function

    ''' <summary>
    ''' Collects characters up to and including szWaitForChar. The deadline restarts after each
    ''' other character, so it measures silence, not total time; with a 5-second timeout and a
    ''' character every 2 seconds it never expires. If nothing arrives, or the port closes mid-read,
    ''' a one-element array is returned and anything already gathered is dropped.
    ''' </summary>
    Private Function GetBytes(ByVal szWaitForChar As Char, ByVal iTimeOutSeconds As Integer) As Char()

        Dim objBuffer As Char() = Nothing
        Dim objTempBuffer As Char() = Nothing

        Dim dtTimeOut As Date = Now.AddSeconds(iTimeOutSeconds)

        If Me.IsSerialPortOpen = True Then

            'Do until end char or time out
            Do Until Now >= dtTimeOut

                If Me.IsSerialPortOpen = False Then
                    objBuffer = New Char(0) {}
                    Return objBuffer
                End If

                Dim iReadBytes As Integer = 0

                objTempBuffer = New Char(0) {}

                Try
                    iReadBytes = m_objPort.Read(objTempBuffer, 0, 1)
                Catch ex As Exception
                    iReadBytes = -1
                End Try

                If iReadBytes > 0 Then

                    Dim x As Integer
                    ' The array grows by one slot per character, so n characters mean n
                    ' reallocations.
                    If objBuffer Is Nothing Then
                        x = 0
                        ReDim objBuffer(0)
                    Else
                        x = objBuffer.Length
                        ReDim Preserve objBuffer(x)
                    End If

                    objBuffer(x) = objTempBuffer(0)

                    If objTempBuffer(0) = szWaitForChar Then
                        Exit Do

                    Else
                        'valid data so extend timeout
                        dtTimeOut = Now.AddSeconds(iTimeOutSeconds)
                    End If

                End If

            Loop

        End If

        If objBuffer Is Nothing Then objBuffer = New Char(0) {}

        Return objBuffer

    End Function

    ''' <summary>
    ''' Compares the XOR checksum of szData with the supplied character.
    ''' </summary>
    Private Function ValidChecksum(ByVal szData As String, ByVal chChar As Char) As Boolean

        If CalcChecksum(szData) = chChar Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' XORs the character codes of szData; for example, "AB" gives 65 Xor 66 = 3, so Chr(3) is
    ''' returned. Mid is 1-based, which is why p runs from 1 to Length. An empty string leaves iAsc
    ''' at 0.
    ''' </summary>
    Private Function CalcChecksum(ByVal szData As String) As Char

        Dim iAsc As Integer
        For p As Integer = 1 To szData.Length
            Dim iCurrentAsc As Integer = Asc(CChar(Mid(szData, p, 1)))
            iAsc = iAsc Xor iCurrentAsc
        Next p

        Return Chr(iAsc)

    End Function

    ''' <summary>
    ''' Makes up to three attempts (j = 0, 1, 2) to send a logon string and get chWaitFor as the
    ''' first character back. Only one character is read per attempt, so any other first character
    ''' counts as a failure and triggers a retry.
    ''' </summary>
    Private Function LogonSendAndReply(ByVal szStringToSend As String, ByVal chWaitFor As Char) As Boolean

        For j As Integer = 0 To 2

            ' On the serial path both buffers are discarded before each attempt, so stale bytes
            ' from an earlier exchange are not mistaken for the reply.
            If m_objSagemTransaction Is Nothing AndAlso Me.IsSerialPortOpen = True Then

                'clear any previous
                m_objPort.DiscardOutBuffer()
                m_objPort.DiscardInBuffer()

            End If

            If j = 0 Then
                Me.SafeUpdateLabel("", cUsrTxt.Txt("Logging OnTo Terminal"))
            Else
                ' From the second try on, the label adds the attempt number, showing "Attempt 2"
                ' and then "Attempt 3".
                Me.SafeUpdateLabel("", cUsrTxt.Txt("Logging OnTo Terminal") + vbNewLine + cUsrTxt.Txt("Attempt") + " " + CStr(j + 1))
            End If

            Dim bWriteOk As Boolean = True

            Try
                bWriteOk = WriteData(szStringToSend)
            Catch ex As Exception
                bWriteOk = False
            End Try

            If bWriteOk = True Then
                Dim objBuffer() As Char = New Char(0) {}
                Dim bGot() As Byte = New Byte(0) {}
                If m_objSagemTransaction Is Nothing Then
                    Try
                        ' A failed read is swallowed and the buffer keeps its default character,
                        ' so the comparison below normally fails and the next attempt starts.
                        m_objPort.Read(objBuffer, 0, 1)
                    Catch ex As Exception

                    End Try
                    If Not objBuffer Is Nothing AndAlso objBuffer(0) = chWaitFor Then Return True
                Else
                    ' Through the transaction object the reply is a byte, so it is compared with
                    ' the character code of chWaitFor.
                    m_objSagemTransaction.Read(bGot, 0, 1)
                    If Not bGot Is Nothing AndAlso bGot(0) = Asc(chWaitFor) Then Return True
                End If

            End If

        Next j

        Return False

    End Function

    ''' <summary>
    ''' Up to three write-then-read-one-character attempts. Unlike LogonSendAndReply, the buffers
    ''' are not discarded first, and the reply is only read from the serial port.
    ''' </summary>
    Private Function SendAndReply(ByVal szStringToSend As String, ByVal chWaitFor As Char) As Boolean

        For j As Integer = 1 To 3
            Dim bWriteOk As Boolean = True

            Try
                bWriteOk = WriteData(szStringToSend)
            Catch ex As Exception
                bWriteOk = False
            End Try

            If bWriteOk = True Then

                ' When the write went through m_objSagemTransaction and there is no port, the loop
                ' stops after that write and False is returned.
                If m_objPort Is Nothing Then Exit For

                Dim objBuffer() As Char = New Char(0) {}

                Try
                    m_objPort.Read(objBuffer, 0, 1)
                Catch ex As Exception

                End Try

                If objBuffer IsNot Nothing AndAlso objBuffer(0) = chWaitFor Then
                    Return True
                End If
            End If

        Next j

        Return False

    End Function

    ''' <summary>
    ''' Builds szData one character at a time until szEndChar arrives, and returns True only in that
    ''' case, with the end character included. szData is cleared first but not on failure, so after
    ''' a timeout or a closed port the caller gets False together with whatever partial text was
    ''' read.
    ''' </summary>
    Private Function ReadString(ByRef szData As String, ByVal iTimeOut As Integer, ByVal szEndChar As Char) As Boolean

        Dim bRead As Boolean = False

        szData = String.Empty

        If Me.IsSerialPortOpen = True Then

            Dim objBuffer As Char() = Nothing
            Dim iReadFullLength As Integer = 0
            Dim dtTimeOut As Date = Now.AddSeconds(iTimeOut)

            Dim iReadBytes As Integer = 0

            objBuffer = New Char(0) {}
            If Me.IsSerialPortOpen = True Then

                'Do until end char or time out
                Do Until Now >= dtTimeOut

                    If Me.IsSerialPortOpen = False Then
                        Return False
                    End If

                    objBuffer = New Char(0) {}

                    Try
                        ' objBuffer has length 1, so each read takes at most one character.
                        iReadBytes = m_objPort.Read(objBuffer, 0, objBuffer.Length)
                    Catch ex As Exception
                        iReadBytes = -1
                    End Try

                    If iReadBytes > 0 Then

                        iReadFullLength = iReadFullLength + iReadBytes

                        szData += objBuffer(0)
                        ' Each character restarts the iTimeOut-second silence deadline.
                        dtTimeOut = Now.AddSeconds(iTimeOut)
                        If objBuffer(0) = szEndChar Then
                            bRead = True
                            Exit Do
                        End If
                    End If

                Loop

            End If

        End If

        Return bRead

    End Function

    ''' <summary>
    ''' Appends each received character's code to arrBuff as a byte until exactly iBytesToRead bytes
    ''' have arrived. arrBuff is not cleared, so bytes are added after any existing contents.
    ''' </summary>
    Private Function ReadData(ByRef arrBuff As Byte(), ByVal iTimeOut As Integer, ByVal iBytesToRead As Integer) As Boolean

        Dim bRead As Boolean = False

        If Me.IsSerialPortOpen = True Then

            Dim objBuffer As Char() = Nothing
            Dim iReadFullLength As Integer = 0
            Dim dtTimeOut As Date = Now.AddSeconds(iTimeOut)

            Dim iReadBytes As Integer = 0

            objBuffer = New Char(0) {}
            If Me.IsSerialPortOpen = True Then

                'Do until end char or time out
                Do Until Now >= dtTimeOut

                    If Me.IsSerialPortOpen = False Then
                        Return False
                    End If

                    objBuffer = New Char(0) {}

                    Try
                        iReadBytes = m_objPort.Read(objBuffer, 0, objBuffer.Length)
                    Catch ex As Exception
                        iReadBytes = -1
                    End Try

                    If iReadBytes > 0 Then

                        iReadFullLength = iReadFullLength + iReadBytes

                        cUtilities.AddByteToArray(CByte(Asc(objBuffer(0))), arrBuff)
                        dtTimeOut = Now.AddSeconds(iTimeOut)

                        ' The count is checked only after it increases, so it is at least 1. An
                        ' iBytesToRead of 0 or less never matches, and the call ends only after a
                        ' silent timeout, returning False.
                        If iReadFullLength = iBytesToRead Then
                            bRead = True
                            Exit Do
                        End If

                    End If

                Loop

            End If

        End If

        Return bRead

    End Function

    ''' <summary>
    ''' Routes the write to m_objSagemTransaction when it exists, using m_eLogID for logging;
    ''' otherwise it writes to the serial port. It returns False when the port is closed or the
    ''' write throws.
    ''' </summary>
    Private Function WriteData(ByVal szData As String) As Boolean

        Dim bWriteOk As Boolean = True

        If m_objSagemTransaction Is Nothing Then
            If Me.IsSerialPortOpen = True Then
                Try
                    m_objPort.Write(szData)
                Catch ex As Exception
                    bWriteOk = False
                End Try
            Else
                bWriteOk = False
            End If
        Else
            bWriteOk = m_objSagemTransaction.SendTCPData(szData, False, m_eLogID)
        End If

        Return bWriteOk

    End Function

    ''' <summary>
    ''' Serial-only overload: it writes szData and then waits for cWaitchar. The 6-second deadline
    ''' restarts after every other character, so a steady stream of other characters keeps it
    ''' waiting.
    ''' </summary>
    Private Function WriteData(ByVal szData As String, ByVal cWaitchar As Char) As Boolean

        Dim bGotIt As Boolean = False

        If Me.IsSerialPortOpen = True Then
            Try
                m_objPort.Write(szData)
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If

        Dim objBuffer As Char() = Nothing
        m_bCancelPressed = False
        Dim dtTimeOut As Date = Now.AddSeconds(6)
        Dim iReadBytes As Integer = 0

        objBuffer = New Char(0) {}
        If Me.IsSerialPortOpen = True Then
            Do Until Now >= dtTimeOut
                If Me.IsSerialPortOpen = False Then
                    Return False
                End If

                objBuffer = New Char(0) {}
                Try
                    iReadBytes = m_objPort.Read(objBuffer, 0, 1)
                Catch ex As Exception
                    iReadBytes = -1
                End Try
                If iReadBytes > 0 Then
                    ' The one-character buffer is turned into a string, so the comparison is
                    ' string to character, which works because VB widens the Char.
                    If New String(objBuffer) = cWaitchar Then
                        bGotIt = True
                        Exit Do
                    Else
                        dtTimeOut = Now.AddSeconds(6)
                    End If
                End If
            Loop
        End If

        Return bGotIt

    End Function

    ''' <summary>
    ''' Writes szData to the socket and, when iTermChar is above 0, waits for a reply. With
    ''' iTermChar of 0 or less, no reply is read and a successful write returns no error. objClient
    ''' is ByRef but is never reassigned here.
    ''' </summary>
    Private Function SendTCPDataWaitForCRLF(ByVal szData As String, ByRef objClient As Socket, _
                                         ByVal eLogType As cLog.eLogType, ByVal iTermChar As Integer) As cTCP.cTCPWaitResult

        Dim bGotReply As Boolean = False
        Dim objTimeOut As New EposComms.cWaitTimer(6)

        Dim objResult As New cTCP.cTCPWaitResult
        objResult.m_szError = String.Empty

        Dim objBuffer As Byte() = cChipAndPin.ConvertStringToByteArray(szData, False)
        Dim bWrote As Boolean = cChipAndPin.WriteTCPData(objClient, objBuffer)

        cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF Data = " + szData + " Written = " + CStr(bWrote))

        If bWrote = True Then

            If iTermChar > 0 Then

                ' A fixed 600 ms pause gives the terminal time to start replying before polling
                ' begins.
                Thread.Sleep(600)

                Dim objReadBuffer As Byte() = Nothing
                ' Clears the shared cancel flag so that a cancel from an earlier exchange does not
                ' end this wait.
                m_bCancelPressed = False
                Dim iReadFullLength As Integer = 0
                Dim iReadBytes As Integer
                objReadBuffer = New Byte(0) {}
                Dim bGotCR As Boolean = False

                objTimeOut.TimeOutSeconds = 6

                ' EFTv3 and eService5 run the same CR/LF loop; every other system waits for a
                ' single byte of value 6.
                Select Case m_objDevice.m_eEftSystem

                    Case cEFTDevices.eEFTSystem.EFTv3
                        'Get Reply
                        Do Until objTimeOut.TimerNowDue = True 'Do until end char, time out, or cancel.

                            ' Available is polled first, so Receive is only called when bytes are
                            ' already waiting. Each received byte restarts the 6-second timer.
                            iReadBytes = cChipAndPin.Available(objClient)

                            If iReadBytes > 0 Then

                                cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF Got " + CStr(iReadBytes) + " Bytes")

                                objReadBuffer = New Byte(0) {}
                                Try
                                    iReadFullLength = objClient.Receive(objReadBuffer, 0, objReadBuffer.Length, SocketFlags.None)
                                Catch ex As Exception
                                    ' A failed Receive gives -1, which is then treated the same as
                                    ' no data.
                                    iReadFullLength = 0 - 1
                                    cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF objClient.Receive Ex: " + ex.Message, cLog.SeverityLevel.Error)
                                End Try
                            Else
                                iReadFullLength = 0
                            End If

                            If iReadFullLength > 0 Then
                                Select Case objReadBuffer(0)
                                    Case 10 'LF
                                        ' Once a CR has been seen, the flag stays set, so any
                                        ' later LF ends the reply even if other bytes came in
                                        ' between. An LF received before any CR is dropped.
                                        If bGotCR = True Then
                                            bGotReply = True
                                            Exit Do
                                        End If
                                    Case 13 'CR
                                        bGotCR = True
                                    Case Else
                                        ' Only bytes other than CR and LF are added to Data; for
                                        ' example, "OK" followed by CR and LF leaves Data as "OK".
                                        ' ASCIIEncoding.Default is the shared Encoding.Default, so
                                        ' it decodes with the system code page rather than strict
                                        ' ASCII.
                                        Dim szCheckData As String = System.Text.ASCIIEncoding.Default.GetString(objReadBuffer, 0, objReadBuffer.Length)
                                        objResult.Data = objResult.Data + szCheckData
                                End Select

                                objTimeOut.TimeOutSeconds = 6
                            End If

                            If m_bCancelPressed = True Then
                                cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF m_bCancelPressed 1")
                                Exit Do
                            End If

                        Loop

                    Case cEFTDevices.eEFTSystem.eService5

                        'Get Reply
                        Do Until objTimeOut.TimerNowDue = True 'Do until end char, time out, or cancel.

                            iReadBytes = cChipAndPin.Available(objClient)

                            If iReadBytes > 0 Then

                                cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF Got " + CStr(iReadBytes) + " Bytes")

                                objReadBuffer = New Byte(0) {}
                                Try
                                    iReadFullLength = objClient.Receive(objReadBuffer, 0, objReadBuffer.Length, SocketFlags.None)
                                Catch ex As Exception
                                    iReadFullLength = 0 - 1
                                    cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF objClient.Receive Ex: " + ex.Message, cLog.SeverityLevel.Error)
                                End Try
                            Else
                                iReadFullLength = 0
                            End If

                            If iReadFullLength > 0 Then
                                Select Case objReadBuffer(0)
                                    Case 10 'LF
                                        If bGotCR = True Then
                                            bGotReply = True
                                            Exit Do
                                        End If
                                    Case 13 'CR
                                        bGotCR = True
                                    Case Else
                                        Dim szCheckData As String = System.Text.ASCIIEncoding.Default.GetString(objReadBuffer, 0, objReadBuffer.Length)
                                        objResult.Data = objResult.Data + szCheckData
                                End Select

                                objTimeOut.TimeOutSeconds = 6
                            End If
                            If m_bCancelPressed = True Then
                                cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF m_bCancelPressed 1")
                                Exit Do
                            End If

                        Loop

                    Case Else
                        'Get Reply
                        Do Until objTimeOut.TimerNowDue = True 'Do until end char, time out, or cancel.

                            iReadBytes = cChipAndPin.Available(objClient)

                            If iReadBytes > 0 Then

                                cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF Got " + CStr(iReadBytes) + " Bytes")

                                objReadBuffer = New Byte(0) {}
                                Try
                                    iReadFullLength = objClient.Receive(objReadBuffer, 0, objReadBuffer.Length, SocketFlags.None)
                                Catch ex As Exception
                                    iReadFullLength = 0 - 1
                                    cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF objClient.Receive Ex: " + ex.Message, cLog.SeverityLevel.Error)
                                End Try
                            Else
                                iReadFullLength = 0
                            End If


                            If iReadFullLength > 0 Then
                                ' Any byte other than 6 is discarded and only restarts the timer.
                                ' A 6 sets Data to that single character and jumps straight to the
                                ' close-down check.
                                If objReadBuffer(0) = 6 Then
                                    bGotReply = True
                                    objResult.Data = Chr(6)
                                    cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF chBuff(0) = 6")
                                    GoTo CloseGracefully
                                Else
                                    objTimeOut.TimeOutSeconds = 6
                                End If
                            End If

                            If m_bCancelPressed = True Then
                                cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF m_bCancelPressed 1")
                                GoTo CloseGracefully
                            End If

                        Loop

' Reached by the jump on a 6 byte or on cancel, and also by falling out of the loop when the timer
' is due; in both the cancel and timeout cases bGotReply is False.
CloseGracefully:
                        If bGotReply = False Then
                            objResult.m_bError = True
                            objResult.m_szError = "Failed To Get Reply"
                            cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF Not bGotReply")
                        Else
                            Dim iCrudeCheckLength As Integer = cChipAndPin.Available(objClient)
                            cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF Crude Check Avail =  " + CStr(iCrudeCheckLength))

                            ' The trailing read runs only when exactly two bytes are waiting.
                            ' Those bytes are added to Data until an LF arrives, so a 6 followed
                            ' by CR and LF gives a Data of three characters.
                            If iCrudeCheckLength = 2 Then       'Check its the CRLF pair..
                                objTimeOut.TimeOutSeconds = 6
                                Do Until objTimeOut.TimerNowDue = True

                                    objReadBuffer = New Byte(0) {}
                                    Try
                                        iReadFullLength = objClient.Receive(objReadBuffer, 0, objReadBuffer.Length, SocketFlags.None)
                                    Catch ex As Exception
                                        iReadFullLength = 0 - 1
                                    End Try


                                    If iReadFullLength > 0 Then
                                        Dim szCheckData As String = System.Text.ASCIIEncoding.Default.GetString(objReadBuffer, 0, objReadBuffer.Length)
                                        objResult.Data = objResult.Data + szCheckData

                                        If objReadBuffer(0) = 10 Then
                                            cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF chBuff(0) = 10 Data = " + szCheckData)
                                            bGotReply = True
                                            Exit Do
                                        Else
                                            objTimeOut.TimeOutSeconds = 6
                                        End If


                                    End If

                                    If m_bCancelPressed = True Then
                                        cLog.Log(m_szAppPath, eLogType, "In SendTCPDataWaitForCRLF m_bCancelPressed 2")
                                        Exit Do
                                    End If

                                Loop


                            End If

                        End If

                End Select

                ' Applies to every branch; for the last branch it may set the same error a second
                ' time.
                If bGotReply = False Then
                    objResult.m_bError = True
                    objResult.m_szError = "Failed To Get Reply"
                End If

            End If

        Else
            ' A failed write skips all reading and reports the write failure instead.
            objResult.m_bError = True
            objResult.m_szError = "Failed To Write Data"
        End If

        ' Logs the outcome. The caller reads the result from m_bError and m_szError, and the reply
        ' from Data.
        If objResult.m_bError = False Then
            cLog.Log(m_szAppPath, eLogType, "Out SendTCPDataWaitForCRLF NO Error")
        Else
            cLog.Log(m_szAppPath, eLogType, "Out SendTCPDataWaitForCRLF Error Desc: " + objResult.m_szError)
        End If

        Return objResult

    End Function

End Class
