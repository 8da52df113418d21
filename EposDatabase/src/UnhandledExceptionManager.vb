Public Class UnhandledExceptionManager

    Public Shared Event AfterExceptionCaused(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event BeforeExceptionCaused(ByVal sender As Object, ByVal e As EventArgs)

End Class
