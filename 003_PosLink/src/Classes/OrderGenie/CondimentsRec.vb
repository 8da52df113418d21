' Holds one condiment group and its selectable items. AddDetail appends one item for each non-null
' keyboard detail record and creates the list on first use.
Namespace Classes.OrderGenie
Public Class CondimentsRec
	Public Property keyboardNo As Integer
	Public Property description As String
	Public Property kioskText As String
	Public Property minItems As Integer
	Public Property maxItems As Integer
	Public Property untilClear As Boolean
	Public Property condPLUs As List(Of CondPLUsRec)

	Public Sub AddDetail(objRec As EposDatabase.cKeyboardDetRec)
		If objRec IsNot Nothing Then
			If condPLUs Is Nothing Then
				condPLUs = New List(Of CondPLUsRec)
			End If

			Dim objCondPLU As New CondPLUsRec
			objCondPLU.pluNo = objRec.m_KeyOffset
			objCondPLU.pluDescription = objRec.KeyText
			objCondPLU.modifier = objRec.m_iModifier

			' A modifier of zero or below is stored as 1. For example, 0 becomes 1, while 3 stays
			' 3.
			If objCondPLU.modifier < 1 Then
				objCondPLU.modifier = 1
			End If

			condPLUs.Add(objCondPLU)
		End If
	End Sub
End Class

Public Class CondPLUsRec
	Public Property pluNo As Long
	Public Property pluDescription As String
	Public Property modifier As Integer
End Class
End Namespace
