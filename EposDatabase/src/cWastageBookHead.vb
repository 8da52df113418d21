''' <summary>The wastage book (WastageBookHead table: a header a business date, clerk and reason; its lines are cWastageBookDet's).</summary>
Public Class cWastageBookHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WastageBookHead")
    End Sub

    ''' <summary>The ID of the current row (after AddNew and Update, the row just added).</summary>
    Public Function GetID() As Long
        Return LongValue("ID")
    End Function

    Public Function GetLongValue(ByVal szField As String) As Long
        Return LongValue(szField)
    End Function

    Public Class cWastageBookHeadRec

        Public m_dtBusdate As Date
        Public m_lClerkID As Long
        Public m_lReasonCode As Long
        Public m_szComments As String
        Public m_szReasonDesc As String
        ''' <summary>The header's lines (cWastageBookDet.cWastageBookDetRec).</summary>
        Public m_arrLines As ArrayList

    End Class

End Class
