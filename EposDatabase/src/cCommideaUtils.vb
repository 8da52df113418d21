Public Class cCommideaUtils

    Public Class cGetIntegrationVersionResult
    End Class

End Class
