''' <summary>
''' A ListView whose font is set through three separate properties: name, size and style. Each
''' setter stores its own part, then asks cFonts.SharedFont for a font built from all three current
''' values and assigns it to Font. Theme and BeepDisabled are only stored here.
''' </summary>
Public Class SearchListView
    Inherits ListView
    Private m_szFontName As String = String.Empty
    ''' <summary>
    ''' Until FontName is set, the name stays empty and the size defaults to 10.
    ''' </summary>
    Private m_fFontSize As Single = 10
    Private m_eFontStyle As FontStyle = FontStyle.Regular

    ''' <summary>The face, size and style of the list's font; each one set rebuilds the font.</summary>
    Public Property FontName As String
        Get
            Return m_szFontName
        End Get
        Set(ByVal value As String)
            m_szFontName = value
            Me.Font = cFonts.SharedFont(m_szFontName, m_fFontSize, m_eFontStyle)
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return m_fFontSize
        End Get
        Set(ByVal value As Single)
            m_fFontSize = value
            Me.Font = cFonts.SharedFont(m_szFontName, m_fFontSize, m_eFontStyle)
        End Set
    End Property

    Public Property FontStyle As FontStyle
        Get
            Return m_eFontStyle
        End Get
        Set(ByVal value As FontStyle)
            m_eFontStyle = value
            Me.Font = cFonts.SharedFont(m_szFontName, m_fFontSize, m_eFontStyle)
        End Set
    End Property

    Public Property Theme As fsButton.Themes
    Public Property BeepDisabled As Boolean
End Class
