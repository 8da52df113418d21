''' <summary>A keyboard group: a keyboard built from a group of PLUs, with its own look.</summary>
Public Class cKeyboardGroupsRec

    Public m_lGroupNo As Long
    Public Property Description As String = String.Empty
    Public m_ButtonColour As Color
    Public m_ButtonTextColour As Color
    Public m_eKeybTheme As CustomControl.fsButton.Themes
    Public m_szKeybFontName As String = String.Empty
    Public m_sKeybFontSize As Single
    Public m_eKeybFontStyle As FontStyle

    ''' <summary>
    ''' Fills the group from the recordset's current row; the cache in cKeyboardGroups calls it for
    ''' each row and keys the result by m_lGroupNo.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lGroupNo = objRs.LongValue("GroupNo")
        Description = objRs.StringValue("Description")
        ' Colours are stored as ARGB integers, so a stored 0 gives transparent black.
        m_ButtonColour = Color.FromArgb(objRs.IntValue("ButtonColour"))
        m_ButtonTextColour = Color.FromArgb(objRs.IntValue("ButtonTextColour"))
        m_eKeybTheme = CType(objRs.IntValue("KeybTheme"), CustomControl.fsButton.Themes)
        m_szKeybFontName = objRs.StringValue("KeybFontName")
        m_sKeybFontSize = CSng(objRs.DoubleValue("KeybFontSize"))
        ' The style is stored as the FontStyle flags integer, so 3 reads as Bold plus Italic.
        m_eKeybFontStyle = CType(objRs.IntValue("KeybFontStyle"), FontStyle)
    End Sub

End Class
