''' <summary>The variants of the PLUs (PLUVariants table: PLUNo and VariantPlu, the PLUs offered in its place).</summary>
Public Class cPLUVariants
    Inherits cRecordset

    Public Class cPLUVariantsRec

        Public m_lPluNo As Long
        Public m_lVariantPlu As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lPluNo = objRs.LongValue("PLUNo")
            m_lVariantPlu = objRs.LongValue("VariantPlu")
        End Sub

        ''' <summary>The variant PLU's description.</summary>
        Public Function GetDescription() As String
            Return New cPlu().GetDescription(m_lVariantPlu)
        End Function

    End Class

    ''' <summary>The variants of one PLU.</summary>
    Public Class PluVarientCacheRec

        Public m_lPluNo As Long
        Public m_arrPlus As New List(Of Long)

    End Class

    Private Shared ReadOnly m_objCache As New cGroupedTableCache(Of Long, PluVarientCacheRec)(Function() New cPLUVariants, Function(objRs) objRs.LongValue("PLUNo"), AddressOf AddRow)

    Public Sub New()
        MyBase.New("PLUVariants")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Variants", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PLUNo"
    End Sub

    ''' <summary>Adds a row's variant to its PLU's, in the order they were entered.</summary>
    Private Shared Sub AddRow(ByVal objHead As PluVarientCacheRec, ByVal objRs As cRecordset)
        Dim objRec As New cPLUVariantsRec
        objRec.InitFromDatabase(objRs)
        objHead.m_lPluNo = objRec.m_lPluNo
        objHead.m_arrPlus.Add(objRec.m_lVariantPlu)
    End Sub

    ''' <summary>Reads the variants again into the cache, grouped by PLU.</summary>
    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The variants of a PLU, or Nothing when it has none.</summary>
    Public Function GetPLUVariants(ByVal lPluNo As Long) As PluVarientCacheRec
        Return m_objCache.Find(lPluNo)
    End Function

End Class
