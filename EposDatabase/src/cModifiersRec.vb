Public Class cModifiersRec
End Class
