''' <summary>The seating waiting list (WaitingList table: one row a party, by GUID).</summary>
Public Class cWaitingList
    Inherits cRecordset

    Public Sub New()
        MyBase.New("WaitingList")
    End Sub

    Public Class cWaitingListRec

        Public m_iAreaNo As Integer
        Public m_iCovers As Integer
        Public m_lPagerID As Long
        Public m_lTableNo As Long
        Public m_szBillNo As String = String.Empty
        Public m_szCustomerName As String = String.Empty
        Public m_szGUID As String = String.Empty
        Public m_szNotes As String = String.Empty
        Public m_szPhoneNo As String = String.Empty
        Public m_dtAdded As Date = DateTime.Now

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eSMSStatus
            None
        End Enum

        Public Sub New()
        End Sub

        ''' <summary>A party keyed by szGUID (the sale line it came from).</summary>
        Public Sub New(ByVal szGUID As String)
            m_szGUID = If(szGUID, String.Empty)
        End Sub

        Private Sub Write(ByVal objRs As cWaitingList)
            objRs.SetFields("AreaNo", m_iAreaNo)
            objRs.SetFields("Covers", m_iCovers)
            objRs.SetFields("PagerID", m_lPagerID)
            objRs.SetFields("TableNo", m_lTableNo)
            objRs.SetFields("BillNo", m_szBillNo)
            objRs.SetFields("CustomerName", m_szCustomerName)
            objRs.SetFields("Notes", m_szNotes)
            objRs.SetFields("PhoneNo", m_szPhoneNo)
        End Sub

        ''' <summary>Writes the party under its GUID, adding or replacing its row.</summary>
        Public Function SaveWithGUID() As Boolean
            Dim objRs As New cWaitingList
            If objRs.FindGUID(m_szGUID) Then
                objRs.Edit()
            Else
                objRs.AddNew()
                objRs.SetFields("GUID", m_szGUID)
                objRs.SetFields("DateAdded", m_dtAdded)
            End If
            Write(objRs)
            Dim bOK As Boolean = objRs.Update()
            objRs.Close()
            Return bOK
        End Function

        ''' <summary>Adds the party when its GUID isn't listed yet; True only when it was added.</summary>
        Public Function SaveWithGUIDIfNotExist() As Boolean
            Dim objRs As New cWaitingList
            Dim bExists As Boolean = objRs.FindGUID(m_szGUID)
            objRs.Close()
            If bExists Then Return False
            Return SaveWithGUID()
        End Function

    End Class

    Friend Function FindGUID(ByVal szGUID As String) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE GUID=@p0", False, szGUID) AndAlso Not EOF
    End Function

End Class
