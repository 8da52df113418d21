Public Class cUDPServer

    Public Class cPumpQueItem
    End Class

End Class
