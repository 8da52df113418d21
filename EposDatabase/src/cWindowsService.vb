Public Class cWindowsService

    Public Event ServiceStateChanged(ByVal sender As Object, szState As String)

End Class
