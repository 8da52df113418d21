' Describes one chargeable PLU option button: its PLU, value, text, position, prefix and suffix,
' and modifier. Key joins the group GUID and button number, for example "abc:7".
Imports EposDatabase

Public Class cPluOptionsChargeItems
    Public m_lPluNo As Long
    Public m_dValue As Double
    Public m_szText As String
    Public m_iPos As Integer
    Public m_bIsNo As Boolean
    Public m_lButtonNo As Long
    Public m_iModifier As Integer
    Public m_objPluRec As cPluRec
    Public m_szPrefix As String
    Public m_szGroupGUID As String
    Public m_szSuffix As String

    ReadOnly Property Key() As String
        Get
            Return m_szGroupGUID & ":" & CStr(m_lButtonNo)
        End Get
    End Property
End Class
