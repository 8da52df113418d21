''' <summary>The PLU prices (PluPrices table: a row a PLU, price level and modifier) and their cache by PLU and level.</summary>
Public Class cPluPrices
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cGroupedTableCache(Of String, cPluPricesRec)(Function() New cPluPrices, Function(objRs) Key(objRs.LongValue("PluNo"), objRs.IntValue("PriceLevel")), Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PluPrices")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Prices", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PLUNo"
    End Sub

    Private Shared Function Key(ByVal lPluNo As Long, ByVal iPriceLevel As Integer) As String
        Return lPluNo & "," & iPriceLevel
    End Function

    ''' <summary>Reads every price row again into the cache, one record a PLU and level.</summary>
    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The PLU's prices at a level; with bCreate a record of zero prices when it has none, else Nothing.</summary>
    Public Function FindCache(ByVal lPluNo As Long, ByVal iPriceLevel As Integer, ByVal bCreate As Boolean) As cPluPricesRec
        Dim objRec As cPluPricesRec = m_objCache.Find(Key(lPluNo, iPriceLevel))
        If objRec Is Nothing AndAlso bCreate Then
            objRec = New cPluPricesRec
            objRec.m_lPluNo = lPluNo
            objRec.m_iPriceLevel = iPriceLevel
        End If
        Return objRec
    End Function

    ''' <summary>Makes objRec the cached prices of its PLU and level.</summary>
    Public Shared Sub UpdateCacheRec(ByVal objRec As cPluPricesRec)
        m_objCache.Put(Key(objRec.m_lPluNo, objRec.m_iPriceLevel), objRec)
    End Sub

    ''' <summary>Opens the row of a PLU's price at a level and modifier; True when it exists.</summary>
    Public Function FindPrice(ByVal lPluNo As Long, ByVal iPriceLevel As Integer, ByVal iModifier As Integer) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE PluNo=@p0 AND PriceLevel=@p1 AND ModifierNo=@p2", False, lPluNo, iPriceLevel, iModifier) AndAlso Not EOF
    End Function

End Class
