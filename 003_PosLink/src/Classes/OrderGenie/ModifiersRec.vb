' Plain data record for a modifier: number, name, factor, and prefix and suffix text.
Namespace Classes.OrderGenie
Public Class ModifiersRec
	Public Property modifierNo As Long
	Public Property modifierName As String
	Public Property modifierFactor As Double
	Public Property itemPrefix As String
	Public Property itemSuffix As String
End Class
End Namespace
