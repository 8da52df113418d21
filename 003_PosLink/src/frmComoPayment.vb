''' <summary>
''' Keypad entry of the amount to pay from a Como customer's account.
''' </summary>
Partial Public Class frmComoPayment
    Private m_objTrans As EposDatabase.cTransaction
    Private m_szObjectRef As String
    Private m_objCustomer As EposDatabase.cTransItem
    Private m_iTextFormat As Integer

    Public Sub New(ByVal objTrans As EposDatabase.cTransaction, ByVal szObjectRef As String, ByVal objCustomer As EposDatabase.cTransItem, _
                   ByVal szTitle As String, ByVal SwipeType As EposDatabase.cMagCardConfig.eNumCardTypes, ByVal iTextFormat As Integer, _
                   ByVal bShowQtyButton As Boolean, ByVal bSwipeOnly As Boolean, ByVal szSwipeText As String)
        MyBase.New(szTitle, SwipeType, 0, bShowQtyButton, bSwipeOnly, szSwipeText)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objTrans = objTrans
        m_szObjectRef = szObjectRef
        m_objCustomer = objCustomer
        m_iTextFormat = iTextFormat

        ' The customer paying, when the sale has one, with the balance the card was read with.
        If m_objCustomer IsNot Nothing Then
            TopRightText = m_objCustomer.Description & " " & EposDatabase.cUsrTxt.Txt("Balance") & " " & m_objCustomer.CardBalance.ToString("0.00")
        End If
    End Sub
End Class
