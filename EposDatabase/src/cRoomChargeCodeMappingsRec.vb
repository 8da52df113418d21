''' <summary>One mapping of a till code (in a seating area and shift) to a hotel charge code.</summary>
Public Class cRoomChargeCodeMappingsRec

    Public m_lPoSChargeCode As Long
    Public m_lSeatingArea As Long
    Public m_lShiftNumber As Long
    Public m_lSiteID As Long
    Public m_eCodeType As cRoomChargeCodeMappings.enumCodeType
    ''' <summary>The hotel's charge code.</summary>
    Public Property MappedChargeCode As String = String.Empty

End Class
