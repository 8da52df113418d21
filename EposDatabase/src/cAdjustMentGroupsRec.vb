''' <summary>
''' One row of an adjustment group: its adjustment number, description, modifier number and whether
''' condiments are left off, all copied by InitFromDatabase from the recordset's current row.
''' </summary>
Public Class cAdjustMentGroupsRec

    Public m_lAdjustMentNo As Long
    Public m_iModifierNo As Integer
    Public m_bDontAddCondiments As Boolean
    Public Property Description As String = String.Empty

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lAdjustMentNo = objRs.LongValue("AdjustMentNo")
        Description = objRs.StringValue("Description")
        m_iModifierNo = objRs.IntValue("ModifierNo")
        m_bDontAddCondiments = objRs.BoolValue("DontAddCondiments")
    End Sub

End Class
