''' <summary>
''' The lines of the adjustment groups: each links a group to a major group, sales group or PLU (with a
''' modifier, 0 for any) that the basket includes or, as an exclusion, leaves out.
''' </summary>
Public Class cAdjustMentGroupsDetail
    Inherits cRecordset

    Private Shared m_colGroups As Dictionary(Of Long, cAdjustMentGroupsDetailCacheRec)

    Public Sub New()
        MyBase.New("AdjustMentGroupsDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramAdjustmentGroups, .Description = "Adjustment Group Lines", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "AdjustMentNo"
    End Sub

    ''' <summary>Reads every line into one cache record a group.</summary>
    Private Function LoadGroups() As Dictionary(Of Long, cAdjustMentGroupsDetailCacheRec)
        Dim colGroups As New Dictionary(Of Long, cAdjustMentGroupsDetailCacheRec)
        Dim objRs As New cAdjustMentGroupsDetail
        objRs.OrderBy = "AdjustMentNo, LineNum"
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objLine As New cAdjustMentGroupsDetailRec
                objLine.InitFromDatabase(objRs)
                If Not colGroups.ContainsKey(objLine.m_lAdjustMentNo) Then colGroups(objLine.m_lAdjustMentNo) = New cAdjustMentGroupsDetailCacheRec
                colGroups(objLine.m_lAdjustMentNo).m_arrLines.Add(objLine)
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        m_colGroups = colGroups
        Return colGroups
    End Function

    ''' <summary>The lines of a group, or Nothing when it has none.</summary>
    Public Function FindCache(ByVal objAdjustMentNo As Object) As cAdjustMentGroupsDetailCacheRec
        Dim colGroups As Dictionary(Of Long, cAdjustMentGroupsDetailCacheRec) = m_colGroups
        If colGroups Is Nothing Then colGroups = LoadGroups()
        Dim objRec As cAdjustMentGroupsDetailCacheRec = Nothing
        colGroups.TryGetValue(CLng(objAdjustMentNo), objRec)
        Return objRec
    End Function

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_colGroups = Nothing
    End Sub

    Public Sub DeleteCache(ByVal iAdjustMentNo As Integer)
        RemoveCacheRec(iAdjustMentNo)
    End Sub

    ''' <summary>Deletes the group's lines of that link type and offset.</summary>
    Public Function DeleteLine(ByVal objAdjustMentNo As Object, ByVal eType As cAdjustMentGroupsDetailRec.enumLinkType, ByVal lLinkOffset As Long) As Boolean
        RemoveCacheRec(objAdjustMentNo)
        Return Query("DELETE FROM " & TableName & " WHERE AdjustMentNo=@p0 AND LinkType=@p1 AND LinkOffset=@p2", False, CLng(objAdjustMentNo), CInt(eType), lLinkOffset)
    End Function

    ''' <summary>
    ''' True when the PLU (with the modifier) is in the group's basket and not excluded from it. szBasket
    ''' gets the group's description; with bLog the answer is logged.
    ''' </summary>
    Public Function BelongsToBasket(ByVal iAdjustMentNo As Integer, ByVal objPlu As cPluRec, ByVal iModifierNo As Integer, ByRef szBasket As String, ByVal bLog As Boolean, ByVal szAppPath As String) As Boolean
        szBasket = New cAdjustMentGroups().GetDescription(iAdjustMentNo)
        Dim objGroup As cAdjustMentGroupsDetailCacheRec = FindCache(iAdjustMentNo)
        If objGroup Is Nothing OrElse objPlu Is Nothing Then Return False
        Dim lMajorGroup As Long = 0
        Dim objSalesGroup As cSalesGroupRec = New cSalesGroups().FindCache(objPlu.m_iSalesGroup)
        If objSalesGroup IsNot Nothing Then lMajorGroup = objSalesGroup.m_iMajorGroup
        Dim objStatus As cAdjustMentGroupsDetailCacheRec.cBasketStatus = objGroup.BelongsToBasket(objPlu.m_lPluNo, objPlu.m_iSalesGroup, lMajorGroup, iModifierNo)
        Dim bIn As Boolean = objStatus.m_eInGroup <> cAdjustMentGroupsDetailRec.enumLinkType.eNone AndAlso Not objStatus.m_bExclude
        If bLog Then cLog.Log(szAppPath, cLog.eLogType.CustomReports, "Plu " & objPlu.m_lPluNo & If(bIn, " In", " Not In") & " Basket " & iAdjustMentNo & " " & szBasket)
        Return bIn
    End Function

    ''' <summary>Makes current the group's line of that link type and offset; False when there is none.</summary>
    Public Function FindLine(ByVal objAdjustMentNo As Object, ByVal eType As cAdjustMentGroupsDetailRec.enumLinkType, ByVal lLinkOffset As Long) As Boolean
        Return MoveToMatch(Me, Function(objRs) objRs.LongValue("AdjustMentNo") = CLng(objAdjustMentNo) AndAlso objRs.IntValue("LinkType") = eType AndAlso objRs.LongValue("LinkOffset") = lLinkOffset)
    End Function

End Class
