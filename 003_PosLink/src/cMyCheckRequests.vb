''' <summary>
''' The till's client of the MyCheck pay-at-table service: opening tables, table status and payments.
''' </summary>
Partial Public Class cMyCheckRequests

    ''' <summary>
    ''' MakePayment fills this result. On failure only m_bError and m_szError are set, and
    ''' m_arrDiscounts stays Nothing unless the reply holds a discounts array.
    ''' </summary>
    Public Class cPaymentResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_dAuthValue As Double
        Public m_dTips As Double
        Public m_szTransRef As String = String.Empty
        Public m_szUserID As String = String.Empty
        Public m_arrDiscounts As cMyCheckDiscount()

        ''' <summary>
        ''' One bill line sent by MakePayment. Nothing entries in the array are skipped, and each
        ''' field goes under its own JSON key.
        ''' </summary>
        Public Class cMyCheckItem
            Public m_bSoldAsCondiment As Boolean
            Public m_dDiscount As Double
            Public m_dServiceCharge As Double
            Public m_dTax As Double
            Public m_dTotalValue As Double
            Public m_iQty As Integer
            Public m_lLineType As Long
            Public m_lLinkedPosLinkLineKey As Long
            Public m_lModifierNo As Long
            Public m_lOffset As Long
            Public m_lPosLinkLineKey As Long
            Public m_lPriceLevel As Long
            Public m_szDescription As String = String.Empty
        End Class

        Public Class cMyCheckDiscount
            Public m_dValue As Double
            Public Description As String = String.Empty
        End Class

    End Class

    ''' <summary>
    ''' m_szOrderID is empty whenever m_bError is set; on success it holds the ID that the later
    ''' table calls take.
    ''' </summary>
    Public Class cTableOpenTableResult
        Public m_bError As Boolean
        Public m_szCustomerName As String = String.Empty
        Public m_szError As String = String.Empty
        Public m_szOrderID As String = String.Empty
    End Class

    Public Class cTableUpdateStatusResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

End Class
