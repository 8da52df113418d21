''' <summary>The dietary requirements (offset, description, image, in use, applies to all items).</summary>
Public Class cDietaryRequirements
    Inherits cRecordset

    ''' <summary>
    ''' One cache shared by every instance; the lambdas give it a recordset factory, the key
    ''' (m_lOffset) and how a row becomes a record.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cDietaryRequirementsRec)(Function() New cDietaryRequirements, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("DietaryRequirements")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramDietaryRequirements, .Description = "Dietary Requirements", .SetupForm = "frmDietaryRequirements", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Function FindCache(ByVal lOffset As Long) As cDietaryRequirementsRec
        Return m_objCache.Find(lOffset)
    End Function

    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        ' objKey is ignored, so a change to any single requirement empties the whole shared cache.
        m_objCache.Clear()
    End Sub

End Class
