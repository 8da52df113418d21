Public Class cDocumentReference

    Public Enum eProcessedState
        eError
        eProcessed
        eWaiting
    End Enum

End Class
