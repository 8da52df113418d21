''' <summary>
''' Weighed-item helpers that the engine calls when it sells by weight: CalcPriceToPay and
''' WeightString.
''' </summary>
Public Class cNWMLFunctions

    ''' <summary>
    ''' The price to pay for a line: the unit price times the quantity, and times the weight when
    ''' the item was weighed (the price is then per unit of weight). The result is rounded to the
    ''' nearest penny, halves away from zero, so 0.250 at 4.50 gives 1.13.
    ''' </summary>
    Public Shared Function CalcPriceToPay(ByVal dWeight As Double, ByVal dQty As Double, ByVal dPrice As Double) As Double
        Dim dTotal As Double = dPrice * dQty
        If dWeight <> 0 Then dTotal *= dWeight
        Return Math.Round(dTotal, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' The line printed above a weighed item, for example "0.250 kg @ £4.50/kg". The weight is
    ''' shown in szWeightFormat ("#0.000" when none is given) and only when there is one; the unit
    ''' name follows the weight and the price when it is given.
    ''' </summary>
    Public Shared Function WeightString(ByVal dWeight As Double, ByVal dPrice As Double, ByVal szWeightFormat As String,
                                        ByVal szCurrencySymbol As String, ByVal szWeightUnit As String) As String
        If String.IsNullOrEmpty(szWeightFormat) Then szWeightFormat = "#0.000"
        szWeightUnit = If(szWeightUnit, String.Empty).Trim()
        Dim szPrice As String = If(szCurrencySymbol, String.Empty) & dPrice.ToString("0.00")
        If szWeightUnit.Length > 0 Then szPrice &= "/" & szWeightUnit
        If dWeight = 0 Then Return "@ " & szPrice
        Return (dWeight.ToString(szWeightFormat) & " " & szWeightUnit).Trim() & " @ " & szPrice
    End Function

End Class
