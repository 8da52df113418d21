''' <summary>
''' Declares a type with no members, fields or behaviour of its own.
''' </summary>
Public Class CornersProperty
End Class
