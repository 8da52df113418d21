''' <summary>The PLUs and sales groups of the up-sell rules (UpSellRulesDet table): those that trigger each rule and those it suggests.</summary>
Public Class cUpSellRulesDet
    Inherits cRecordset

    Public Sub New()
        MyBase.New("UpSellRulesDet")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramUpSelling, .Description = "Up Selling Rules", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "RuleNo"
    End Sub

    ''' <summary>
    ''' The first rule (by number) that a sale of the PLU triggers, with the PLUs it suggests: enabled PLUs it names or
    ''' that are in the sales groups it names, other than the PLU itself and those already in the sale; Nothing when no
    ''' rule applies.
    ''' </summary>
    Public Shared Function GetUpSellList(ByVal objPluRec As cPluRec, ByVal objTrans As cTransaction) As GetUpSellListResult
        Dim arrLines As New List(Of cUpSellRulesDetRec)
        Dim objRs As New cUpSellRulesDet
        objRs.OrderBy = "RuleNo, ID"
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objLine As New cUpSellRulesDetRec
                objLine.InitFromDatabase(objRs)
                arrLines.Add(objLine)
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        Dim objApply As cUpSellRulesDetRec = arrLines.Find(Function(objLine) objLine.m_eRuleCat = cUpSellRulesDetRec.eRuleCat.Apply AndAlso objLine.Matches(objPluRec))
        If objApply Is Nothing Then Return Nothing
        Dim objHead As New cUpSellRulesHead
        If Not objHead.FindRule(objApply.m_lRuleNo) Then
            objHead.Close()
            Return Nothing
        End If
        Dim objResult As New GetUpSellListResult
        objResult.m_lRuleNo = objApply.m_lRuleNo
        objResult.m_szRuleDesc = objHead.StringValue("Description")
        objResult.m_iMaxToShow = objHead.IntValue("MaxItemsToShow")
        objResult.m_iTitleFontSize = objHead.IntValue("TitleFontSize")
        objResult.m_iItemFontSize = objHead.IntValue("ItemsFontSize")
        objResult.m_iSecondsToShow = objHead.IntValue("SecondsToShow")
        objHead.Close()
        objResult.m_arrPlus = New ArrayList
        Dim arrShow As List(Of cUpSellRulesDetRec) = arrLines.FindAll(Function(objLine) objLine.m_lRuleNo = objApply.m_lRuleNo AndAlso objLine.m_eRuleCat = cUpSellRulesDetRec.eRuleCat.Show)
        For Each objPlu As cPluRec In New cPlu().GetCache()
            If objPlu.m_bDisabled OrElse objPlu.m_lPluNo = objPluRec.m_lPluNo Then Continue For
            If objTrans IsNot Nothing AndAlso objTrans.GetPluQty(objPlu.m_lPluNo) > 0 Then Continue For
            If arrShow.Exists(Function(objLine) objLine.Matches(objPlu)) Then objResult.m_arrPlus.Add(objPlu)
        Next
        objResult.m_lRulesFound = objResult.m_arrPlus.Count
        Return objResult
    End Function

End Class
