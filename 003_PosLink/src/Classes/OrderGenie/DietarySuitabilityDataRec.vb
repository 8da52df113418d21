' Plain data record pairing a dietary suitability number with its name.
Namespace Classes.OrderGenie
Public Class DietarySuitabilityDataRec
	Public Property dietarySuitabilityNo As Long
	Public Property dietarySuitabilityName As String
End Class
End Namespace
