''' <summary>
''' Keeps the time the till was last in use, under its application path.
''' </summary>
Public Class cLastActive
End Class
