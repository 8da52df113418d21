Public Class cLoyaltySchemeCardRangeRec

    Public m_lCardFrom As Long
    Public m_lCardTo As Long
    Public m_lSchemeNo As Long

End Class
