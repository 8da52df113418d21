Public Class cFiscalisationVatId

    Public Class cFiscalisationVatIdRec

        Public m_bError As Boolean
        Public m_dRate As Double
        Public m_lId As Long
        Public m_szError As String

    End Class

End Class
