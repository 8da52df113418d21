Imports System.Security.Cryptography

''' <summary>
''' The DES encoding the till's web services exchange keys and data in: the text's UTF-8 bytes
''' encrypted (CBC, PKCS7) under the first eight characters of the key, written as Base64. The same
''' key and IV as the fingerprint library's cUtilities.Encrypt. A text that can't be encoded or
''' decoded gives an empty string.
''' </summary>
Public Class DesEncryption

    Private Shared ReadOnly m_arrIV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

    Private Shared Function Transform(ByVal arrData() As Byte, ByVal szKey As String, ByVal bEncrypt As Boolean) As Byte()
        Using objDes As New DESCryptoServiceProvider()
            Dim arrKey() As Byte = System.Text.Encoding.UTF8.GetBytes(Left(cUtilities.StringtoString(szKey), m_arrIV.Length))
            Using objTransform As ICryptoTransform = If(bEncrypt, objDes.CreateEncryptor(arrKey, m_arrIV), objDes.CreateDecryptor(arrKey, m_arrIV))
                Return objTransform.TransformFinalBlock(arrData, 0, arrData.Length)
            End Using
        End Using
    End Function

    Public Shared Function Encrypt(ByVal szText As String, ByVal szKey As String) As String
        If String.IsNullOrEmpty(szText) Then Return String.Empty
        Try
            Return Convert.ToBase64String(Transform(System.Text.Encoding.UTF8.GetBytes(szText), szKey, True))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Shared Function Decrypt(ByVal szText As String, ByVal szKey As String) As String
        If String.IsNullOrEmpty(szText) Then Return String.Empty
        Try
            Return System.Text.Encoding.UTF8.GetString(Transform(Convert.FromBase64String(szText), szKey, False))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
