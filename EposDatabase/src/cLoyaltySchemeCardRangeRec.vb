''' <summary>A range of loyalty card numbers (CardFrom to CardTo) that belongs to a scheme.</summary>
Public Class cLoyaltySchemeCardRangeRec

    Public m_lCardFrom As Long
    Public m_lCardTo As Long
    Public m_lSchemeNo As Long

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lSchemeNo = objRs.LongValue("SchemeNo")
        m_lCardFrom = objRs.LongValue("CardFrom")
        m_lCardTo = objRs.LongValue("CardTo")
    End Sub

    ''' <summary>True when the card number is within the range.</summary>
    Public Function Contains(ByVal lCardNo As Long) As Boolean
        Return lCardNo >= m_lCardFrom AndAlso lCardNo <= m_lCardTo
    End Function

End Class
