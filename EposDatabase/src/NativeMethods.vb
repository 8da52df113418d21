Public Class NativeMethods

    Public Enum ICMPStatusEnum
        BadRoute
        Success
    End Enum

End Class
