Public Class cFunctions
    Inherits cRecordset

    Public Class cFunctionKeyTypes

        Public m_bIsToggleKey As Boolean
        Public m_bNeedsCurrentTransaction As Boolean
        Public m_bProgramming As Boolean
        Public m_bReportsScreen As Boolean
        Public m_szDescription As String

    End Class

    Public Enum eFileTypes
        eAutoDis
    End Enum

    Public Enum ePageKeys
        eDown
        eNextPageKey
        ePage1
        ePage10
        ePage11
        ePage12
        ePage13
        ePage14
        ePage15
        ePage16
        ePage17
        ePage18
        ePage19
        ePage2
        ePage20
        ePage21
        ePage3
        ePage4
        ePage5
        ePage6
        ePage7
        ePage8
        ePage9
        ePrevPageKey
        eUp
        namExit
        NextPage
        PreviousPage
        PrevPage
    End Enum

    Public Class FunctionKey
    End Class

    Public Enum ScreenType
        _Unknown
        BackOffice
        BatchReports
        eBackoffice
        eMainMenuKeyboardSetup
        EposKeys
        eReportsKeyboard
        Functions
        Keyboards
        MainMenuOptions
        ManagerScreens
        Program
        QuickServiceKeyboard
        SalesGroups
        ScreenTypeKeybGroup
        SingleMenu
        stGeneralKeyb
        SystemLastScreen
        SystemSettings
    End Enum

End Class
