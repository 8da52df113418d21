''' <summary>A PLU of a countdown group: a row of PLUCountDownGroupsDet.</summary>
Public Class cPLUCountDownGroupsDetRec

    Public m_lOffset As Long
    Public m_lPluNo As Long

    Public Sub initFromDatabase(ByVal objRs As cRecordset)
        m_lOffset = objRs.LongValue("Offset")
        m_lPluNo = objRs.LongValue("PluNo")
    End Sub

End Class
