Public Class cSteltronicOrdersHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("SteltronicOrdersHead")
    End Sub

    Public Class cAddOrderResult
    End Class

    Public Class cSteltronicOrdersHeadRec

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eStatusCode
            None
        End Enum

    End Class

End Class
