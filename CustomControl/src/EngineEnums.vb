Public Class EngineEnums
    Public Enum eNumRetCode As Short
        ResultOK
        ResultError
        AppKill
    End Enum
End Class
