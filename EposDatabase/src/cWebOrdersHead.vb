Public Class cWebOrdersHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WebOrdersHeader")
    End Sub

    Public Class cWebOrderHeadRec

        Public m_lCurrentTransNo As Long
        Public m_szTransactionGuid As String

    End Class

    Public Enum eAPIOrderStatus
        Paid
    End Enum

    Public Enum eAPIStatus
        eError
        eNotSent
        eSent
        Failed
        NotSent
        Sent
    End Enum

    Public Enum eWebOrderStatus
        eProcessingComplete
    End Enum

End Class
