Public Class ButtonOptionsList
    Inherits UserControl
    Public Enum enumKeyTypes
        ePLU
        None
        PLU
    End Enum

    Public Class ButtonOptionEventArgs
        Inherits EventArgs
        Public Property OptionsButton As cButtonOptionsListSection.cButtonOptionsRow.cButtonOptionsItem
    End Class

    Public Class cButtonOptionsGroup
        Public Class cGroup
            Public m_arrButtons As New ArrayList
            Public m_szGUID As String
            Public m_objSelected As Object
        End Class

        Public m_objSection As Object
    End Class

    Public Class cButtonOptionsListSection
        Public Class cButtonOptionsRow
            Public Class cButtonOptionsItem
                Public Property FontName As Object
                Public Property FontSize As Object
                Public Property KeyOffset As Object
                Public Property KeyText As Object
                Public m_bDefault As Boolean
                Public m_bFontBold As Boolean
                Public m_ButtonColour As Object
                Public m_dFactorPrice As Double
                Public m_eImagePosition As Object
                Public m_iFactor As Integer
                Public m_iFontSize As Integer
                Public m_iModifier As Integer
                Public m_lKeysRight As Long
                Public m_lOffset As Long
                Public m_szFontName As String
                Public m_TextColor As Object
                Public Property OptionsGroup As Object
                Public Property OverridePLUPrice As Object
                Public m_szImageFileName As String
                Public m_bSelected As Boolean
                Public m_lButtonNo As Long
            End Class

            Public m_arrCols As New ArrayList
        End Class

        Public Property BackColour As Object
        Public Property FontName As Object
        Public Property FontSize As Object
        Public Property FreeItems As Object
        Public Property GroupTitle As Object
        Public Property ImagePosition As Object
        Public m_bFontBold As Boolean
        Public Property OutPutNoWhenChanging As Object
        Public Property TextColor As Object
        Public Property UseSectionCounters As Object
        Public m_arrRows As New ArrayList
    End Class

    Public Class cGetSelectedResult
        Public m_arrSelected As New ArrayList
        Public m_objSelectedSection As Object
    End Class

    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonTextColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property ButtonWidth As Integer
    Public Property Cols As Integer
    Public Property DefaultFontBold As Boolean
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property HeaderItemHeight As Single
    Public Property HilightForeColour As Color
    Public Property ItemPadding As Integer
    Public Property ListItemHeight As Single
    Public Property ProgramMode As Boolean
    Public Property ScrollButtonSize As Integer
    Public Property TopIndex As Long
End Class
