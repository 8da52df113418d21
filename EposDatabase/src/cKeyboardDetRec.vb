''' <summary>A key of a keyboard (or function bar, payment, program ... keyboard): its place, look, type and what it sells or does.</summary>
Public Class cKeyboardDetRec

    Public m_bIgnoreCondiments As Boolean
    Public m_bOverridePrice As Boolean
    Public m_dPrice As Double
    Public m_iModifier As Integer
    Public m_iPriceLevel As Integer
    Public m_iPromptGroup As Integer
    Public m_lPrintGroup As Long
    Public m_szImageFileName As String = String.Empty
    Public m_szItemData As String = String.Empty
    Public m_ID As Long
    Public m_KeyboardNo As Long
    Public m_PageNo As Integer
    Public m_KeyCol As Integer
    Public m_KeyRow As Integer
    Public m_KeysRight As Integer = 1
    Public m_KeysDown As Integer = 1
    Public m_TextColour As Integer
    Public m_KeyColour As Integer
    Public m_KeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes
    Public m_KeyOffset As Long
    Public m_SecurityEnabled As Boolean
    Public m_SecurityGroups As String = String.Empty
    Public m_BtnImagePos As CustomControl.Theme.ImagePosition
    Public m_FontFamily As String = String.Empty
    Public m_FontSize As Single
    Public m_FontStyle As FontStyle
    Public m_UseItemDescription As Boolean
    Public m_eTextAlignment As CustomControl.Theme.TextAlignment = CustomControl.Theme.TextAlignment.Center
    Public Property KeyText As String = String.Empty
    ''' <summary>The key's button group (ButtonGroupNo), which count-down keys share; a PLU key with none counts down with its PLU's group, looked up when asked.</summary>
    Public Property CountDownGroup As Long
        Get
            If m_lCountDownGroup = 0 AndAlso m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu Then Return cPLUCountDownGroupsDet.FindGroupForPLU(m_KeyOffset)
            Return m_lCountDownGroup
        End Get
        Set(ByVal value As Long)
            m_lCountDownGroup = value
        End Set
    End Property
    Private m_lCountDownGroup As Long
    ''' <summary>What the key carries for the engine (a voucher or reward number ...), not kept in the table.</summary>
    Public Property ItemData As Object
    Public Property UserID As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_ID = objRs.LongValue("ID")
        m_KeyboardNo = objRs.LongValue("KeyboardNo")
        m_PageNo = objRs.IntValue("PageNo")
        m_KeyCol = objRs.IntValue("KeyCol")
        m_KeyRow = objRs.IntValue("KeyRow")
        m_KeysRight = Math.Max(1, objRs.IntValue("KeysRight"))
        m_KeysDown = Math.Max(1, objRs.IntValue("KeysDown"))
        m_TextColour = objRs.IntValue("TextColour")
        m_KeyColour = objRs.IntValue("KeyColour")
        m_KeyType = CType(objRs.IntValue("KeyType"), CustomControl.KeyboardControl.cButton.enumKeyTypes)
        KeyText = objRs.StringValue("KeyText")
        m_KeyOffset = objRs.LongValue("KeyOffset")
        m_SecurityEnabled = objRs.BoolValue("SecurityEnabled")
        m_SecurityGroups = objRs.StringValue("SecurityGroups")
        m_BtnImagePos = CType(objRs.IntValue("BtnImagePos"), CustomControl.Theme.ImagePosition)
        m_szImageFileName = objRs.StringValue("ImageFileName")
        m_FontFamily = objRs.StringValue("FontFamily")
        m_FontSize = CSng(objRs.DoubleValue("FontSize"))
        m_FontStyle = CType(objRs.IntValue("FontBold"), FontStyle)
        m_UseItemDescription = objRs.BoolValue("UseItemDescription")
        m_eTextAlignment = CType(objRs.IntValue("TextAlignment"), CustomControl.Theme.TextAlignment)
        m_iModifier = objRs.IntValue("Modifier")
        m_iPromptGroup = objRs.IntValue("PromptGroup")
        CountDownGroup = objRs.LongValue("ButtonGroupNo")
    End Sub

    ' A hand-held quarter screen shows a page of the full keyboard as four sectors, two across and two
    ' down, each iCols columns by iRows rows.

    ''' <summary>The hand-held page the key falls on: its full page's four sectors in turn.</summary>
    Public Function Sector(ByVal iRows As Integer, ByVal iCols As Integer) As Integer
        Return (m_PageNo - 1) * 4 + (((m_KeyRow - 1) \ iRows) Mod 2) * 2 + ((m_KeyCol - 1) \ iCols) Mod 2 + 1
    End Function

    Public Function SectorCol(ByVal iCols As Integer) As Integer
        Return (m_KeyCol - 1) Mod iCols + 1
    End Function

    Public Function SectorRow(ByVal iRows As Integer) As Integer
        Return (m_KeyRow - 1) Mod iRows + 1
    End Function

    ''' <summary>
    ''' Whether a hand-held, which lays keys out one cell each, shows the key: never a key not set, a page key
    ''' only with bPageKeys, a key wider or taller than one cell only with bLargeKeys.
    ''' </summary>
    Public Function HandHeldIncludeKey(ByVal bPageKeys As Boolean, Optional ByVal bLargeKeys As Boolean = False) As Boolean
        If m_KeyType < 1 Then Return False
        Select Case m_KeyType
            Case CustomControl.KeyboardControl.cButton.enumKeyTypes.NextPageKey, CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageKey,
                 CustomControl.KeyboardControl.cButton.enumKeyTypes.typPageKeys, CustomControl.KeyboardControl.cButton.enumKeyTypes.PageKeys,
                 CustomControl.KeyboardControl.cButton.enumKeyTypes.eNextPage, CustomControl.KeyboardControl.cButton.enumKeyTypes.TYPE_NEXT_PAGE,
                 CustomControl.KeyboardControl.cButton.enumKeyTypes.ePageDownDummyKey
                If Not bPageKeys Then Return False
        End Select
        Return bLargeKeys OrElse (m_KeysRight <= 1 AndAlso m_KeysDown <= 1)
    End Function

End Class
