Public Class cPluStockQtyBalance

    Public Class cEngine

        Public Class cBalanceRec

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
    End Class

End Class
