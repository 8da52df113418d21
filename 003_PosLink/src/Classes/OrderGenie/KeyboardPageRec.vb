' A numbered keyboard page whose item list is created with the object, so AddItem can append
' without a null check.
Namespace Classes.OrderGenie
Public Class KeyboardPageRec
    Public Property pageNo As Integer
    Public Property items As List(Of KeyboardItemRec) = New List(Of KeyboardItemRec)

    Public Sub AddItem(objRec As KeyboardItemRec)
        Me.items.Add(objRec)
    End Sub
End Class
End Namespace
