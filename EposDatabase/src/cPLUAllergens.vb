''' <summary>
''' The allergens of the PLUs (PLUAllergens table: Plu, Offset the allergen, LinkedAllergen, ContainsAllergens and
''' IsAllergenPresent as "Yes", "No" or "Not Specified") and their cache by PLU.
''' </summary>
Public Class cPLUAllergens
    Inherits cRecordset

    ''' <summary>The allergens one PLU contains.</summary>
    Public Class cPluDietReqHead
        Implements IPluDietReq

        Public Class cPLUAllergensRec

            Public m_lPluNo As Long
            Public m_lOffset As Long
            Public m_lLinkedAllergen As Long
            Public m_szContainsAllergens As String = String.Empty
            Public m_szIsAllergenPresent As String = String.Empty

            Public Sub InitFromDatabase(ByVal objRs As cRecordset)
                m_lPluNo = objRs.LongValue("Plu")
                m_lOffset = objRs.LongValue("Offset")
                m_lLinkedAllergen = objRs.LongValue("LinkedAllergen")
                m_szContainsAllergens = objRs.StringValue("ContainsAllergens")
                m_szIsAllergenPresent = objRs.StringValue("IsAllergenPresent")
            End Sub

            Public ReadOnly Property IsPresent As Boolean
                Get
                    Return String.Equals(m_szIsAllergenPresent, "Yes", StringComparison.OrdinalIgnoreCase)
                End Get
            End Property

        End Class

        Public m_lPluNo As Long
        ''' <summary>The allergens present, by allergen offset.</summary>
        Public m_arrRecs As New SortedList

        ''' <summary>Whether the PLU contains an allergen (itself or through the allergen it is linked to).</summary>
        Public Function HasAllergen(ByVal lAllergen As Long) As Boolean Implements IPluDietReq.HasAllergen
            For Each objRec As cPLUAllergensRec In m_arrRecs.Values
                If objRec.m_lOffset = lAllergen OrElse objRec.m_lLinkedAllergen = lAllergen Then Return True
            Next
            Return False
        End Function

        ''' <summary>The names of the allergens in szDietReqData (allergen offsets separated by commas) that the PLU contains.</summary>
        Public Function CheckRequirements(ByVal szDietReqData As String) As ArrayList Implements IPluDietReq.CheckRequirements
            Dim arrIssues As New ArrayList
            Dim objAllergens As New cAllergens
            For Each szOffset As String In szDietReqData.Split(","c, ";"c)
                Dim lAllergen As Long = CLng(Val(szOffset))
                If lAllergen <= 0 OrElse Not HasAllergen(lAllergen) Then Continue For
                Dim objAllergen As cAllergens.cAllergenRec = objAllergens.FindCache(lAllergen)
                arrIssues.Add(If(objAllergen Is Nothing, CStr(lAllergen), objAllergen.Description))
            Next
            Return arrIssues
        End Function

    End Class

    Private Shared ReadOnly m_objCache As New cGroupedTableCache(Of Long, cPluDietReqHead)(Function() New cPLUAllergens, Function(objRs) objRs.LongValue("Plu"), AddressOf AddRow)

    Public Sub New()
        MyBase.New("PLUAllergens")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Allergens", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "Plu"
    End Sub

    ''' <summary>Adds a row to its PLU's allergens when the allergen is present.</summary>
    Private Shared Sub AddRow(ByVal objHead As cPluDietReqHead, ByVal objRs As cRecordset)
        Dim objRec As New cPluDietReqHead.cPLUAllergensRec
        objRec.InitFromDatabase(objRs)
        objHead.m_lPluNo = objRec.m_lPluNo
        If objRec.IsPresent Then objHead.m_arrRecs(objRec.m_lOffset) = objRec
    End Sub

    ''' <summary>Reads the PLUs' allergens again into the cache, the allergens present of each PLU.</summary>
    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The allergens a PLU contains, or Nothing when it has none.</summary>
    Public Function FindCache(ByVal lPluNo As Long) As cPluDietReqHead
        Dim objHead As cPluDietReqHead = m_objCache.Find(lPluNo)
        If objHead Is Nothing OrElse objHead.m_arrRecs.Count = 0 Then Return Nothing
        Return objHead
    End Function

End Class
