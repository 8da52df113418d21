''' <summary>
''' One location's number and description, copied from a row's LocationNo and Description columns.
''' </summary>
Public Class cLocationsRec

    Public m_lLocationNo As Long
    Public m_szDescription As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lLocationNo = objRs.LongValue("LocationNo")
        m_szDescription = objRs.StringValue("Description")
    End Sub

End Class
