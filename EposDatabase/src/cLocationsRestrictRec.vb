''' <summary>A restriction of a location: something of a kind (sign-on clerk, seating area, adjustment ...) that terminals there may not use.</summary>
Public Class cLocationsRestrictRec

    Public m_lLocationNo As Long
    Public m_eRestrictType As cLocationsRestrict.eRestrictType
    Public m_lOffset As Long

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lLocationNo = objRs.LongValue("LocationNo")
        m_eRestrictType = CType(objRs.IntValue("RestrictType"), cLocationsRestrict.eRestrictType)
        m_lOffset = objRs.LongValue("Offset")
    End Sub

End Class
