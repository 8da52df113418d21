''' <summary>A PLU's notes and image: a row of PluInfo.</summary>
Public Class cPluInfoRec

    Public m_lPluNo As Long
    Public m_szPluImage As String = String.Empty
    Public m_szPluNotes As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lPluNo = objRs.LongValue("PluNo")
        m_szPluNotes = objRs.StringValue("PluNotes")
        m_szPluImage = objRs.StringValue("PluImage")
    End Sub

End Class
