' Shared helpers for encrypting and decrypting strings with DES (CBC mode by default) as Base64
' text, plus routines that close and release streams. Encrypt and Decrypt build the key from the
' leading characters of the key string and use the same fixed IV, so text round-trips only with
' the same key string. Both methods return an empty string for null or empty input and on any
' failure. Both release their streams through the Close helpers, which the enrollment class also
' uses.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class cUtilities
    ''' <summary>
    ''' Encrypts the UTF-8 bytes of the text and returns them as Base64. A key string whose first
    ''' eight characters do not make exactly eight UTF-8 bytes, such as a shorter one, is rejected
    ''' by DES, and the result is an empty string.
    ''' </summary>
    Public Shared Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        Dim sReturn As String = String.Empty
        If Not strText Is Nothing Then
            If strText.Length > 0 Then
                Dim byKey() As Byte = {}
                ' This IV must match the one in Decrypt. Its length of eight also sets how many
                ' key characters are taken.
                Dim rgbIV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
                Dim des As New DESCryptoServiceProvider()
                Dim ms As MemoryStream = Nothing
                Dim cs As CryptoStream = Nothing
                Try
                    byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, rgbIV.Length))
                    Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)
                    ms = New MemoryStream()
                    cs = New CryptoStream(ms, des.CreateEncryptor(byKey, rgbIV), CryptoStreamMode.Write)
                    cs.Write(inputByteArray, 0, inputByteArray.Length)
                    ' Writes the final padded block; without this call the memory stream would
                    ' lack that block and the Base64 text would not decrypt.
                    cs.FlushFinalBlock()
                    sReturn = System.Convert.ToBase64String(ms.ToArray())
                Catch ex As Exception
                    sReturn = String.Empty
                End Try
                ' Cleanup runs after the Try, so it happens on success and on failure. The crypto
                ' stream is closed before the memory stream it wraps.
                des.Clear()
                CloseCryptoStream(cs)
                CloseMemoryStream(ms)
            End If
        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' Reverses Encrypt: the Base64 text is decoded, decrypted with the same key rule and IV, and
    ''' read back as UTF-8. Input that is not Base64, or a key that makes padding removal fail,
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        Dim sReturn As String = String.Empty
        If Not strText Is Nothing Then
            If strText.Length > 0 Then
                Dim byKey() As Byte = {}
                Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
                Dim inputByteArray(strText.Length) As Byte
                Dim eu8 As New System.Text.UTF8Encoding()
                Dim des As New DESCryptoServiceProvider()
                Dim ms As System.IO.MemoryStream = Nothing
                Dim cs As CryptoStream = Nothing
                Try
                    byKey = eu8.GetBytes(Left(sDecrKey, IV.Length))
                    inputByteArray = Convert.FromBase64String(strText)
                    ms = New MemoryStream()
                    cs = New CryptoStream(ms, des.CreateDecryptor(byKey, IV), CryptoStreamMode.Write)
                    cs.Write(inputByteArray, 0, inputByteArray.Length)
                    cs.FlushFinalBlock()
                    Dim objEncoding As System.Text.Encoding = System.Text.Encoding.UTF8
                    Dim outputByteArray() As Byte = ms.ToArray()
                    sReturn = objEncoding.GetString(outputByteArray, 0, outputByteArray.Length)
                Catch ex As Exception
                    sReturn = String.Empty
                End Try
                des.Clear()
                CloseCryptoStream(cs)
                CloseMemoryStream(ms)
            End If
        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' The stream is passed ByRef so the caller's variable ends as Nothing. Close and Dispose each
    ''' sit in their own Try, so a failure in one does not skip the other. The helpers below follow
    ''' the same pattern.
    ''' </summary>
    Public Shared Sub CloseMemoryStream(ByRef ms As MemoryStream)
        If Not ms Is Nothing Then
            Try
                ms.Close()
            Catch ex As Exception
            End Try
            Try
                ms.Dispose()
            Catch ex As Exception
            End Try
            ms = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Closing the crypto stream also closes the stream it wraps, which is why it is closed first.
    ''' </summary>
    Public Shared Sub CloseCryptoStream(ByRef cs As CryptoStream)
        If Not cs Is Nothing Then
            Try
                cs.Close()
            Catch ex As Exception
            End Try
            Try
                cs.Dispose()
            Catch ex As Exception
            End Try
            cs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' SaveTemplate calls this after serializing, even when Serialize throws.
    ''' </summary>
    Public Shared Sub CloseFileStream(ByRef fs As FileStream)
        If Not fs Is Nothing Then
            Try
                fs.Close()
            Catch ex As Exception
            End Try
            Try
                fs.Dispose()
            Catch ex As Exception
            End Try
            fs = Nothing
        End If
    End Sub

    Public Shared Sub CloseStreamReader(ByRef fs As StreamReader)
        If Not fs Is Nothing Then
            Try
                fs.Close()
            Catch ex As Exception
            End Try
            Try
                fs.Dispose()
            Catch ex As Exception
            End Try
            fs = Nothing
        End If
    End Sub

    Public Shared Sub CloseStreamWriter(ByRef fs As StreamWriter)
        If Not fs Is Nothing Then
            Try
                fs.Close()
            Catch ex As Exception
            End Try
            Try
                fs.Dispose()
            Catch ex As Exception
            End Try
            fs = Nothing
        End If
    End Sub
End Class
