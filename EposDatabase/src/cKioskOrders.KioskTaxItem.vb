Partial Public Class cKioskOrders

    Partial Public Class cKioskOrdersRec

        ''' <summary>
        ''' One tax line of a kiosk order: the tax number, the tax due and the rate, both in
        ''' hundredths.
        ''' </summary>
        Public Class cKioskTaxItem
            Public m_lTaxID As Long
            Public m_iTaxAmount As Integer
            Public m_iTaxRate As Integer
        End Class

    End Class

End Class
