''' <summary>
''' Runs one web-service exchange (Pepper, Loke, YOYO, MyCheck, Paydiant, Zapper, wastage, fonts,
''' drinks exchange) for frmWebServiceComms, asking it to show prompts, the keyboard or to close.
''' </summary>
Public Class cWebServiceCommsProc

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

    Public Enum ePaydientType
        eNone
    End Enum

    ''' <summary>
    ''' What the exchange is to do and with what.
    ''' </summary>
    Public Class cParams
        Public m_bError As Boolean
        Public m_bPaymentOnly As Boolean
        Public m_bProcessLoyalty As Boolean
        Public m_dAuthValue As Double
        Public m_dDiscountAmount As Double
        Public m_dTip As Double
        Public m_dValue As Double
        Public m_dVoucherValue As Double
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
    End Class

    Public Class cLokeParams
        Public Enum eSaleType
            eSale
            eRefund
        End Enum
    End Class

    Public Class PromptEventArgs
        Inherits EventArgs
    End Class

    Public Class SuspendEventArgs
        Inherits EventArgs
    End Class

    Public Class CloseEventArgs
        Inherits EventArgs
    End Class

    Public Event ShowPrompt(ByVal sender As Object, ByVal e As PromptEventArgs)
    Public Event ShowPromptWithOK(ByVal sender As Object, ByVal e As PromptEventArgs)
    Public Event ShowPromptWithButtons(ByVal sender As Object, ByVal e As PromptEventArgs)
    Public Event SuspendKeyBoard(ByVal sender As Object, ByVal e As SuspendEventArgs)
    Public Event OpenKeyboard()
    Public Event OnClose(ByVal sender As Object, ByVal e As CloseEventArgs)

    Public m_objParams As New cParams

    Private ReadOnly m_objForm As Form
    Private ReadOnly m_objPanel As Panel
    Private ReadOnly m_objKeyPad As CustomControl.Keypad

    Public Sub New(ByVal objForm As Form, ByVal objPanel As Panel, ByVal objKeyPad As CustomControl.Keypad)
        m_objForm = objForm
        m_objPanel = objPanel
        m_objKeyPad = objKeyPad
    End Sub

End Class
