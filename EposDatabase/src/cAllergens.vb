''' <summary>The allergens a PLU can carry: offset, description, short name, icon and thumbnail, and a linked allergen.</summary>
Public Class cAllergens
    Inherits cRecordset

    ''' <summary>
    ''' This nested cAllergenRec is a separate type from the top-level cAllergenRec. Inside
    ''' cAllergens, the name refers to this nested one.
    ''' </summary>
    Public Class cAllergenRec

        Public m_lOffset As Long
        ''' <summary>
        ''' Holds the offset of another allergen, picked from the list that InitLinkedAllergens
        ''' builds.
        ''' </summary>
        Public m_lLinkedAllergen As Long
        Public Property Description As String = String.Empty
        Public Property Shortname As String = String.Empty
        Public Property ThumbURL As String = String.Empty
        Public Property IconURL As String = String.Empty
        Public Property Tooltip As String = String.Empty

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lOffset = objRs.LongValue("Offset")
            m_lLinkedAllergen = objRs.LongValue("LinkedAllergen")
            Description = objRs.StringValue("Description")
            Shortname = objRs.StringValue("Shortname")
            ThumbURL = objRs.StringValue("ThumbURL")
            IconURL = objRs.StringValue("IconURL")
            Tooltip = objRs.StringValue("Tooltip")
        End Sub

    End Class

    ''' <summary>
    ''' Shared cache of the nested records keyed by m_lOffset, read through new cAllergens
    ''' recordsets. FindCache, SortedCache and InitLinkedAllergens read it, and RemoveCacheRec
    ''' clears all of it.
    ''' </summary>
    Private Shared ReadOnly m_objCache As New cTableCache(Of cAllergenRec)(Function() New cAllergens, Function(objRec) objRec.m_lOffset, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("Allergens")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramAllergens, .Description = "Allergens", .SetupForm = "frmAllergens", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    Public Function FindCache(ByVal lOffset As Long) As cAllergenRec
        Return m_objCache.Find(lOffset)
    End Function

    ''' <summary>The allergens by offset.</summary>
    Public Function SortedCache() As SortedList
        Return m_objCache.Sorted()
    End Function

    ''' <summary>
    ''' Whatever key is passed, the whole allergen cache is cleared.
    ''' </summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>Lists the allergens other than lOffset that it may be linked to, after szNoneText (ItemData 0).</summary>
    Public Sub InitLinkedAllergens(ByVal lOffset As Long, ByVal objCombo As CustomControl.ComboBoxEx, ByVal szNoneText As String)
        StartCombo(objCombo.Items, szNoneText)
        For Each objRec As cAllergenRec In m_objCache.Items.Values
            ' Leaving lOffset out keeps an allergen from being offered as its own link. The rest
            ' are listed in the cache's enumeration order, each with its offset as the item data.
            If objRec.m_lOffset <> lOffset Then AddComboItem(objCombo.Items, objRec.Description, objRec.m_lOffset)
        Next
    End Sub

End Class
