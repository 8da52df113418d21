''' <summary>
''' Carries a result code, display text, a reference, a numeric value, journal text with an offset
''' and follow-up flags (such as function bar reset or form focus), all returned together as one
''' value.
''' </summary>
Public Structure KEYRETURN_STRUCT

    Dim szText As String
    Dim szReference As String
    Dim iRetCode As EngineEnums.eNumRetCode
    Dim bResetFunctionBarPage As Boolean
    Dim bLockTerminalOccured As Boolean
    Dim bCoversEntered As Boolean
    Dim bIgnoreEventsDispatch As Boolean
    Dim bChainSellLists As Boolean
    Dim bMakeFormFocus As Boolean
    Dim dRetValue As Double
    Dim szJournalText As String
    Dim lJournalOffset As Long

    Dim bShowTextIfOKResult As Boolean
    Dim szMsgBoxTitleText As String
End Structure
