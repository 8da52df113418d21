''' <summary>A seating area's own kitchen printer and video mapping: a row of SeatingAreasPrinterAssignment.</summary>
Public Class cSeatingAreasPrinterAssignMentRec

    Public Const MAX_DEVICES As Integer = 16

    Public m_lAreaNo As Long
    Public m_iUseIfBillDivide As Integer

    ''' <summary>The printer each KP slot (1 to 16) maps to in this area; 0 when unmapped.</summary>
    Public KPMapping(MAX_DEVICES) As Long
    ''' <summary>The kitchen video each KV slot (1 to 16) maps to in this area; 0 when unmapped.</summary>
    Public KVMapping(MAX_DEVICES) As Integer

    Public Property OverrideKPAssignment As Boolean
    Public Property OverrideKVAssignment As Boolean

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lAreaNo = rst.LongValue("AreaNo")
        m_iUseIfBillDivide = rst.IntValue("UseIfBillDivide")
        OverrideKPAssignment = rst.BoolValue("OverRideKPAssignment")
        OverrideKVAssignment = rst.BoolValue("OverRideKVAssignment")
        For iSlot As Integer = 1 To MAX_DEVICES
            KPMapping(iSlot) = rst.LongValue("KP" & iSlot.ToString("00") & "MapsTo")
            KVMapping(iSlot) = rst.IntValue("KV" & iSlot.ToString("00") & "MapsTo")
        Next
    End Sub

End Class
