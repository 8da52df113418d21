''' <summary>The main menu's options a key can carry.</summary>
Public Class cMainMenuProgOptions

    ''' <summary>Lists the options (number and name; the number is the key's offset).</summary>
    Public Sub InitListView(ByVal objList As Object)
        StartList(objList)
        Dim arrListed As New List(Of Integer)
        For Each eOption As eOptions In [Enum].GetValues(GetType(eOptions))
            If eOption = eOptions.None OrElse arrListed.Contains(CInt(eOption)) Then Continue For
            arrListed.Add(CInt(eOption))
            AddListItem(objList, CInt(eOption), EnumText(eOption))
        Next
    End Sub

    ''' <summary>The options; the main menu's keys are shown by one name of an option and run by another, which share its value.</summary>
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
        Lock
        Logon
        Programming
        QuantityKey
        RemoteSupport
        ReportsMode
        SalesMode
        Shutdown
        SupportBox
        VoidEntry
        ExitProgram = [Exit]
        LockTerminal = Lock
        ProgrammingMode = Programming
        ReportMode = ReportsMode
        ShutDownPosLink = Shutdown
    End Enum

End Class
