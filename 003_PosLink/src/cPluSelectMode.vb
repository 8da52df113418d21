' Tracks a pending PLU selection mode, its flags and data, and the keyboard that started it. Reset
' returns to None, re-enables that keyboard's sticky-key handling and clears the journal prompt.
Imports PosLink.EngineEnums
Imports EposDatabase.FunctionFlags
Imports CustomControl

Public Class cPluSelectMode
    Public m_eMode As EnumPluSelectMode
    Public m_bUseAdvanced As Boolean
    Public m_objFlags As cBaseFunctionFlags
    Public m_szData As String = String.Empty
    Public m_objFromKeyboard As KeyboardControl = Nothing

    Public Sub Reset(ByRef objJournal As CustomJournal)
        If m_eMode <> EnumPluSelectMode.None Then
            m_eMode = EnumPluSelectMode.None
            m_bUseAdvanced = False
            m_objFlags = Nothing
            m_szData = String.Empty
            ' Turns the keyboard's IgnoreSetStickeyKey flag back off before dropping the
            ' reference, so the keyboard does not keep ignoring sticky keys after the mode ends.
            If m_objFromKeyboard IsNot Nothing Then m_objFromKeyboard.IgnoreSetStickeyKey = False
            m_objFromKeyboard = Nothing
            If objJournal IsNot Nothing Then objJournal.SetMessage(False, String.Empty)
        End If
    End Sub

    Public Sub New()
        m_eMode = EnumPluSelectMode.None
        m_objFlags = Nothing
        m_szData = String.Empty
    End Sub

End Class
