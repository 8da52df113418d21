Public Class cPluStockQtyBalance

    Public Class cEngine

        Public Class cBalanceRec

            Public m_bError As Boolean
            Public m_dBalance As Double
            Public m_szError As String

            ''' <summary>The balance left after the deduction.</summary>
            Public ReadOnly Property TotalBalance As Double
                Get
                    Return m_dBalance
                End Get
            End Property

            Public Enum eNotifyApiState
                None
                Disabled
                Enabled
                eNotOk
                Send_0
                Successful
            End Enum

        End Class

    End Class

    ''' <summary>A PLU's stock for the day: the balance brought forward and what was made, adjusted, sold and wasted since.</summary>
    Public Class cPluStockQtyBalanceRec

        Public m_lPluNo As Long
        Public m_dPrevBalance As Double
        Public m_dQuantityMade As Double
        Public m_dTotalAdjustments As Double
        Public m_dTotalSold As Double
        Public m_dTotalWasted As Double

        Public ReadOnly Property TotalBalance As Double
            Get
                Return m_dPrevBalance + m_dQuantityMade + m_dTotalAdjustments - m_dTotalSold - m_dTotalWasted
            End Get
        End Property

    End Class

End Class
