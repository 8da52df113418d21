''' <summary>
''' Card-payment terminal session over serial or TCP/IP: status, prompts, receipts to print and the
''' end of each transaction are raised as events.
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

End Class
