' Pairs an allergen number with its name for the exported menu data.
Namespace Classes.OrderGenie
Public Class AllergenDataRec
    Public Property allergenNo As Long
    Public Property allergenName As String
End Class
End Namespace
