''' <summary>
''' Pop-up list of items (number and description) to pick one from, with optional numeric keyboard.
''' </summary>
Partial Public Class frmSelectItem
    Private m_bPopupNumericKeyboard As Boolean
    Private m_colBackGround1 As Color
    Private m_colBackGround2 As Color
    Private m_szCol1Header As String
    Private m_szCol2Header As String
    Private m_colTitleColour As Color

    Public Sub New(ByVal bPopupNumericKeyboard As Boolean, ByVal colBackGround1 As Color, ByVal colBackGround2 As Color, ByVal szCol1Header As String, ByVal szCol2Header As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_bPopupNumericKeyboard = bPopupNumericKeyboard
        m_colBackGround1 = colBackGround1
        m_colBackGround2 = colBackGround2
        m_szCol1Header = szCol1Header
        m_szCol2Header = szCol2Header
    End Sub

    Public Property TitleColour() As Color
        Get
            Return m_colTitleColour
        End Get
        Set(ByVal value As Color)
            m_colTitleColour = value
        End Set
    End Property
End Class
