''' <summary>The log kinds of the till's background work, and a log call taking them.</summary>
Public Class cEpos

    ''' <summary>Threads that send sales, receipts and files in the background.</summary>
    Public Const LOGTYPE_BACKGROUND_TASK As cLog.eLogType = cLog.eLogType.eGeneral
    ''' <summary>Threads that resend failed vouchers and requests for printing.</summary>
    Public Const LOGTYPE_PRINT_MESSAGE As cLog.eLogType = cLog.eLogType.Printing

    Public Shared Sub Log(ByVal szAppPath As String, ByVal eType As cLog.eLogType, ByVal szText As String, Optional ByVal eSeverity As cLog.SeverityLevel = cLog.SeverityLevel.Information)
        cLog.Log(szAppPath, eType, szText, eSeverity)
    End Sub

End Class
