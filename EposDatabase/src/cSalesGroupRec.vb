''' <summary>A sales group: a row of SalesGroups.</summary>
Public Class cSalesGroupRec

    Public m_iMajorGroup As Integer
    Public m_iSalesGroup As Integer
    Public m_lRoomChargeCode As Long

    Public Property Description As String = String.Empty
    Public Property PrinterControlFlags As New cPrinterControlFlags

    ''' <summary>
    ''' Fills the record from the current row of rst.
    ''' </summary>
    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_iSalesGroup = rst.IntValue("SalesGroupNo")
        Description = rst.StringValue("Description")
        m_iMajorGroup = rst.IntValue("MajorGroupNo")
        m_lRoomChargeCode = rst.LongValue("RoomChargeCode")
        ' The flags are wrapped in a new cPrinterControlFlags, which replaces the empty one the
        ' property starts with.
        PrinterControlFlags = New cPrinterControlFlags(rst.LongValue("PrinterFlags"))
    End Sub

End Class
