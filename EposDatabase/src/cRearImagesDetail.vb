Public Class cRearImagesDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("RearImagesDetail")
    End Sub

    Public Class cRearImagesDetailRec

        Public m_iDurationSeconds As Integer
        Public m_lOffset As Long
        Public m_szImageName As String

    End Class

End Class
