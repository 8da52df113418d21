''' <summary>
''' The till's client of the Logic Group loyalty host: members, sales, rewards and vouchers.
''' </summary>
Public Class cLogicGroupLoyalty

    Public Class cInitHostResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>A member looked up by card: the name, the host's data kept on the sale line and its transaction number.</summary>
    Public Class cGetMemberV1Result
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public ErrorCode As String = String.Empty
        Public Name As String = String.Empty
        Public TransNo As String = String.Empty
        Private m_szStringData As String = String.Empty

        ''' <summary>The host's member data as kept on the customer line.</summary>
        Public Function StringData() As String
            Return m_szStringData
        End Function
    End Class

    ''' <summary>The host's totals for a sale, printed on the receipt.</summary>
    Public Class cSaleTotals
        Public Property TransactionType As String = String.Empty
        Public Property TransactionDateTime As String = String.Empty
        Public Property TransactionID As String = String.Empty
        Public Property TransactionNumber As String = String.Empty
        Public Property DiscountAmount As Double
    End Class

    ''' <summary>
    ''' The host's answer to a sale: its promotions (on items and on the basket) and totals. The
    ''' answer travels on the sale line as StringData and is read back by DecodeString.
    ''' </summary>
    Public Class cOnSaleResult
        Public m_bError As Boolean
        Public m_bException As Boolean
        Public ErrorString As String = String.Empty
        Public m_arrItemPromos As New ArrayList
        Public m_arrBasketPromos As New ArrayList
        Public m_objTotals As cSaleTotals

        ''' <summary>The result as kept on the sale line (its totals, as JSON).</summary>
        Public ReadOnly Property StringData As String
            Get
                If m_objTotals Is Nothing Then Return String.Empty
                Return Newtonsoft.Json.JsonConvert.SerializeObject(m_objTotals)
            End Get
        End Property

        ''' <summary>Reads back what StringData kept; anything else leaves no totals.</summary>
        Public Sub DecodeString(ByVal szData As String)
            m_objTotals = Nothing
            If String.IsNullOrEmpty(szData) Then Exit Sub
            Try
                m_objTotals = Newtonsoft.Json.JsonConvert.DeserializeObject(Of cSaleTotals)(szData)
            Catch ex As Exception
                m_objTotals = Nothing
            End Try
        End Sub
    End Class

    Public Class cCancelSaleResult
        Public m_bError As Boolean
    End Class

    Public Class cRedeemVoucherResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_objValidVoucher As Reward
    End Class

    ''' <summary>A member's reward or voucher: its code, text and the host's data for the sale line.</summary>
    Public Class Reward
        Public Property Identifier As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property StringData As String = String.Empty
    End Class

End Class
