''' <summary>The dietary requirements the PLUs break (PLUDietReq table: PluNo and DietRecOffset) and their cache by PLU.</summary>
Public Class cPLUDietReq
    Inherits cRecordset

    ''' <summary>The dietary requirements one PLU breaks.</summary>
    Public Class cPluDietReqHead
        Implements IPluDietReq

        Public m_lPluNo As Long
        ''' <summary>The requirements' offsets, by offset.</summary>
        Public m_arrRecs As New SortedList

        Public Function HasAllergen(ByVal lDietReq As Long) As Boolean Implements IPluDietReq.HasAllergen
            Return m_arrRecs.ContainsKey(lDietReq)
        End Function

        ''' <summary>The names of the requirements in szDietReqData (requirement offsets separated by commas) that the PLU breaks.</summary>
        Public Function CheckRequirements(ByVal szDietReqData As String) As ArrayList Implements IPluDietReq.CheckRequirements
            Dim arrIssues As New ArrayList
            Dim objRequirements As New cDietaryRequirements
            For Each szOffset As String In szDietReqData.Split(","c, ";"c)
                Dim lDietReq As Long = CLng(Val(szOffset))
                If lDietReq <= 0 OrElse Not HasAllergen(lDietReq) Then Continue For
                Dim objRequirement As cDietaryRequirementsRec = objRequirements.FindCache(lDietReq)
                arrIssues.Add(If(objRequirement Is Nothing, CStr(lDietReq), objRequirement.Description))
            Next
            Return arrIssues
        End Function

    End Class

    Private Shared ReadOnly m_objLock As New Object
    Private Shared m_colCache As Dictionary(Of Long, cPluDietReqHead)

    Public Sub New()
        MyBase.New("PLUDietReq")
    End Sub

    ''' <summary>Reads the PLUs' requirements again into the cache.</summary>
    Public Overrides Sub Cache()
        Dim colCache As New Dictionary(Of Long, cPluDietReqHead)
        Dim objRs As New cPLUDietReq
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim lPluNo As Long = objRs.LongValue("PluNo")
                Dim objHead As cPluDietReqHead = Nothing
                If Not colCache.TryGetValue(lPluNo, objHead) Then
                    objHead = New cPluDietReqHead With {.m_lPluNo = lPluNo}
                    colCache(lPluNo) = objHead
                End If
                objHead.m_arrRecs(objRs.LongValue("DietRecOffset")) = objRs.LongValue("DietRecOffset")
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
        SyncLock m_objLock
            m_colCache = colCache
        End SyncLock
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        SyncLock m_objLock
            m_colCache = Nothing
        End SyncLock
    End Sub

    ''' <summary>The requirements a PLU breaks, or Nothing when it breaks none.</summary>
    Public Function FindCache(ByVal lPluNo As Long) As cPluDietReqHead
        Dim objHead As cPluDietReqHead = Nothing
        SyncLock m_objLock
            If m_colCache Is Nothing Then Cache()
            m_colCache.TryGetValue(lPluNo, objHead)
        End SyncLock
        Return objHead
    End Function

    ''' <summary>Deletes the current row (a PLU's link to a requirement); False when there is none.</summary>
    Public Function Delete() As Boolean
        If EOF Then Return False
        Dim lPluNo As Long = LongValue("PluNo")
        Dim lDietReq As Long = LongValue("DietRecOffset")
        RemoveCacheRec(Nothing)
        Return Query("DELETE FROM " & TableName & " WHERE PluNo=@p0 AND DietRecOffset=@p1", False, lPluNo, lDietReq)
    End Function

End Class
