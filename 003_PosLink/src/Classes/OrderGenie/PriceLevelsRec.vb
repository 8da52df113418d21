' Holds one price level's per-modifier prices for a PLU. AddPrice rebuilds the list from a POS
' price record, and the HasPrices checks scan it for a non-zero entry.
Namespace Classes.OrderGenie
Public Class PriceLevelsRec
	Public Property priceLevelNo As Long
	Public Property pluPrices As List(Of PluPricesRec)

	Public Function HasPrices() As Boolean
		If pluPrices IsNot Nothing Then
			For Each objPluPricesRec As PluPricesRec In pluPrices
				If objPluPricesRec.HasPrices = True Then
					Return True
				End If
			Next
		End If

		Return False
	End Function

	Public Function HasPriceForModifier(iModNo As Integer) As Boolean
		If pluPrices IsNot Nothing Then
			For Each objPluPricesRec As PluPricesRec In pluPrices
				If objPluPricesRec.HasPriceForModifier(iModNo) = True Then
					Return True
				End If
			Next
		End If

		Return False
	End Function

	Public Sub AddPrice(objPosPriceRec As EposDatabase.cPluPricesRec, allowZeroPrice As Boolean, objMasterPlusRec As PlusRec)
		' Each call replaces any earlier prices rather than appending to them.
		pluPrices = New List(Of PluPricesRec)

		Dim objPluPricesRec As PluPricesRec
		Dim objPosModifiers As EposDatabase.cModifiers = New EposDatabase.cModifiers

		' Modifiers 1 to 18 are scanned. A modifier is skipped when a master record is given and
		' lacks it, when the cache has no entry for it, or when its factor is not positive.
		For iModifierNo As Integer = 1 To 18
			Dim addPrice As Boolean = True

			If objMasterPlusRec IsNot Nothing Then
				If objMasterPlusRec.HasModifier(iModifierNo) = False Then
					addPrice = False
				End If
			End If

			If addPrice = True Then
				Dim objPosModifiersRec As EposDatabase.cModifiersRec = objPosModifiers.FindCache(iModifierNo)

				If objPosModifiersRec IsNot Nothing Then
					If objPosModifiersRec.Factor > 0 Then
						' Without a price record, only modifier 1 can get an entry, with zero
						' prices, and only if zero-price sale is allowed.
						If objPosPriceRec Is Nothing Then
							If allowZeroPrice = True And iModifierNo = 1 Then
								objPluPricesRec = New PluPricesRec With {.modifierNo = iModifierNo, .price = 0, .condimentprice = 0}
								pluPrices.Add(objPluPricesRec)
							End If
						Else
							Dim dCondimentPrice As Double = objPosPriceRec.CondimentPrice(iModifierNo)

							' With this option set, the condiment price copies the sale price. For
							' example, a sale price of 2.50 gives a condiment price of 2.50,
							' whatever was stored.
							If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.POSLINK_CONDIMENTPRICE_EQUALTO_SALEPRICE) = True Then
								dCondimentPrice = objPosPriceRec.Price(iModifierNo)
							End If

							If objPosPriceRec.Price(iModifierNo) <> 0 OrElse dCondimentPrice <> 0 Then
								objPluPricesRec = New PluPricesRec With {.modifierNo = iModifierNo, .price = objPosPriceRec.Price(iModifierNo), .condimentprice = dCondimentPrice}
								pluPrices.Add(objPluPricesRec)
							ElseIf allowZeroPrice = True And iModifierNo = 1 Then
								objPluPricesRec = New PluPricesRec With {.modifierNo = iModifierNo, .price = objPosPriceRec.Price(iModifierNo), .condimentprice = dCondimentPrice}
								pluPrices.Add(objPluPricesRec)
							End If
						End If
					End If
				End If
			End If
		Next
	End Sub
End Class
End Namespace
