' Groups PLUs under menu levels keyed by sales group. ProcessItem finds or creates the child level
' for a sales group, then passes the item to it along with the shared tracking lists.
Namespace Classes.OrderGenie
Public Class MenuLevelRec
	Public Property menuLevelNo As Long
	Public Property menuLevelName As String
	Public Property menuLevelSequence As Long
	Public Property menuLevels As List(Of MenuLevelsRec)

	Public Sub ProcessItem(objSalesGroupRec As EposDatabase.cSalesGroupRec, objPosPLUItem As EposDatabase.cPluRec, ByRef arrAddedItems As SortedList, ByRef arrAllPlus As SortedList, arrPlusMaster As Dictionary(Of Long, PlusRec))
		Dim objMenuLevelsRec As MenuLevelsRec

		If menuLevels Is Nothing Then
			menuLevels = New List(Of MenuLevelsRec)
		End If

		' Matching is on the sales group number, so repeated calls for one group reuse a single
		' child level. A new level also takes that number as its sequence.
		objMenuLevelsRec = menuLevels.Find(Function(p) p.menuLevelNo = objSalesGroupRec.m_iSalesGroup)

		If objMenuLevelsRec Is Nothing Then
			objMenuLevelsRec = New MenuLevelsRec With {.menuLevelNo = objSalesGroupRec.m_iSalesGroup, .menuLevelName = objSalesGroupRec.Description, .menuLevelSequence = objSalesGroupRec.m_iSalesGroup}
			menuLevels.Add(objMenuLevelsRec)
		End If

		objMenuLevelsRec.ProcessItem(objPosPLUItem, arrAddedItems, arrAllPlus, arrPlusMaster)
	End Sub

End Class
End Namespace
