''' <summary>A reason code: a row of ReasonCodes (its kind, number, text and the data it carries).</summary>
Public Class cReasonCodesRec

    Public m_bDisabled As Boolean
    Public m_lCodeNo As Long
    Public m_eType As cReasonCodes.eReasonCodes

    Public Property Description As String = String.Empty
    Public Property ItemData As String = String.Empty
    Public Property ItemData2 As String = String.Empty

    ''' <summary>ItemData read as a number (an adjustment, adjustment group or other offset); 0 when it is not one.</summary>
    Public ReadOnly Property LongItemData As Long
        Get
            Return CLng(Val(ItemData))
        End Get
    End Property

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_eType = CType(rst.IntValue("ReasonType"), cReasonCodes.eReasonCodes)
        m_lCodeNo = rst.LongValue("ReasonNo")
        Description = rst.StringValue("Description")
        m_bDisabled = rst.BoolValue("Disabled")
        ItemData = rst.StringValue("ItemData")
        ItemData2 = rst.StringValue("ItemData2")
    End Sub

End Class
