Public Class ReportViewColData
    Public Sub New()
    End Sub

    Public Sub New(ByVal szText As String, ByVal objColInfo As ReportViewCol)
        Text = szText
        CollInfo = objColInfo
    End Sub

    ''' <summary>The column the text stands in.</summary>
    Public Property CollInfo As ReportViewCol
    Public Property Text As String = String.Empty

    ''' <summary>The text read as a number (0 when it is not one); currency signs and spaces are ignored.</summary>
    Public ReadOnly Property DoubleValue As Double
        Get
            Dim dValue As Double = 0
            Dim objCulture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
            Dim szText As String = If(Text, String.Empty).Replace(objCulture.NumberFormat.CurrencySymbol, String.Empty).Trim()
            If Double.TryParse(szText, Globalization.NumberStyles.Any, objCulture, dValue) Then Return dValue
            Return 0
        End Get
    End Property

    Public ReadOnly Property LongValue As Long
        Get
            Return CLng(Math.Round(DoubleValue))
        End Get
    End Property
End Class
