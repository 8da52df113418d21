''' <summary>Stock units as the count sheets show them.</summary>
Public Class cStockTakingUnits

    ''' <summary>A unit with its size ("70 CL", "1 EACH"); szDefault when it has neither.</summary>
    Public Function FormatUnit(ByVal dSize As Double, ByVal szUnit As String, ByVal szDefault As String) As String
        szUnit = If(szUnit, String.Empty).Trim
        If dSize = 0 AndAlso szUnit.Length = 0 Then Return szDefault
        Dim szSize As String = dSize.ToString("0.###", Globalization.CultureInfo.InvariantCulture)
        Return (szSize & " " & szUnit).Trim
    End Function

End Class
