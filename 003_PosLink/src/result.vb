''' <summary>
''' Both classes hold one bill outcome in public fields; each constructor creates a new result
''' record, while the strings stay Nothing and the flags False until callers set them.
''' </summary>
Public Class cProcessBillResult
    Public m_objResultRec As PosLink.ciLinkResRec
    Public m_szReceiptText As String
    Public m_bComplete As Boolean
    Public m_bUnlock As Boolean
    Public m_szPEDVersion As String
    Public Sub New()
        m_objResultRec = New PosLink.ciLinkResRec()
    End Sub
End Class

Public Class cProcessPaymentSenseCloudBillResult
    Public m_objResultRec As PosLink.ciLinkResRec
    Public m_szReceiptText As String
    Public m_bComplete As Boolean
    Public m_bUnlock As Boolean
    Public m_szPEDVersion As String
    Public Sub New()
        m_objResultRec = New PosLink.ciLinkResRec()
    End Sub
End Class
