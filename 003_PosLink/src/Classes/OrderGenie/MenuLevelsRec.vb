' Decides whether a PLU joins a menu level. Condiments are skipped, and unpriced items go only
' into the all-PLUs list. Priced items are added once to the level and to both shared lists.
Namespace Classes.OrderGenie
Public Class MenuLevelsRec
	Public Property menuLevelNo As Long
	Public Property menuLevelName As String
	Public Property menuLevelSequence As Long
	Public Property plus As List(Of Long)

	Public Sub ProcessItem(objPosPLUItem As EposDatabase.cPluRec, ByRef arrAddedItems As SortedList, ByRef arrAllPlus As SortedList, arrPlusMaster As Dictionary(Of Long, PlusRec))
		If objPosPLUItem.TreatAsCondiment = True Then
			'''' Condiment PLUs are now not required in the Plus element.
		Else
			' Items count as priced by default. Their master record's HasPrices result decides
			' only when zero-price sale is disallowed and the master dictionary holds the PLU.
			Dim bPosPLUHasPrices As Boolean = True

			If objPosPLUItem.m_bAllowZeroPriceSale = False Then
				If arrPlusMaster.ContainsKey(objPosPLUItem.m_lPluNo) = True Then
					Dim objSalesRestrictionPlusRec As PosLink.Classes.OrderGenie.PlusRec = arrPlusMaster(objPosPLUItem.m_lPluNo)
					bPosPLUHasPrices = objSalesRestrictionPlusRec.HasPrices
				End If
			End If

			If bPosPLUHasPrices = False Then
				If arrAllPlus.ContainsKey(objPosPLUItem.m_lPluNo) = False Then
					arrAllPlus.Add(objPosPLUItem.m_lPluNo, objPosPLUItem)
				End If
			Else
				If plus Is Nothing Then
					plus = New List(Of Long)
				End If

				' The level keeps each PLU once. SortedList.Add throws on an existing key, so each
				' shared list is checked first, because another level may already hold the PLU.
				If plus.Contains(objPosPLUItem.m_lPluNo) = False Then
					plus.Add(objPosPLUItem.m_lPluNo)

					If arrAddedItems.ContainsKey(objPosPLUItem.m_lPluNo) = False Then
						arrAddedItems.Add(objPosPLUItem.m_lPluNo, objPosPLUItem)
					End If

					If arrAllPlus.ContainsKey(objPosPLUItem.m_lPluNo) = False Then
						arrAllPlus.Add(objPosPLUItem.m_lPluNo, objPosPLUItem)
					End If
				End If
			End If
		End If
	End Sub

End Class
End Namespace
