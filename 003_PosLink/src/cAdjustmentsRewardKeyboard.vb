''' <summary>
''' State for a reward adjustments keyboard: whether it is shown, the mode to exit to, a title and
''' its display flags.
''' </summary>
Public Class cAdjustmentsRewardKeyboard
    Public m_bKeyboardShown As Boolean
    Public m_eExitToMode As EngineEnums.eMode
    Public m_szTitle As String = String.Empty
    Public m_ShowAdjustmentFlags As EposDatabase.FunctionFlags.cShowAdjustments
End Class
