' Tracks a pending journal selection mode with its function flags and data string. Reset returns
' the mode to None and clears the journal prompt.
Imports PosLink.EngineEnums
Imports EposDatabase.FunctionFlags
Imports CustomControl

Public Class cJournalSelectMode
    Public m_eMode As EnumJournalSelectMode
    Public m_objFlags As cBaseFunctionFlags
    Public m_szData As String = String.Empty

    ''' <summary>
    ''' Does nothing when the mode is already None, so repeated Reset calls leave the journal
    ''' message untouched. A Nothing journal is allowed.
    ''' </summary>
    Public Sub Reset(ByRef objJournal As CustomJournal)
        If m_eMode <> EnumJournalSelectMode.None Then
            m_eMode = EnumJournalSelectMode.None
            m_objFlags = Nothing
            m_szData = String.Empty
            If objJournal IsNot Nothing Then objJournal.SetMessage(False, String.Empty)
        End If
    End Sub

    Public Sub New()
        m_eMode = EnumJournalSelectMode.None
        m_objFlags = Nothing
        m_szData = String.Empty
    End Sub
End Class
