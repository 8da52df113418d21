''' <summary>
''' Sends one TCP job to a list of tills at once. Each till's exchange is announced by OnScanStart
''' and OnScanComplete; AllComplete follows when every exchange has ended.
''' </summary>
Public Class cMultiClient

    Public Event OnScanStart(ByVal sender As Object, ByVal e As ScanEventArgs)
    Public Event OnScanComplete(ByVal sender As Object, ByVal e As ScanEventArgs)
    Public Event AllComplete(ByVal sender As Object, ByVal bError As Boolean, ByVal szError As String)

    Public Class ScanEventArgs
        Inherits EventArgs
    End Class

End Class
