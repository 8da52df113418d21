''' <summary>The stock buffers of PLUs (PluStockBuffer table: PluNo and StockBuffer), the quantity sent with each stock change.</summary>
Public Class cPluStockBuffer
    Inherits cRecordset

    Private Class cBufferRec

        Public m_lPluNo As Long
        Public m_lStockBuffer As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_lPluNo = objRs.LongValue("PluNo")
            m_lStockBuffer = objRs.LongValue("StockBuffer")
        End Sub

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cBufferRec)(Function() New cPluStockBuffer, Function(objRec) objRec.m_lPluNo, Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("PluStockBuffer")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramStockBuffers, .Description = "Stock Buffers", .SetupForm = "frmStockBuffers", .CanSend = True})
    End Sub

    ''' <summary>Drops the cached buffers: the next lookup reads them again.</summary>
    Public Sub ClearCache()
        m_objCache.Clear()
    End Sub

    ''' <summary>The PLU's stock buffer, 0 when it has none.</summary>
    Public Shared Function BufferForPlu(ByVal lPluNo As Long) As Long
        Dim objRec As cBufferRec = m_objCache.Find(lPluNo)
        If objRec Is Nothing Then Return 0
        Return objRec.m_lStockBuffer
    End Function

End Class
