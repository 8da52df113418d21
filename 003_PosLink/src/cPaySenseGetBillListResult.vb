' Carries an error flag and text plus a bills list and count; the constructor sets neither to
' null.
Imports EposDatabase

Public Class cPaySenseGetBillListResult
    Public m_bError As Boolean
    Public m_szError As String

    Public m_arrBills As ArrayList
    Public m_iCount As Integer
    Public Sub New()
        m_szError = String.Empty
        m_arrBills = New ArrayList
    End Sub


End Class
