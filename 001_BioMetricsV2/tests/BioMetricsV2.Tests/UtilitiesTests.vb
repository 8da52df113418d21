' Checks that cUtilities.Encrypt and Decrypt round-trip text only under the same key, and that
' empty input to Encrypt or Nothing to Decrypt gives an empty string.
Imports Xunit

Public Class UtilitiesTests
    <Fact>
    Public Sub EncryptDecrypt_RoundTripsOnlyWithTheSameKey()
        Dim szSecret As String = "<Fmd>clerk 15</Fmd>"
        Dim szEncrypted As String = cUtilities.Encrypt(szSecret, "key-one!")

        Assert.NotEqual(szSecret, szEncrypted)
        Assert.Equal(szSecret, cUtilities.Decrypt(szEncrypted, "key-one!"))
        Assert.NotEqual(szSecret, cUtilities.Decrypt(szEncrypted, "key-two!"))
        Assert.Equal(String.Empty, cUtilities.Encrypt(String.Empty, "key-one!"))
        Assert.Equal(String.Empty, cUtilities.Decrypt(Nothing, "key-one!"))
    End Sub
End Class
