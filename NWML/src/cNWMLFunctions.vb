''' <summary>
''' Weighed-item helpers that the engine calls when it sells by weight: CalcPriceToPay and
''' WeightString.
''' </summary>
Public Class cNWMLFunctions

End Class
