' Holds a PLU's sale price and condiment price for one modifier. A record counts as priced when
' either amount is non-zero.
Namespace Classes.OrderGenie
Public Class PluPricesRec
	Public Property modifierNo As Long
	Public Property price As Decimal
	Public Property condimentprice As Decimal

	Public Function HasPriceForModifier(iModNo As Integer) As Boolean
		' A matching modifier alone is not enough. For example, modifier 2 with both prices at 0
		' returns False.
		If modifierNo = iModNo Then
			If price <> 0 Then
				Return True
			End If

			If condimentprice <> 0 Then
				Return True
			End If
		End If

		Return False
	End Function

	Public Function HasPrices() As Boolean
		If price <> 0 Then
			Return True
		End If

		If condimentprice <> 0 Then
			Return True
		End If

		Return False
	End Function
End Class
End Namespace
