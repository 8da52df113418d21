Public Class cSteltronicOrdersDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("SteltronicOrdersDet")
    End Sub

    Public Class cSteltronicOrdersDetRec

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eLineType
            None
        End Enum

    End Class

End Class
