''' <summary>
''' Card-payment terminal session over serial or TCP/IP: status, prompts, receipts to print and the
''' end of each transaction are raised as events. The terminal and the till exchange lines of
''' fields separated by "|" (this project's own format). The till sends SALE or REFUND|amount in
''' pence, ANSWER|OK, CANCEL, BACK, VALUE or NEXTORDONE|entry or choice, PRINTED, RETRY, ABORT,
''' REPORT|n and INFO. The terminal sends STATUS|code|text, PROMPT|format (a ePromptFormat name
''' without its e)|text|min|max|decimals|whole number (0/1)|choices (separated by "~"), PRINT or ASKPRINT|CUSTOMER, MERCHANT or
''' SIGNATUREFORMERCHANT|transaction and END|transaction (a transaction as Name=Value pairs of
''' EndTransactionArgs separated by "~"), TITLE, LINE, ERROR and END of a report, and INFO|TID|address
''' lines.
''' </summary>
Public Class ceServiceEFT

    Public Enum eCommsType
        eSerial
        eTCPIP
    End Enum

    Public Enum eTransType
        eRefund
        eSale
    End Enum

    Public Enum eEftPromptType
        eTransactionPrompt
    End Enum

    ''' <summary>The keys the form passes back to ActionButton.</summary>
    Public Enum eNumButtonType
        eNONE
        eListOK
        eListCancel
        eAbort
        eRetry
        eRetryPrint
        ePreviewPrint
        eServiceEndPrintReceipt
        eeServicePrintReceiptYes
        eeServicePrintReceiptNo
    End Enum

    ''' <summary>The terminal's state, as a code and its text.</summary>
    Public Class cEftStatus
        Public Property Code As Integer
        Public Property Description As String = String.Empty
    End Class

    Public Class EftEventArgs
        Inherits EventArgs
        Public Property Status As New cEftStatus
    End Class

    Public Class StatusEventArgs
        Inherits EventArgs
        Public Property StatusText As String = String.Empty
    End Class

    Public Class EftPrintArgs
        Inherits EventArgs

        Public Enum ePrintErrorStage
            eNone
            eShowingError
        End Enum

        Public Property Receipt As EndTransactionArgs
        Public Property ReceiptType As EndTransactionArgs.eReceiptType
        Public Property TerminalInfo As cTerminalInfoData
        ''' <summary>Set by the form: eShowingError while a print failure waits on the clerk.</summary>
        Public Property PrintErrorStage As ePrintErrorStage
    End Class

    Public Class EftPromptArgs
        Inherits EventArgs

        Public Enum ePromptFormat
            eAny
            eNumeric
            eNumericDecimal
            eAlphanumeric
            eSelection
        End Enum

        Public Enum ePromptType
            eOK
            eCancel
            eBACK
            eOK_CANCEL
            eBACK_OK
            eBACK_CANCEL
            eOK_BACK_CANCEL
        End Enum

        Public Class PromptRec
            Public m_iIndex As Integer
            Public m_szText As String = String.Empty
        End Class

        Public Property PromptType As eEftPromptType
        Public Property Format As ePromptFormat
        Public Property TextLine As String = String.Empty
        Public Property MinChars As Integer
        Public Property MaxChars As Integer
        Public Property DecimalPlaces As Integer
        ''' <summary>The entry goes back as a whole number rather than an amount.</summary>
        Public Property ReturnIsLongValue As Boolean
        ''' <summary>The choices of an eSelection prompt.</summary>
        Public Property PromptRecs As New List(Of PromptRec)
    End Class

    Public Class EndTransactionArgs
        Inherits EventArgs

        Public Enum eTransactionResultCode
            eSuccess
            eTransactionRefused
        End Enum

        Public Enum eReceiptType
            eCustomer
            eMerchant
            eSignatureForMerchant
        End Enum

        Public Enum eReaderType
            eICC
            eContactless
            eMagStripe
            eManual
        End Enum

        ''' <summary>The session failed (no terminal, lost link): ErrorMessage says why.</summary>
        Public Property IsError As Boolean
        Public Property ErrorMessage As String = String.Empty
        Public Property TransactionResultCode As eTransactionResultCode
        Public Property TransactionResultError As String = String.Empty
        Public Property TransactionResultErrorText As String()
        Public Property Message As String = String.Empty
        Public Property TransactionType As eTransType
        Public Property TransactionTypeString As String = String.Empty
        Public Property Transactiontitle As String = String.Empty
        Public Property IsReversal As Boolean
        Public Property TransactionNo As String = String.Empty
        Public Property TransactionCounter As String = String.Empty

        ''' <summary>The terminal's counter and transaction number, naming the receipt's saved image.</summary>
        Public ReadOnly Property TransactionCounterAndTransNo As String
            Get
                Return TransactionCounter & "_" & TransactionNo
            End Get
        End Property
        Public Property AuthCode As String = String.Empty
        Public Property AuthTypeString As String = String.Empty
        Public Property AuthMessageNumber As String = String.Empty
        Public Property TID As String = String.Empty
        Public Property MerchantID As String = String.Empty
        Public Property HeaderInfo As String() = New String() {}
        Public Property CardNo As String = String.Empty
        Public Property CardScheme As String = String.Empty
        Public Property ExpireDate As String = String.Empty
        Public Property AID As String = String.Empty
        Public Property ReaderType As eReaderType
        Public Property EMVCryptogramType As String = String.Empty
        Public Property EMVTransactionCryptogram As String = String.Empty
        Public Property VerifyMethodString As String = String.Empty
        ''' <summary>The cardholder-verification line of the customer's copy.</summary>
        Public Property VerifyMethodString2 As String = String.Empty
        Public Property TransactionAmount As Double
        Public Property TransactionAmountMinusDeductions As Double
        Public Property TransactionAmountInTerminalCurrency As Double
        Public Property CashBackAmount As Double
        Public Property TipValue As Double
        Public Property TransactionCurrency As String = String.Empty
        Public Property TerminalCurrency As String = String.Empty
        Public Property DecimalSeparator As String = "."
        Public Property DCCCurrencyExponent As String = String.Empty
        Public Property ExchangeRate As String = String.Empty
        Public Property MarkupRate As Double
        Public Property MarkupText As String = String.Empty
        Public Property ProviderText As String = String.Empty
        ''' <summary>DCC notices: index 1 and 2 are printed.</summary>
        Public Property DCCText As String() = New String() {String.Empty, String.Empty, String.Empty}
        Public Property Version As String = String.Empty
        Public Property TransactionDate As Date

        ''' <summary>True from the terminal's second message version on.</summary>
        Public ReadOnly Property Version2 As Boolean
            Get
                Return cUtilities.StringToInt(Version) >= 2
            End Get
        End Property

        Public ReadOnly Property ReaderTypeString As String
            Get
                Select Case ReaderType
                    Case eReaderType.eContactless : Return "Contactless"
                    Case eReaderType.eMagStripe : Return "Swiped"
                    Case eReaderType.eManual : Return "Keyed"
                    Case Else : Return "Chip"
                End Select
            End Get
        End Property

        Public ReadOnly Property TransactionDateFormatted As String
            Get
                Return TransactionDate.ToString("dd/MM/yyyy")
            End Get
        End Property

        Public ReadOnly Property TransactionTime As String
            Get
                Return TransactionDate.ToString("HH:mm")
            End Get
        End Property
    End Class

    Public Class cTransactionResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>A terminal report: its title and lines, laid out on a report view.</summary>
    Public Class cReportArgs
        Public m_szTitle As String = String.Empty
        Public m_arrLines As New List(Of String)

        Public Sub ProduceReport(ByVal objView As CustomControl.ReportView)
            objView.ClearReport()
            objView.ColInfo(1, New CustomControl.ReportViewCol(1, objView.ViewWidth, StringAlignment.Near, 10))
            If m_szTitle.Length > 0 Then objView.AddHeading(m_szTitle, String.Empty)
            For Each szLine As String In m_arrLines
                objView.AddLine(New String() {szLine})
            Next
        End Sub
    End Class

    Public Class cReportResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objReportArgs As cReportArgs
    End Class

    Public Class cTerminalInfoData
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_szTID As String = String.Empty
        ''' <summary>The merchant's address lines printed at the head of a receipt.</summary>
        Public m_arrAddress As String() = New String() {}
    End Class

    Public Event OnStatus(ByVal sender As Object, ByVal e As EftEventArgs)
    Public Event OnPrompt(ByVal sender As Object, ByVal e As EftPromptArgs)
    Public Event OnEndTransaction(ByVal sender As Object, ByVal e As EndTransactionArgs)
    Public Event OnTransactionError(ByVal sender As Object, ByVal e As EndTransactionArgs)
    Public Event OnPrint(ByVal sender As Object, ByVal e As EftPrintArgs)
    Public Event OnAskPrint(ByVal sender As Object, ByVal e As EftPrintArgs)
    Public Event PreviewPrint(ByVal sender As Object, ByVal e As EftPrintArgs)
    Public Event UpdateStatus(ByVal sender As Object, ByVal e As StatusEventArgs)

    Public Property CommsType As eCommsType

    Private m_szAppPath As String = String.Empty
    Private m_iEcrNo As Integer
    Private m_objTcp As Net.Sockets.TcpClient
    Private m_objPort As IO.Ports.SerialPort
    Private m_objReader As IO.StreamReader
    Private m_objWriter As IO.StreamWriter
    Private m_objPrompt As EftPromptArgs
    Private m_objPrint As EftPrintArgs
    Private m_eWaiting As eWaiting
    ''' <summary>How long a read waits for the terminal before the link counts as lost.</summary>
    Private Const READ_TIMEOUT_SECONDS As Integer = 30

    ''' <summary>What the terminal waits on the clerk for, so ActionButton knows what a key means.</summary>
    Private Enum eWaiting
        eNothing
        ePrompt
        eAskPrint
        ePrintError
        eTransactionError
    End Enum

    ''' <summary>Opens the link to the terminal: serial port szAddress ("COM3") or TCP szAddress:iPort, as CommsType says.</summary>
    Public Function Connect(ByVal szAddress As String, ByVal iPort As Integer, ByVal iEcrNo As Integer, ByVal szAppPath As String, ByVal objDevice As cEFTDeviceRec) As cTransactionResult
        Dim objResult As New cTransactionResult
        m_szAppPath = szAppPath
        m_iEcrNo = iEcrNo
        Dim objStream As IO.Stream
        Try
            If CommsType = eCommsType.eSerial Then
                m_objPort = New IO.Ports.SerialPort(szAddress, If(objDevice IsNot Nothing AndAlso objDevice.m_iBaudRate > 0, objDevice.m_iBaudRate, 9600))
                m_objPort.Open()
                objStream = m_objPort.BaseStream
            Else
                m_objTcp = New Net.Sockets.TcpClient(szAddress, iPort)
                objStream = m_objTcp.GetStream
            End If
            objStream.ReadTimeout = READ_TIMEOUT_SECONDS * 1000
            m_objReader = New IO.StreamReader(objStream)
            m_objWriter = New IO.StreamWriter(objStream) With {.AutoFlush = True, .NewLine = vbLf}
        Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = ex.Message
            cLog.Log(szAppPath, cLog.eLogType.eEFT, "eService Connect " & szAddress & ": " & ex.Message)
            Close()
        End Try
        Return objResult
    End Function

    ''' <summary>Closes the link to the terminal (the form's CloseThreads does when the transaction ends).</summary>
    Public Sub Close()
        If m_objTcp IsNot Nothing Then m_objTcp.Close()
        If m_objPort IsNot Nothing Then m_objPort.Close()
        m_objTcp = Nothing
        m_objPort = Nothing
    End Sub

    Private Sub Send(ByVal ParamArray arrFields() As Object)
        Try
            m_objWriter.WriteLine(String.Join("|", arrFields))
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.eEFT, "eService Send: " & ex.Message)
        End Try
    End Sub

    ''' <summary>The terminal's next message as its fields, or Nothing when the link is gone or the terminal answered nothing in time.</summary>
    Private Function ReadMessage() As String()
        Try
            Dim szLine As String = m_objReader.ReadLine()
            If szLine IsNot Nothing Then Return szLine.TrimEnd(ControlChars.Cr).Split("|"c)
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.eEFT, "eService Read: " & ex.Message)
        End Try
        Return Nothing
    End Function

    Private Shared Function Field(ByVal arrFields() As String, ByVal iIndex As Integer) As String
        Return If(iIndex < arrFields.Length, arrFields(iIndex), String.Empty)
    End Function

    ''' <summary>A transaction's fields from "Name=Value~Name=Value", by the names of EndTransactionArgs' properties (lists separated by "^").</summary>
    Private Shared Function DecodeTransaction(ByVal szData As String) As EndTransactionArgs
        Dim objArgs As New EndTransactionArgs
        For Each szPair As String In szData.Split("~"c)
            Dim iEquals As Integer = szPair.IndexOf("="c)
            If iEquals < 1 Then Continue For
            Dim objProperty As Reflection.PropertyInfo = GetType(EndTransactionArgs).GetProperty(szPair.Substring(0, iEquals), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            If objProperty Is Nothing OrElse Not objProperty.CanWrite Then Continue For
            Dim szValue As String = szPair.Substring(iEquals + 1)
            Try
                If objProperty.PropertyType Is GetType(String()) Then
                    objProperty.SetValue(objArgs, szValue.Split("^"c))
                ElseIf objProperty.PropertyType.IsEnum Then
                    objProperty.SetValue(objArgs, [Enum].Parse(objProperty.PropertyType, szValue, True))
                Else
                    objProperty.SetValue(objArgs, Convert.ChangeType(szValue, objProperty.PropertyType, Globalization.CultureInfo.InvariantCulture))
                End If
            Catch ex As Exception
                ' A value the property can't take leaves its default.
            End Try
        Next
        Return objArgs
    End Function

    ''' <summary>
    ''' Starts a sale or refund of dAmount; its prompts, receipts and end arrive as events while the
    ''' terminal works, read on a thread of their own.
    ''' </summary>
    Public Function DoTransaction(ByVal dAmount As Double, ByVal bRefund As Boolean) As cTransactionResult
        Dim objResult As New cTransactionResult
        If m_objWriter Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Not Connected")
            Return objResult
        End If
        Send(If(bRefund, "REFUND", "SALE"), Math.Round(Math.Abs(dAmount) * 100))
        Dim objThread As New Threading.Thread(AddressOf ReadTransaction) With {.IsBackground = True, .Name = "eServiceTransaction"}
        objThread.Start()
        Return objResult
    End Function

    Private Sub ReadTransaction()
        Do
            Dim arrFields() As String = ReadMessage()
            If arrFields Is Nothing Then
                m_eWaiting = eWaiting.eTransactionError
                RaiseEvent OnTransactionError(Me, New EndTransactionArgs With {.IsError = True, .TransactionResultError = cUsrTxt.Txt("Lost Connection To Terminal")})
                Exit Do
            End If
            Select Case arrFields(0).ToUpper
                Case "STATUS"
                    Dim objStatus As New EftEventArgs
                    objStatus.Status.Code = cUtilities.StringToInt(Field(arrFields, 1))
                    objStatus.Status.Description = Field(arrFields, 2)
                    RaiseEvent OnStatus(Me, objStatus)
                Case "PROMPT"
                    m_objPrompt = New EftPromptArgs With {.PromptType = eEftPromptType.eTransactionPrompt, .TextLine = Field(arrFields, 2),
                                                          .MinChars = cUtilities.StringToInt(Field(arrFields, 3)), .MaxChars = cUtilities.StringToInt(Field(arrFields, 4)),
                                                          .DecimalPlaces = cUtilities.StringToInt(Field(arrFields, 5)), .ReturnIsLongValue = Field(arrFields, 6) = "1"}
                    [Enum].TryParse("e" & Field(arrFields, 1), True, m_objPrompt.Format)
                    Dim iIndex As Integer = 0
                    For Each szChoice As String In Field(arrFields, 7).Split(New Char() {"~"c}, StringSplitOptions.RemoveEmptyEntries)
                        m_objPrompt.PromptRecs.Add(New EftPromptArgs.PromptRec With {.m_iIndex = iIndex, .m_szText = szChoice})
                        iIndex += 1
                    Next
                    m_eWaiting = eWaiting.ePrompt
                    RaiseEvent OnPrompt(Me, m_objPrompt)
                Case "PRINT", "ASKPRINT"
                    Dim eType As EndTransactionArgs.eReceiptType
                    [Enum].TryParse("e" & Field(arrFields, 1), True, eType)
                    m_objPrint = New EftPrintArgs With {.Receipt = DecodeTransaction(Field(arrFields, 2)), .ReceiptType = eType}
                    If arrFields(0).ToUpper = "ASKPRINT" Then
                        m_eWaiting = eWaiting.eAskPrint
                        RaiseEvent OnAskPrint(Me, m_objPrint)
                    Else
                        PrintReceipt()
                    End If
                Case "END"
                    m_eWaiting = eWaiting.eNothing
                    RaiseEvent OnEndTransaction(Me, DecodeTransaction(Field(arrFields, 1)))
                    Exit Do
            End Select
        Loop
    End Sub

    ''' <summary>Has the form print the receipt; the terminal goes on once it printed, else the clerk chooses.</summary>
    Private Sub PrintReceipt()
        RaiseEvent OnPrint(Me, m_objPrint)
        If m_objPrint.PrintErrorStage = EftPrintArgs.ePrintErrorStage.eShowingError Then
            m_eWaiting = eWaiting.ePrintError
        Else
            m_eWaiting = eWaiting.eNothing
            Send("PRINTED")
        End If
    End Sub

    ''' <summary>
    ''' A key the clerk pressed for what the terminal waits on: a prompt's answer (its button, the
    ''' keypad's entry or the list's choice), a receipt to print or not, a failed print to retry,
    ''' preview or leave, or a lost result to ask for again or give up.
    ''' </summary>
    Public Sub ActionButton(ByVal eButton As eNumButtonType, ByVal objKeypad As CustomControl.Keypad, ByVal objList As CustomControl.RoundedListview)
        Select Case m_eWaiting
            Case eWaiting.eAskPrint
                If eButton = eNumButtonType.eeServicePrintReceiptYes Then
                    PrintReceipt()
                Else
                    m_eWaiting = eWaiting.eNothing
                    Send("PRINTED")
                End If
            Case eWaiting.ePrintError
                Select Case eButton
                    Case eNumButtonType.eRetryPrint : PrintReceipt()
                    Case eNumButtonType.ePreviewPrint : RaiseEvent PreviewPrint(Me, m_objPrint)
                    Case Else
                        m_eWaiting = eWaiting.eNothing
                        Send("PRINTED")
                End Select
            Case eWaiting.eTransactionError
                If eButton = eNumButtonType.eRetry AndAlso m_objWriter IsNot Nothing Then
                    Send("RETRY")
                    Dim objThread As New Threading.Thread(AddressOf ReadTransaction) With {.IsBackground = True, .Name = "eServiceTransaction"}
                    objThread.Start()
                Else
                    m_eWaiting = eWaiting.eNothing
                    Send("ABORT")
                    RaiseEvent OnEndTransaction(Me, New EndTransactionArgs With {.IsError = True, .ErrorMessage = cUsrTxt.Txt("Transaction Aborted")})
                End If
            Case eWaiting.ePrompt
                m_eWaiting = eWaiting.eNothing
                Select Case m_objPrompt.Format
                    Case EftPromptArgs.ePromptFormat.eSelection
                        Dim objChoice As EftPromptArgs.PromptRec = If(objList Is Nothing OrElse objList.SelectedItem Is Nothing, Nothing, TryCast(objList.SelectedItem.ItemData, EftPromptArgs.PromptRec))
                        If eButton = eNumButtonType.eListOK AndAlso objChoice IsNot Nothing Then Send("ANSWER", "OK", objChoice.m_iIndex) Else Send("ANSWER", "CANCEL")
                    Case EftPromptArgs.ePromptFormat.eAny, EftPromptArgs.ePromptFormat.eAlphanumeric, EftPromptArgs.ePromptFormat.eNumeric, EftPromptArgs.ePromptFormat.eNumericDecimal
                        ' The keypad's keys carry cUsrTxt.cExtendedInputCodes.
                        Send("ANSWER", CType(CInt(eButton), cUsrTxt.cExtendedInputCodes).ToString.Replace("eeActionServiceButton", String.Empty).ToUpper, If(objKeypad Is Nothing, String.Empty, objKeypad.Value))
                    Case Else
                        ' The prompt's buttons are tagged 1 OK, 2 Cancel, 3 Back.
                        Send("ANSWER", If(CInt(eButton) = 1, "OK", If(CInt(eButton) = 3, "BACK", "CANCEL")))
                End Select
        End Select
    End Sub

    ''' <summary>Has the terminal run report eReportNo and reads it back.</summary>
    Public Function DoReport(ByVal eReportNo As Integer) As cReportResult
        Dim objResult As New cReportResult
        If m_objWriter Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Not Connected")
            Return objResult
        End If
        Send("REPORT", eReportNo)
        objResult.m_objReportArgs = New cReportArgs
        Do
            Dim arrFields() As String = ReadMessage()
            If arrFields Is Nothing Then
                objResult.m_bError = True
                objResult.m_szError = cUsrTxt.Txt("Lost Connection To Terminal")
                Exit Do
            End If
            Select Case arrFields(0).ToUpper
                Case "TITLE" : objResult.m_objReportArgs.m_szTitle = Field(arrFields, 1)
                Case "LINE" : objResult.m_objReportArgs.m_arrLines.Add(Field(arrFields, 1))
                Case "ERROR"
                    objResult.m_bError = True
                    objResult.m_szError = Field(arrFields, 1)
                    Exit Do
                Case "END" : Exit Do
            End Select
        Loop
        Close()
        Return objResult
    End Function

    ''' <summary>The terminal's ID and the merchant address it prints.</summary>
    Public Function TerminalInfoRead() As cTerminalInfoData
        Dim objResult As New cTerminalInfoData
        If m_objWriter Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = cUsrTxt.Txt("Not Connected")
            Return objResult
        End If
        Send("INFO")
        Dim arrFields() As String = ReadMessage()
        If arrFields Is Nothing OrElse arrFields(0).ToUpper <> "INFO" Then
            objResult.m_bError = True
            objResult.m_szError = If(arrFields Is Nothing, cUsrTxt.Txt("Lost Connection To Terminal"), Field(arrFields, 1))
        Else
            objResult.m_szTID = Field(arrFields, 1)
            objResult.m_arrAddress = Field(arrFields, 2).Split(New Char() {"~"c}, StringSplitOptions.RemoveEmptyEntries)
        End If
        Close()
        Return objResult
    End Function


End Class
