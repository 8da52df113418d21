''' <summary>
''' One batch report's header settings as BatchReportsHead holds them: level, location, cash drawer,
''' view type, checks for open tracks, deposits and wastage entries, Z clearing, an e-mail recipient
''' and print copies. InitFromDatabase copies each column from the recordset's current row.
''' </summary>
Public Class cBatchReportsHeadRec

    Public m_bCashdec As Boolean
    Public m_bConsolidate As Boolean
    Public m_bNoTerminalSelection As Boolean
    Public m_bZClearLevel As Boolean
    Public m_iCashDrawer As Integer
    Public m_lLevelNo As Long
    Public m_lReportNo As Long
    Public m_lSelectLocation As Long
    Public m_eViewType As cBatchReportsHead.eNumViewTypes
    Public Property CheckForOpenDeposits As Boolean
    Public Property CheckForOpenTracks As Boolean
    Public Property DontAllowIfOpenTracks As Boolean
    Public Property DontAllowIfOpenWastageEntrys As Boolean
    Public Property ZResetAllReports As Boolean
    Public Property EMailReportTo As String = String.Empty
    Public Property PrintReportCopies As Integer

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lReportNo = objRs.LongValue("ReportNo")
        m_lLevelNo = objRs.LongValue("LevelNo")
        m_bCashdec = objRs.BoolValue("CashDec")
        m_bConsolidate = objRs.BoolValue("Consolidate")
        m_bNoTerminalSelection = objRs.BoolValue("NoTerminalSelection")
        m_bZClearLevel = objRs.BoolValue("ZClearLevel")
        m_iCashDrawer = objRs.IntValue("CashDrawer")
        m_lSelectLocation = objRs.LongValue("SelectLocation")
        ' ViewType integers map by position onto eNumViewTypes, from 0 = CashDec to 7 = Screen.
        ' CType keeps any other number unchanged.
        m_eViewType = CType(objRs.IntValue("ViewType"), cBatchReportsHead.eNumViewTypes)
        CheckForOpenDeposits = objRs.BoolValue("CheckForOpenDeposits")
        CheckForOpenTracks = objRs.BoolValue("CheckForOpenTracks")
        DontAllowIfOpenTracks = objRs.BoolValue("DontAllowIfOpenTracks")
        DontAllowIfOpenWastageEntrys = objRs.BoolValue("DontAllowIfOpenWastageEntrys")
        ZResetAllReports = objRs.BoolValue("ZResetAllReports")
        EMailReportTo = objRs.StringValue("EMailReportTo")
        PrintReportCopies = objRs.IntValue("PrintReportCopies")
    End Sub

End Class
