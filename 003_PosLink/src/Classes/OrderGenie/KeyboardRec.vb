' A keyboard record with an id, name and background colour, holding its pages in a list created
' with the object, which AddPage appends to in call order.
Imports CustomControl

Namespace Classes.OrderGenie
Public Class KeyboardRec
    Public Property id As Long
    Public Property name As String
    Public Property backgroundColourHex As String
    Public Property pages As List(Of KeyboardPageRec) = New List(Of KeyboardPageRec)

    Public Sub AddPage(objRec As KeyboardPageRec)
        Me.pages.Add(objRec)
    End Sub
End Class
End Namespace
