Imports BrariRio.PrilaVoEncryption

Public Class CryptoTests

    <Fact>
    Public Sub EncryptsTextsAndDecryptsEachBack()
        Dim objCrypto As New Crypto
        Dim strFirst As String = objCrypto.Encrypt("<Authorization><Name>A</Name></Authorization>", "YOUR_AUTHORIZATION_KEY", "")
        Dim strSecond As String = objCrypto.Encrypt("second text", "YOUR_AUTHORIZATION_KEY", "")
        ' Cipher text is upper-case hex in groups of 16 digits, so it is always whole 8-byte
        ' blocks.
        Assert.Matches("^([0-9A-F]{16})+$", strFirst)
        ' Two different texts must not give the same cipher text.
        Assert.NotEqual(strFirst, strSecond)
        Assert.Equal("<Authorization><Name>A</Name></Authorization>", objCrypto.Decrypt(strFirst, "YOUR_AUTHORIZATION_KEY", ""))
        Assert.Equal("second text", objCrypto.Decrypt(strSecond, "YOUR_AUTHORIZATION_KEY", ""))
    End Sub

    <Fact>
    Public Sub RefusesWhatIsNotThatKeysCipherText()
        Dim objCrypto As New Crypto
        Dim strCipher As String = objCrypto.Encrypt("some text", "YOUR_AUTHORIZATION_KEY", "")
        Assert.ThrowsAny(Of Exception)(Function() objCrypto.Decrypt("not hex at all", "YOUR_AUTHORIZATION_KEY", ""))
        ' Dropping two hex digits leaves a length that is not whole blocks, and Decrypt must
        ' throw.
        Assert.ThrowsAny(Of Exception)(Function() objCrypto.Decrypt(strCipher.Substring(2), "YOUR_AUTHORIZATION_KEY", ""))
        ' The wrong key must throw rather than return garbage.
        Assert.ThrowsAny(Of Exception)(Function() objCrypto.Decrypt(strCipher, "ANOTHER_KEY", ""))
        ' Empty cipher text decrypts to an empty string instead of throwing.
        Assert.Equal("", objCrypto.Decrypt("", "YOUR_AUTHORIZATION_KEY", ""))
    End Sub

End Class
