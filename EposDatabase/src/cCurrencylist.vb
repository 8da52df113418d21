''' <summary>A currency: its ISO 4217 code and number, its symbol and name.</summary>
Public Class cCurrencylist

    Public Sub New(ByVal szCode As String, ByVal iNumericCode As Integer, ByVal szSymbol As String, ByVal szDescription As String)
        Code = szCode
        NumericCode = iNumericCode
        Symbol = szSymbol
        Description = szDescription
    End Sub

    Public ReadOnly Property Code As String
    Public ReadOnly Property NumericCode As Integer
    Public ReadOnly Property Symbol As String
    Public ReadOnly Property Description As String

End Class
