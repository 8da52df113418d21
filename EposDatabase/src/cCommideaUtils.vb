Public Class cCommideaUtils

    Public Class cGetIntegrationVersionResult

        Public m_bOK As Boolean
        Public m_dIntegrationVersion As Double
        Public m_szError As String
        Public m_szFileUsed As String
        Public m_szManagerPIN As String
        Public m_szMerchantReceiptPath As String

    End Class

End Class
