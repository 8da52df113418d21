Partial Public Class cPrinting

    ''' <summary>
    ''' The outcome of a status change sent to the kitchen screens.
    ''' </summary>
    Public Class cKVResult
    End Class

End Class
