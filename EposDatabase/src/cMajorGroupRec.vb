''' <summary>
''' One major group row: InitFromDatabase copies its columns into the fields, reading MajorGroupNo
''' as an Integer and the other numbers as Long, and the cache keys records by m_iMajorGroup.
''' </summary>
Public Class cMajorGroupRec

    Public m_iMajorGroup As Integer
    Public m_lRoomChargeCode As Long
    Public m_lPrimaryGroupNo As Long
    Public m_lPrinterFlags As Long
    Public m_lFlags1 As Long
    Public Property Description As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_iMajorGroup = objRs.IntValue("MajorGroupNo")
        Description = objRs.StringValue("Description")
        m_lPrimaryGroupNo = objRs.LongValue("PrimaryGroupNo")
        m_lRoomChargeCode = objRs.LongValue("RoomChargeCode")
        m_lPrinterFlags = objRs.LongValue("PrinterFlags")
        m_lFlags1 = objRs.LongValue("Flags1")
    End Sub

End Class
