''' <summary>
''' Caches an authentication token together with the company and credentials it was issued for.
''' NeedToken asks for a new one when forced, when the token is empty or has expired by UTC time
''' (expiry applies only to a year after 2000, so an unset date never expires), when the company or
''' credentials differ, or when the last attempt erred.
''' </summary>
Public Class cTokenResult
    Public m_szCompanyCode As String = String.Empty
    Public m_szUserName As String = String.Empty
    Public m_szPassword As String = String.Empty
    Public m_szToken As String = String.Empty
    Public m_szError As String = String.Empty
    Public m_bError As Boolean
    Public m_dtExpDate As DateTime

    Public Function NeedToken(ByVal szCompany As String, ByVal szUser As String, ByVal szPass As String, Optional ByVal bForce As Boolean = False) As Boolean
        If bForce = True Then Return True
        If m_szToken.Length = 0 Then Return True
        If m_dtExpDate.Year > 2000 Then
            If DateTime.UtcNow >= m_dtExpDate Then Return True
        End If

        If m_szUserName <> szUser Then Return True
        If m_szPassword <> szPass Then Return True
        If m_szCompanyCode <> szCompany Then Return True
        If m_bError = True Then Return True

        Return False
    End Function
End Class
