''' <summary>A printing group: a row of PrintingGroups.</summary>
Public Class cPrintGroupRec

    ' Bits of the Flags1 column.
    <Flags> Public Enum eFlags1
        ''' <summary>
        ''' Each bit becomes its own Boolean in InitFromDatabase; for example, Flags1 = 9 sets only
        ''' m_bPrintDblHeight and m_bPrintBold.
        ''' </summary>
        PrintDblHeight = 1
        PrintDblWidth = 2
        PrintRed = 4
        PrintBold = 8
    End Enum

    Public m_bPrintBold As Boolean
    Public m_bPrintDblHeight As Boolean
    Public m_bPrintDblWidth As Boolean
    Public m_bPrintRed As Boolean
    Public m_lPrintGroupNo As Long
    ''' <summary>
    ''' cPrintGroup's print order sorts on this first and on m_lPrintGroupNo only to break ties.
    ''' </summary>
    Public m_lPrintOrder As Long

    Public Property Description As String = String.Empty
    Public Property KVTicketType As Integer
    Public Property ResStatusCode As Integer
    Public Property StatusColour As Integer

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_lPrintGroupNo = rst.LongValue("PrintGroupNo")
        Description = rst.StringValue("Description")
        m_lPrintOrder = rst.LongValue("PrintOrder")
        KVTicketType = rst.IntValue("KVTicketType")
        ResStatusCode = rst.IntValue("ResStatusCode")
        StatusColour = rst.IntValue("StatusColour")
        ' Flags1 is read once and each mask is tested against it, so bits above 8 have no effect;
        ' for example, 6 gives double width and red.
        Dim lFlags As Long = rst.LongValue("Flags1")
        m_bPrintDblHeight = (lFlags And eFlags1.PrintDblHeight) <> 0
        m_bPrintDblWidth = (lFlags And eFlags1.PrintDblWidth) <> 0
        m_bPrintRed = (lFlags And eFlags1.PrintRed) <> 0
        m_bPrintBold = (lFlags And eFlags1.PrintBold) <> 0
    End Sub

End Class
