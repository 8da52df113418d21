Namespace SoapApis

    Public Class cProxy

        Public Class cGetProxyResult

            Public m_bDisableKeepAliveOnWebServices As Boolean
            Public m_bOK As Boolean
            Public m_bSendDataInChunksOnWebServices As Boolean
        End Class

    End Class

End Namespace
