''' <summary>
''' The lines of the adjustment groups: each links a group to a major group, sales group or PLU (with a
''' modifier, 0 for any) that the basket includes or, as an exclusion, leaves out.
''' </summary>
Public Class cAdjustMentGroupsDetail
    Inherits cRecordset

    Private Shared m_colGroups As Dictionary(Of Long, cAdjustMentGroupsDetailCacheRec)

    Public Sub New()
        MyBase.New("AdjustMentGroupsDetail")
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

    ''' <summary>Makes current the group's line of that link type and offset; False when there is none.</summary>
    Public Function FindLine(ByVal objAdjustMentNo As Object, ByVal eType As cAdjustMentGroupsDetailRec.enumLinkType, ByVal lLinkOffset As Long) As Boolean
        Return MoveToMatch(Me, Function(objRs) objRs.LongValue("AdjustMentNo") = CLng(objAdjustMentNo) AndAlso objRs.IntValue("LinkType") = eType AndAlso objRs.LongValue("LinkOffset") = lLinkOffset)
    End Function

End Class
