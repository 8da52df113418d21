''' <summary>
''' Keypad entry of the verification code for a Como card payment or top-up.
''' </summary>
Partial Public Class frmComoVerificationEntry
    Private m_objTrans As EposDatabase.cTransaction
    Private m_szObjectRef As String
    Private m_eIdentifier As EposDatabase.cTransItem.eComoIdentifier
    Private m_iTextFormat As Integer

    Public Sub New(ByVal objTrans As EposDatabase.cTransaction, ByVal szObjectRef As String, ByVal eIdentifier As EposDatabase.cTransItem.eComoIdentifier, _
                   ByVal szTitle As String, ByVal SwipeType As EposDatabase.cMagCardConfig.eNumCardTypes, ByVal iTextFormat As Integer, ByVal bShowQtyButton As Boolean)
        MyBase.New(szTitle, SwipeType, 0, bShowQtyButton, False, String.Empty)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objTrans = objTrans
        m_szObjectRef = szObjectRef
        m_eIdentifier = eIdentifier
        m_iTextFormat = iTextFormat
    End Sub
End Class
