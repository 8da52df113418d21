''' <summary>The up-sell rules (UpSellRulesHead table: RuleNo, Description and how the rear display shows the suggestions).</summary>
Public Class cUpSellRulesHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("UpSellRulesHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramUpSelling, .Description = "Up Selling", .SetupForm = "frmUpSelling", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "RuleNo"
    End Sub

    ''' <summary>Opens a rule's row; True when it exists.</summary>
    Public Function FindRule(ByVal lRuleNo As Long) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE RuleNo=@p0", True, lRuleNo) AndAlso Not EOF
    End Function

    Public Sub SetLongValue(ByVal szField As String, ByVal lValue As Long)
        SetFields(szField, lValue)
    End Sub

    Public Sub SetStringValue(ByVal szField As String, ByVal szValue As String)
        SetFields(szField, szValue)
    End Sub

    Public Sub SetBoolValue(ByVal szField As String, ByVal bValue As Boolean)
        SetFields(szField, bValue)
    End Sub

End Class
