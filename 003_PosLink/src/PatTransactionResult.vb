''' <summary>
''' Carries the outcome of a payment request as event data, since it inherits EventArgs: amounts,
''' response details, card and token data, terminal identifiers, receipt text and print settings.
''' </summary>
Public Class PatTransactionResult
    Inherits System.EventArgs

    Public Property ReturnValue As Boolean
    Public Property ResponseCode As Long
    Public Property TotalAmount As Double
    Public Property CashBack As Double
    Public Property Gratuity As Double
    Public Property GUIShown As Boolean
    ''' <summary>
    ''' ResponseMsg, AuthCode, Token, TransRef and MaskedCardNo have no initialiser, so they stay
    ''' Nothing until assigned.
    ''' </summary>
    Public Property ResponseMsg As String
    Public Property AuthCode As String
    Public Property Token As String
    Public Property TransRef As String
    Public Property MaskedCardNo As String
    Public Property CardType As String = ""
    Public Property TrackOffset As Long
    Public Property TrackType As EposDatabase.cTransaction.eTrackType

    Public Property TransPos As Integer
    ''' <summary>
    ''' These start as empty strings, so reading them before they are set gives "" rather than
    ''' Nothing.
    ''' </summary>
    Public Property MerchantId As String = ""
    Public Property TerminalId As String = ""
    Public Property AppPath As String = ""
    Public Property LogId As EposDatabase.cLog.eLogType
    Public Property IsCash As Boolean
    Public Property ReceiptText As String = ""
    Public Property TransactionComplete As Boolean
    Public Property ReceiptAlwaysOn As Boolean
    Public Property BillManagerPrinterNo As Integer
    Public Property ClerkRecord As EposDatabase.cClerkRec


    'Contactless Payment
    Public Property PrinterType As EposDatabase.cPrinters.eNumPrinterModels = EposDatabase.cPrinters.eNumPrinterModels.eICS8000
End Class
