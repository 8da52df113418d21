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

    Private Shared ReadOnly m_objCache As New cGroupedTableCache(Of Long, cPluDietReqHead)(Function() New cPLUDietReq, Function(objRs) objRs.LongValue("PluNo"), AddressOf AddRow)

    Public Sub New()
        MyBase.New("PLUDietReq")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Dietary Requirements", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PluNo"
    End Sub

    ''' <summary>Adds a row's requirement to its PLU's.</summary>
    Private Shared Sub AddRow(ByVal objHead As cPluDietReqHead, ByVal objRs As cRecordset)
        objHead.m_lPluNo = objRs.LongValue("PluNo")
        objHead.m_arrRecs(objRs.LongValue("DietRecOffset")) = objRs.LongValue("DietRecOffset")
    End Sub

    ''' <summary>Reads the PLUs' requirements again into the cache.</summary>
    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The requirements a PLU breaks, or Nothing when it breaks none.</summary>
    Public Function FindCache(ByVal lPluNo As Long) As cPluDietReqHead
        Return m_objCache.Find(lPluNo)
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
