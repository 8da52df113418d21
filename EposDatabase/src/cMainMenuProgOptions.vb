''' <summary>The main menu's options a key can carry.</summary>
Public Class cMainMenuProgOptions

    ''' <summary>Lists the options (number and name; the number is the key's offset).</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        For Each eOption As eOptions In [Enum].GetValues(GetType(eOptions))
            If eOption = eOptions.None Then Continue For
            AddListItem(objList, CInt(eOption), EnumText(eOption))
        Next
    End Sub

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
