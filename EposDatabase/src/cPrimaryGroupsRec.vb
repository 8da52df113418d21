''' <summary>A primary group: a row of PrimaryGroups.</summary>
Public Class cPrimaryGroupsRec

    Public m_lPrimaryGroup As Long
    Public m_lRoomChargeCode As Long

    Public Property Description As String = String.Empty

    ''' <summary>
    ''' Reads PrimaryGroupNo, Description and RoomChargeCode from the recordset's current row
    ''' without moving it.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lPrimaryGroup = rst.LongValue("PrimaryGroupNo")
        Description = rst.StringValue("Description")
        m_lRoomChargeCode = rst.LongValue("RoomChargeCode")
    End Sub

End Class
