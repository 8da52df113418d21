Namespace SoapApis

    Public Class cProxy

        Public Class cGetProxyResult
        End Class

    End Class

End Namespace
