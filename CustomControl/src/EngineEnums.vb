Public Class EngineEnums
    Public Enum eNumRetCode
        ResultError
        ResultOK
        OK
        AppKill
        Success
    End Enum
End Class
