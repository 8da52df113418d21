Public Class cMainMenuProgOptions

    Public Enum eOptions
        None
        Abort
        AccessTeamviewer
        BreakIn
        BreakInOut
        BreakOut
        ClearEntry
        ClockOn
        Digit0
        Digit1
        Digit2
        Digit3
        Digit4
        Digit5
        Digit6
        Digit7
        Digit8
        Digit9
        [Exit]
        ExitProgram
        Lock
        LockTerminal
        Logon
        Programming
        ProgrammingMode
        QuantityKey
        RemoteSupport
        ReportMode
        ReportsMode
        SalesMode
        Shutdown
        ShutDownPosLink
        SupportBox
        VoidEntry
    End Enum

End Class
