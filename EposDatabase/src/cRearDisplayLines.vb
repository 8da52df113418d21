''' <summary>
''' The two lines a rear (customer) display shows: each a text and, where shown, a value with its
''' currency symbol, laid out to the display's width by Format.
''' </summary>
Public Class cRearDisplayLines

    ''' <summary>
    ''' One display line's settings, kept until the next AddLine call replaces all of them. A line
    ''' never set formats as iWidth spaces.
    ''' </summary>
    Private Class cLine
        Public m_szText As String = String.Empty
        Public m_szCurrency As String = String.Empty
        Public m_iAlign As Integer
        Public m_dValue As Decimal
        Public m_bShowValue As Boolean
        Public m_bCentre As Boolean

        ''' <summary>The text left (iAlign 1: right, bCentre: centred), the value right-aligned after it.</summary>
        Public Function Format(ByVal iWidth As Integer) As String
            ' Always two decimals after the currency text: "$" with 3.5 gives "$3.50".
            Dim szValue As String = If(m_bShowValue, m_szCurrency & m_dValue.ToString("0.00"), String.Empty)
            ' Room left for the text after the value and one space. With width 20 and "$12.50",
            ' the room is 13; a value wider than the line leaves 0.
            Dim iRoom As Integer = Math.Max(0, iWidth - szValue.Length - If(szValue.Length > 0, 1, 0))
            Dim szText As String = If(m_szText.Length > iRoom, m_szText.Substring(0, iRoom), m_szText)
            ' With a value shown, alignment and centring are ignored. The text is padded to the
            ' room, then the space and value follow, filling exactly iWidth; a value too wide is
            ' cut to iWidth.
            If szValue.Length > 0 Then Return (szText.PadRight(iRoom) & " " & szValue).Substring(0, Math.Min(iWidth, iRoom + 1 + szValue.Length)).PadLeft(iWidth)
            ' "HELLO" at width 20 is padded left to 12 characters, 7 spaces then the text, and
            ' then right to 20.
            If m_bCentre Then Return szText.PadLeft((iWidth + szText.Length) \ 2).PadRight(iWidth)
            ' Any iAlign other than 1 gives left alignment.
            If m_iAlign = 1 Then Return szText.PadLeft(iWidth)
            Return szText.PadRight(iWidth)
        End Function
    End Class

    Private ReadOnly m_objLine1 As New cLine
    Private ReadOnly m_objLine2 As New cLine

    Private Shared Sub SetLine(ByVal objLine As cLine, ByVal szText As String, ByVal szCurrency As String, ByVal iAlign As Integer, ByVal dValue As Decimal, ByVal bShowValue As Boolean, ByVal bCentre As Boolean)
        ' Nothing is stored as empty text, so Format always has strings to measure.
        objLine.m_szText = If(szText, String.Empty)
        objLine.m_szCurrency = If(szCurrency, String.Empty)
        objLine.m_iAlign = iAlign
        objLine.m_dValue = dValue
        objLine.m_bShowValue = bShowValue
        objLine.m_bCentre = bCentre
    End Sub

    Public Sub AddLine1WithValue(ByVal szText As String, ByVal szCurrency As String, ByVal iAlign As Integer, ByVal dValue As Decimal, ByVal bShowValue As Boolean, ByVal bCentre As Boolean)
        SetLine(m_objLine1, szText, szCurrency, iAlign, dValue, bShowValue, bCentre)
    End Sub

    Public Sub AddLine2WithValue(ByVal szText As String, ByVal szCurrency As String, ByVal iAlign As Integer, ByVal dValue As Decimal, ByVal bShowValue As Boolean, ByVal bCentre As Boolean)
        SetLine(m_objLine2, szText, szCurrency, iAlign, dValue, bShowValue, bCentre)
    End Sub

    Public Function Line1(ByVal iWidth As Integer) As String
        Return m_objLine1.Format(iWidth)
    End Function

    Public Function Line2(ByVal iWidth As Integer) As String
        Return m_objLine2.Format(iWidth)
    End Function

End Class
