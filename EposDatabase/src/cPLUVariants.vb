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

    Private Shared ReadOnly m_objLock As New Object
    Private Shared m_colCache As Dictionary(Of Long, PluVarientCacheRec)

    Public Sub New()
        MyBase.New("PLUVariants")
    End Sub

    ''' <summary>Reads the variants again into the cache, grouped by PLU in the order they were entered.</summary>
    Public Overrides Sub Cache()
        Dim colCache As New Dictionary(Of Long, PluVarientCacheRec)
        Dim objRs As New cPLUVariants
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objRec As New cPLUVariantsRec
                objRec.InitFromDatabase(objRs)
                Dim objHead As PluVarientCacheRec = Nothing
                If Not colCache.TryGetValue(objRec.m_lPluNo, objHead) Then
                    objHead = New PluVarientCacheRec With {.m_lPluNo = objRec.m_lPluNo}
                    colCache(objRec.m_lPluNo) = objHead
                End If
                objHead.m_arrPlus.Add(objRec.m_lVariantPlu)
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

    ''' <summary>The variants of a PLU, or Nothing when it has none.</summary>
    Public Function GetPLUVariants(ByVal lPluNo As Long) As PluVarientCacheRec
        Dim objHead As PluVarientCacheRec = Nothing
        SyncLock m_objLock
            If m_colCache Is Nothing Then Cache()
            m_colCache.TryGetValue(lPluNo, objHead)
        End SyncLock
        Return objHead
    End Function

End Class
