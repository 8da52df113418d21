Partial Public Class cPrintDocument

    ''' <summary>
    ''' The outcome of closing a printer's socket.
    ''' </summary>
    Public Class cCloseSocketResult
    End Class

End Class
