Partial Public Class NativeMethods

    Public Class FreeDiskSpaceMBResult

        Public m_bError As Boolean
        Public m_dFreeMB As Double

    End Class

    Public Class ICMPReplyStructure
    End Class

    Public Enum ICMPStatusEnum
        BadRoute
        Success
    End Enum

    Public Class SendMsg
    End Class

    Public Enum SHOW_WINDOW
        SW_MINIMIZE
        SW_SHOWMAXIMIZED
    End Enum

    Public Class SYSTEM_POWER_STATUS_EX
    End Class

    Public Class Win32
    End Class

    Public Class Win64
    End Class

    <Flags> Public Enum WindowLongFlags
        GWL_STYLE = 1
    End Enum

    Public Enum WTS_CONNECTSTATE_CLASS
        WTSActive
    End Enum

    Public Enum WTS_INFO_CLASS
        WTSClientAddress
        WTSClientDirectory
        WTSClientDisplay
        WTSDomainName
        WTSUserName
    End Enum

End Class
