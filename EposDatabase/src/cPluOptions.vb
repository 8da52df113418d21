''' <summary>
''' An empty class with no members, base type or data.
''' </summary>
Public Class cPluOptions
End Class
