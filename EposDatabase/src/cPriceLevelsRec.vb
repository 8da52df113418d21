''' <summary>A price level: a row of PriceLevels.</summary>
Public Class cPriceLevelsRec

    Public m_PriceLevelNo As Long

    Public Property Description As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_PriceLevelNo = objRs.LongValue("PriceLevelNo")
        Description = objRs.StringValue("Description")
    End Sub

End Class
