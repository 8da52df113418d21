Public Class cHTTPListener

    Public Event OnData(ByVal sender As Object, ByRef e As HttpListenerEventArgs)

    Public Class HttpListenerEventArgs
        Inherits EventArgs

        Public ContentType As String
        Public DataBits As String
    End Class

    Public Class cStartResult

        Public m_bError As Boolean
        Public m_szError As String
    End Class

End Class
