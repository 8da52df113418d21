Public Class cPluStockQtyBalance

    Public Class cEngine

        Public Class cBalanceRec

            Public m_bError As Boolean
            Public m_dBalance As Double
            Public m_szError As String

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

    Public Class cPluStockQtyBalanceRec

        Public m_lPluNo As Long

    End Class

End Class
