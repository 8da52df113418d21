' Codes and severities for log entries. Log writes a severity's name, not its number, in brackets
' before the text, except for Information, its default, which adds nothing, so renaming a member
' changes what later entries show.
Partial Public Class cLog

    Public Enum eLogCodes
        LicenseServerException
    End Enum

    Public Enum SeverityLevel
        _4_JustInformation
        Crash
        CriticalError
        Debug
        eAll
        eDebug
        eError
        eHigh
        eInformation
        eMedium
        eNetworkErr
        Err
        [Error]
        eSevere
        eWarning
        Exception
        exclamation
        Fatal
        High
        Information
        Informational
        Live
        MsgBox
        MsgBoxAndLog
        NOTIFY
        seError
        SeriousError
        seTrace
        SEV_ERROR
        Severe
        WARN
        Warning
    End Enum

End Class
