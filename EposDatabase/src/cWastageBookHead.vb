Public Class cWastageBookHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WastageBookHead")
    End Sub

    Public Class cWastageBookHeadRec

        Public m_dtBusdate As Date
        Public m_lClerkID As Long
        Public m_lReasonCode As Long
        Public m_szComments As String
        Public m_szReasonDesc As String

    End Class

End Class
