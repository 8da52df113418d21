''' <summary>
''' Runs one web-service exchange (Pepper, Loke, YOYO, MyCheck, Paydiant, Zapper, wastage, fonts,
''' drinks exchange) for frmWebServiceComms, asking it to show prompts, the keyboard or to close.
''' </summary>
Partial Public Class cWebServiceCommsProc

    ''' <summary>
    ''' Each value names one exchange; the class holds a parameter object for every kind, and the
    ''' value chosen says which one applies.
    ''' </summary>
    Public Enum enumCommsType
        ePepperPayment
        ePepperAppPayment
        ePepperRefund
        ePepperRefundByItem
        eUpdatePepperOrder
        eLokePayment
        eYOYOPayment
        eYOYOReversal
        eMyCheckPayment
        ePaydientQRScan
        eZapperQRScan
        eSubmitWastage
        eSendFontsToStockLink
        eSendDataToDrinksExchange
    End Enum

    ''' <summary>
    ''' eNone is the only member and equals zero, so an unset m_ePaydientType reads as eNone.
    ''' </summary>
    Public Enum ePaydientType
        eNone
    End Enum

    ''' <summary>
    ''' What the exchange is to do and with what.
    ''' </summary>
    Public Class cParams
        ''' <summary>
        ''' The string fields start as String.Empty rather than Nothing, so they can be compared or
        ''' joined before anything is assigned to them.
        ''' </summary>
        Public m_bError As Boolean
        Public m_bPaymentOnly As Boolean
        Public m_bProcessLoyalty As Boolean
        Public m_dAuthValue As Double
        Public m_dDiscountAmount As Double
        Public m_dTip As Double
        Public m_dValue As Double
        Public m_dVoucherValue As Double
        ''' <summary>
        ''' Until it is set, m_dtDOB holds Date's default value, the first day of year 1, not an
        ''' empty value.
        ''' </summary>
        Public m_dtDOB As Date
        Public m_szCustomerEmail As String = String.Empty
        Public m_szError As String = String.Empty
        Public m_szFirstName As String = String.Empty
        Public m_szLastName As String = String.Empty
        Public m_szPhone As String = String.Empty
        Public m_szSwipeNo As String = String.Empty
        Public m_szTransRef As String = String.Empty
        Public m_objRearScreen As CustomControl.frmRearScreen
        Public m_objCurrentClerk As EposDatabase.cClerkRec
        Public m_objMediaRec As EposDatabase.cMediaRec
        Public m_objTrans As EposDatabase.cTransaction
        Public m_ePaydientType As ePaydientType
        ''' <summary>
        ''' This panel is separate from the panel given to the constructor.
        ''' </summary>
        Public m_objPanel As Panel
    End Class

    Public Class cLokeParams
        Public Enum eSaleType
            eSale
            eRefund
        End Enum
        Public m_dValue As Double
        Public m_szCurrencyCode As String = String.Empty
        Public m_dtBusDate As Date
        Public m_objTrans As EposDatabase.cTransaction
        Public m_szPosRef As String = String.Empty
        Public m_szUserID As String = String.Empty
        Public m_szTabID As String = String.Empty
        ''' <summary>
        ''' m_eSaleType defaults to eSale, its first member, unless set to eRefund.
        ''' </summary>
        Public m_eSaleType As eSaleType
        Public m_objLokeResult As cLokeRequests.cTransactionResponse
    End Class

    Public Class cYOYOParams
        Public m_dValue As Double
        Public m_lTransID As Long
        Public m_szTransRef As String = String.Empty
        Public m_szSwipeNo As String = String.Empty
        Public m_objTrans As EposDatabase.cTransaction
        Public m_objMediaRec As EposDatabase.cMediaRec
        ''' <summary>
        ''' Arrays have no initializer, so m_arrTransItems is Nothing until one is assigned.
        ''' </summary>
        Public m_arrTransItems() As cYOYORequests.cPaymentResult.cYOYOTransItem
        Public m_objCurrentClerk As EposDatabase.cClerkRec
        Public m_objResult As cYOYORequests.cPaymentResult
    End Class

    Public Class cPepperParams
        Public m_dValue As Double
        Public m_szCurrencyCode As String = String.Empty
        Public m_dtBusDate As Date
        ''' <summary>
        ''' Both basket arrays start as Nothing, and either may stay Nothing when there is nothing
        ''' to send.
        ''' </summary>
        Public m_arrItems() As cPepperRequests.cPepperBasket
        Public m_arrRewards() As cPepperRequests.cPepperRedeemBasket
        Public m_szCustomerID As String = String.Empty
        Public m_szCustomerName As String = String.Empty
        Public m_szPepperOrderID As String = String.Empty
        Public m_szPepperLocationID As String = String.Empty
        Public m_szTxnID As String = String.Empty
        Public m_szNotificationURL As String = String.Empty
        Public m_szAPIToken As String = String.Empty
        Public m_szApplicationID As String = String.Empty
        Public m_szJSON As String = String.Empty
        Public m_objPepperCustomer As EposDatabase.cTransItem
        Public m_objPepperResult As cPepperRequests.cMakePepperPaymentResult
        Public m_objUpdatePepperOrderResult As cPepperRequests.cUpdatePepperOrderResult
    End Class

    Public Class cMyCheckParams
        Public m_dValue As Double
        Public m_szCurrencyCode As String = String.Empty
        Public m_arrItems() As cMyCheckRequests.cPaymentResult.cMyCheckItem
        Public m_szPinCode As String = String.Empty
        Public m_dtBusDate As Date
        Public m_objClerk As EposDatabase.cClerkRec
        Public m_bRefund As Boolean
        Public m_objTrans As EposDatabase.cTransaction
        Public m_objResult As cMyCheckRequests.cPaymentResult
    End Class

    Public Class cDrinksExParams
        Public m_szURL As String = String.Empty
        Public m_iTimeOut As Integer
        Public m_szToken As String = String.Empty
        Public m_iPriceLevel As Integer
    End Class

    Public Class cWastageParams
        Public m_arrRecs() As SoapApis.EposDataImport.cPosLinkWastageRow
        Public m_lClerkID As Long
        Public m_szDetails As String = String.Empty
        Public m_dtDate As Date
        Public m_szRequestGuid As String = String.Empty
        Public m_lPosReference As Long
        Public m_objResult As SoapApis.EposDataImport.cPosLinkWastageResult
    End Class

    Public Class PromptEventArgs
        Inherits EventArgs
        Public Property Prompt As String = String.Empty
        Public Property Title As String = String.Empty
        ''' <summary>The keys to show side by side; Nothing keeps the keys shown.</summary>
        Public Property Buttons As CustomControl.Keypad.KeypadEventArgs()

        ''' <summary>
        ''' Leaving out arrButtons stores Nothing in Buttons.
        ''' </summary>
        Public Sub New(ByVal szTitle As String, ByVal szPrompt As String, Optional ByVal arrButtons As CustomControl.Keypad.KeypadEventArgs() = Nothing)
            Title = szTitle
            Prompt = szPrompt
            Buttons = arrButtons
        End Sub
    End Class

    Public Class SuspendEventArgs
        Inherits EventArgs
        ''' <summary>True suspends the keyboard's events, False turns them back on.</summary>
        Public Property BoolFlag As Boolean

        ''' <summary>
        ''' The same class carries both directions of the switch, so each suspend needs a later
        ''' raise with False to turn the keyboard back on.
        ''' </summary>
        Public Sub New(ByVal bFlag As Boolean)
            BoolFlag = bFlag
        End Sub
    End Class

    Public Class CloseEventArgs
        Inherits EventArgs
        Public Property Result As DialogResult

        ''' <summary>
        ''' Result carries the DialogResult the form is to close with.
        ''' </summary>
        Public Sub New(ByVal eResult As DialogResult)
            Result = eResult
        End Sub
    End Class

    ''' <summary>
    ''' The three prompt events all take PromptEventArgs and differ only in which event a handler
    ''' catches.
    ''' </summary>
    Public Event ShowPrompt(ByVal sender As Object, ByVal e As PromptEventArgs)
    Public Event ShowPromptWithOK(ByVal sender As Object, ByVal e As PromptEventArgs)
    Public Event ShowPromptWithButtons(ByVal sender As Object, ByVal e As PromptEventArgs)
    Public Event SuspendKeyBoard(ByVal sender As Object, ByVal e As SuspendEventArgs)
    ''' <summary>
    ''' OpenKeyboard carries no arguments.
    ''' </summary>
    Public Event OpenKeyboard()
    Public Event OnClose(ByVal sender As Object, ByVal e As CloseEventArgs)

    ''' <summary>
    ''' All seven parameter objects are created with each instance, so none is Nothing, even those
    ''' the chosen exchange never reads.
    ''' </summary>
    Public m_objParams As New cParams
    Public m_objYOYOParams As New cYOYOParams
    Public m_objPepperParams As New cPepperParams
    Public m_objMyCheckParams As New cMyCheckParams
    Public m_objLokeParams As New cLokeParams
    Public m_objDrinksExParams As New cDrinksExParams
    Public m_objWastageParams As New cWastageParams

    ''' <summary>The job Start runs.</summary>
    Public m_eCommsType As enumCommsType
    ''' <summary>Run without the dialog: no prompts, errors go to the log only.</summary>
    Public m_bUnattended As Boolean

    ''' <summary>
    ''' The form and panel are fixed by the constructor and can't be swapped afterwards.
    ''' </summary>
    Private ReadOnly m_objForm As Form
    Private ReadOnly m_objPanel As Panel
    ''' <summary>
    ''' As a WithEvents field, any handler declared with Handles m_objKeyPad follows whichever
    ''' keypad is assigned here.
    ''' </summary>
    Private WithEvents m_objKeyPad As CustomControl.Keypad

    ''' <summary>
    ''' The three references are stored as given, with no check for Nothing.
    ''' </summary>
    Public Sub New(ByVal objForm As Form, ByVal objPanel As Panel, ByVal objKeyPad As CustomControl.Keypad)
        m_objForm = objForm
        m_objPanel = objPanel
        m_objKeyPad = objKeyPad
    End Sub

End Class
